Imports System.IO
Imports System.Text

Namespace Licensing
''' <summary>
''' Keeps a table of string keys and values that is read from and written to an ActivationRecord as
''' one byte blob. Load pulls bytes from Storage.OnReadValue, and Deserialize rebuilds Values from
''' the alternating key and value entries that SplitEntries returns. Save runs Serialize, which
''' writes every key and value through a RecordWriter, and hands the bytes to Storage.OnWriteValue.
''' RecordWriter ends each value with a token, writes Nothing as an empty entry and marks empty
''' strings, and SplitEntries reverses these rules on reading. Initialize loads only while nothing
''' has loaded yet, and Persist, Flush and SaveNow each simply save.
''' </summary>
Friend Class ValueStore

    Friend Storage As ActivationRecord
    ''' <summary>
    ''' Set once loading has run, so EnsureLoaded skips later reads.
    ''' </summary>
    Private mLoaded As Boolean

    ''' <summary>
    ''' Values are written with ToString and read back as strings, so a non-string value returns as
    ''' its text.
    ''' </summary>
    Friend Values As New Hashtable

    Public Sub New(record As ActivationRecord)
        Me.Storage = record
    End Sub

    Private Sub EnsureLoaded()
        If Not mLoaded Then
            Load()
            mLoaded = True
        End If
    End Sub

    Public Sub SaveNow()
        Save()
    End Sub

    Friend Overridable Function Save() As Boolean
        Dim data() As Byte = Serialize()
        ' GetData returns Nothing when nothing was written; the empty array still overwrites the
        ' record, which clears any values stored earlier.
        If data Is Nothing Then
            data = New Byte() {}
        End If
        If data IsNot Nothing Then
            Me.Storage.OnWriteValue(data)
        End If
        Return False
    End Function

    Friend Overridable Sub Load()
        mLoaded = True
        Dim data() As Byte = Me.Storage.OnReadValue()
        ' A missing or empty blob leaves Values as it was, because Deserialize, which clears the
        ' table, is not called.
        If Not data Is Nothing AndAlso data.Length > 0 Then
            Deserialize(data)
        End If
    End Sub

    Friend Sub Persist()
        Save()
    End Sub

    Friend Sub Initialize()
        EnsureLoaded()
    End Sub

    Friend Sub Flush()
        Save()
    End Sub

    ' Return nothing if there's no infos about this.
    Private Function Serialize() As Byte()
        Dim writer As New RecordWriter

        Dim key As String
        Dim value As Object
        ' Each pair is written key first, then value; a Nothing value becomes an empty entry that
        ' SplitEntries reads back as Nothing.
        For Each key In Me.Values.Keys
            writer.WriteValue(CStr(key))
            value = Me.Values.Item(key)
            writer.WriteValue(If(value Is Nothing, Nothing, value.ToString()))
        Next

        Return writer.GetData()
    End Function

    Private Sub Deserialize(data() As Byte)
        Dim text As String

        Values.Clear()
        If data IsNot Nothing Then
            text = Encoding.UTF8.GetString(data, 0, data.Length)
            Dim entries As ArrayList = ValueStore.SplitEntries(text)
            Dim i As Integer = 0
            ' Entries are consumed in pairs; an odd entry count makes the final Item(i + 1) fall
            ' out of range.
            Do While i < entries.Count
                Values(entries.Item(i)) = entries.Item(i + 1)
                i += 2
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Splits on backticks, but a backtick preceded by a tilde stays inside the element. Empty
    ''' segments become Nothing, the empty-string marker becomes String.Empty, and the alternative
    ''' marker becomes the marker itself. For example, "a``b" yields "a", Nothing, "b", and text
    ''' after the last separator becomes a final element.
    ''' </summary>
    Friend Shared Function SplitEntries(text As String) As ArrayList
        Dim result As New ArrayList()
        If text Is Nothing OrElse text.Length = 0 Then
            Return result
        End If

        Dim position As Integer = 0
        Dim start As Integer = position
        While position < text.Length
            Dim sepIndex As Integer = text.IndexOf("`"c, position)

            ' No seperator anymore.
            If sepIndex = -1 Then
                Dim lastPart As String = text.Substring(position, text.Length - position)
                lastPart = TextUtilities.EncodeSpecialChars(lastPart)
                result.Add(lastPart)
                Exit While
            End If

            ' Seperator escaped, skip it.
            If sepIndex > 0 AndAlso text.Chars(sepIndex - 1) = "~"c Then
                ' start is left unchanged, so the escaped separator stays part of the current
                ' element.
                position = sepIndex + 1
                Continue While
            End If

            ' Found the end of the current element.
            If (sepIndex = start) Then
                result.Add(Nothing)
            Else
                Dim part As String = text.Substring(start, sepIndex - start)
                part = TextUtilities.EncodeSpecialChars(part)
                If (part = ResourceStrings.DecodeString(38766)) Then
                    ' Empty string.
                    part = String.Empty
                ElseIf (part = ResourceStrings.DecodeString(38769)) Then
                    part = ResourceStrings.DecodeString(38766)
                End If
                result.Add(part)
            End If

            position = sepIndex + 1
            start = position
        End While

        Return result
    End Function
End Class

''' <summary>
''' Builds a byte blob of strings in a memory stream, appending the token bytes after every value.
''' </summary>
Friend Class RecordWriter

    Friend MemoryBuffer As MemoryStream

    Friend Data() As Byte
    ''' <summary>
    ''' Reusable encoding buffer that WriteValue enlarges when a value does not fit.
    ''' </summary>
    Friend ScratchBuffer(199) As Byte

    Friend Sub New()
        MemoryBuffer = New MemoryStream()
    End Sub

    Private Shared TokenBytes() As Byte =
    System.Text.Encoding.UTF8.GetBytes(TextUtilities.SpecialCharToken)
    Private Shared EmptyMarkerBytes() As Byte =
    System.Text.Encoding.UTF8.GetBytes(ResourceStrings.DecodeString(38766))

    Friend Sub WriteValue(value As String)
        If (value Is Nothing) Then
            ' Nothing is written as the token alone, which gives an empty segment on reading.
            MemoryBuffer.Write(TokenBytes, 0, TokenBytes.Length)
            Return
        End If

        If (value.Length = 0) Then
            ' An empty string needs the marker, because an empty segment already stands for
            ' Nothing.
            MemoryBuffer.Write(EmptyMarkerBytes, 0, EmptyMarkerBytes.Length)
            MemoryBuffer.Write(TokenBytes, 0, TokenBytes.Length)
            Return
        End If

        If (value.Length = 1) Then
            ' A value equal to the one-character marker is swapped for its alternative form, so it
            ' is not read back as an empty string.
            If (value = ResourceStrings.DecodeString(38766)) Then
                value = ResourceStrings.DecodeString(38769)
            End If
        End If

        value = TextUtilities.DecodeSpecialChars(value)

        Dim byteCount As Integer = System.Text.Encoding.UTF8.GetByteCount(value)
        If (byteCount > Me.ScratchBuffer.Length) Then
            ' Grows to the larger of the needed size and double the current size: needing 300
            ' bytes with 200 available allocates 400, while needing 500 allocates 500.
            Me.ScratchBuffer = New Byte(System.Math.Max(byteCount, Me.ScratchBuffer.Length * 2) - 1) {}
        End If
        Dim written As Integer = System.Text.Encoding.UTF8.GetBytes(value, 0, value.Length, Me.ScratchBuffer, 0)
        MemoryBuffer.Write(ScratchBuffer, 0, written)

        MemoryBuffer.Write(TokenBytes, 0, TokenBytes.Length)
    End Sub

    Friend Function GetData() As Byte()
        ' The array is cached after the first build, so later WriteValue calls do not change what
        ' GetData returns.
        If Not Data Is Nothing Then
            Return Data
        End If
        If (MemoryBuffer.Position = 0) Then
            Return Nothing
        End If
        Data = MemoryBuffer.ToArray()
        Return Data
    End Function

    Friend Sub SetData(buffer() As Byte)
        Data = buffer
    End Sub

End Class

Friend Delegate Sub UsageChangedHandler(ByVal sender As Object, ByVal e As UsageChangedEventArgs)

End Namespace
