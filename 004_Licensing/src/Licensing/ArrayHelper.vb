Namespace Licensing
    ''' <summary>
    ''' Shared byte and text helpers of the Licensing library, written from their callers in
    ''' LicenseClient, CryptoHelper and the settings store (003's TextUtilities holds the same
    ''' kind of helpers for 003). The Base32 alphabet is one of the hidden strings the project
    ''' does not hold (DESIGN.md, Hidden strings), so it stays empty and no Base32 text decodes.
    ''' </summary>
    Friend NotInheritable Class ArrayHelper

        Friend Shared ReadOnly Base32Alphabet As String = String.Empty

        ''' <summary>Separator of the settings store's entries; a tilde before it escapes it.</summary>
        Friend Const Separator As String = "`"
        Private Const EscapeChar As String = "~"

        Friend Shared Function IsNullOrEmpty(ByVal value As String) As Boolean
            Return value Is Nothing OrElse value.Length = 0
        End Function

        Friend Shared Function IsNullOrEmpty(ByVal value As Array) As Boolean
            Return value Is Nothing OrElse value.Length = 0
        End Function

        Friend Shared Function IsBlank(ByVal value As String) As Boolean
            Return value Is Nothing OrElse value.Trim().Length = 0
        End Function

        ''' <summary>A licence code as stored: Nothing stays Nothing, other text loses outer white space.</summary>
        Friend Shared Function Normalize(ByVal value As String) As String
            If value Is Nothing Then Return Nothing
            Return value.Trim()
        End Function

        Friend Shared Function Copy(ByVal source As Byte()) As Byte()
            If source Is Nothing Then Return Nothing
            Return CType(source.Clone(), Byte())
        End Function

        Friend Shared Function CloneBytes(ByVal source As Byte()) As Byte()
            Return Copy(source)
        End Function

        ''' <summary>True when length bytes match from the two offsets; a range past either end is False.</summary>
        Friend Shared Function RangeEquals(ByVal first As Byte(), ByVal firstOffset As Integer, ByVal second As Byte(), ByVal secondOffset As Integer, ByVal length As Integer) As Boolean
            If first Is Nothing OrElse second Is Nothing Then Return False
            If firstOffset + length > first.Length OrElse secondOffset + length > second.Length Then Return False
            For index As Integer = 0 To length - 1
                If first(firstOffset + index) <> second(secondOffset + index) Then Return False
            Next
            Return True
        End Function

        Friend Shared Function BytesEqual(ByVal first As Byte(), ByVal firstOffset As Integer, ByVal second As Byte(), ByVal secondOffset As Integer, ByVal length As Integer) As Boolean
            Return RangeEquals(first, firstOffset, second, secondOffset, length)
        End Function

        Friend Shared Function AreEqual(ByVal first As Byte(), ByVal firstOffset As Integer, ByVal second As Byte(), ByVal secondOffset As Integer, ByVal length As Integer) As Boolean
            Return RangeEquals(first, firstOffset, second, secondOffset, length)
        End Function

        Friend Shared Function Concat(ByVal parts As Byte()()) As Byte()
            Dim total As Integer = 0
            For Each part As Byte() In parts
                total += part.Length
            Next
            Dim result As Byte() = New Byte(total - 1) {}
            total = 0
            For Each part As Byte() In parts
                part.CopyTo(result, total)
                total += part.Length
            Next
            Return result
        End Function

        ''' <summary>Splits source into its first offset bytes and the rest.</summary>
        Friend Shared Sub Split(ByVal source As Byte(), ByRef head As Byte(), ByRef tail As Byte(), ByVal offset As Integer)
            head = New Byte(offset - 1) {}
            Array.Copy(source, 0, head, 0, offset)
            tail = New Byte(source.Length - offset - 1) {}
            Array.Copy(source, offset, tail, 0, tail.Length)
        End Sub

        ''' <summary>Swaps each pair of neighbouring bytes in place; an odd last byte stays.</summary>
        Friend Shared Sub SwapBytes(ByVal data As Byte())
            For index As Integer = 0 To data.Length - 2 Step 2
                Dim b As Byte = data(index)
                data(index) = data(index + 1)
                data(index + 1) = b
            Next
        End Sub

        ''' <summary>Complements every byte in place, so a second call gives the bytes back.</summary>
        Friend Shared Sub Scramble(ByVal data As Byte())
            For index As Integer = 0 To data.Length - 1
                data(index) = CByte(Not data(index))
            Next
        End Sub

        ''' <summary>The first four bytes of a hash, little-endian, as the algorithm number.</summary>
        Friend Shared Function GetAlgorithmKind(ByVal hash As Byte()) As AlgorithmKind
            Dim value As Integer = 0
            If hash Is Nothing Then Return AlgorithmKind.None
            For index As Integer = 0 To Math.Min(4, hash.Length) - 1
                value = value Or (CInt(hash(index)) << (8 * index))
            Next
            Return CType(value, AlgorithmKind)
        End Function

        ''' <summary>A name for keys and files derived from text: the hex form of its MD5 hash.</summary>
        Friend Shared Function HashKey(ByVal text As String) As String
            Dim hash As Byte() = CryptoHelper.HashString(text, 32771UI)
            If hash Is Nothing Then Return String.Empty
            Dim sb As New StringBuilder()
            For Each b As Byte In hash
                sb.Append(b.ToString("X2"))
            Next
            Return sb.ToString()
        End Function

        Friend Shared Function ToKeyName(ByVal text As String) As String
            Return HashKey(text)
        End Function

        Friend Shared Function Escape(ByVal value As String) As String
            Return value.Replace(Separator, EscapeChar & Separator)
        End Function

        Friend Shared Function Unescape(ByVal value As String) As String
            Return value.Replace(EscapeChar & Separator, Separator)
        End Function

        ''' <summary>Joins the request fields as name=value pairs with URL-encoded values; empty names are left out.</summary>
        Friend Shared Function BuildPostData(ByVal names As String(), ByVal values As String()) As String
            Dim sb As New StringBuilder()
            For index As Integer = 0 To names.Length - 1
                If IsNullOrEmpty(names(index)) Then Continue For
                If sb.Length > 0 Then sb.Append("&")
                sb.Append(names(index))
                sb.Append("=")
                sb.Append(Uri.EscapeDataString(If(values(index), String.Empty)))
            Next
            Return sb.ToString()
        End Function

        Friend Shared Function CombineUrl(ByVal baseUrl As String, ByVal relative As String) As String
            If baseUrl.EndsWith("/") Then Return baseUrl & relative
            Return baseUrl & "/" & relative
        End Function

        ''' <summary>Groups text into chunks of size joined by separator, padding the last with Z when pad is set.</summary>
        Friend Shared Function FormatKey(ByVal value As String, ByVal separator As String, ByVal size As Integer, ByVal pad As Boolean) As String
            Dim parts As New List(Of String)
            For position As Integer = 0 To value.Length - 1 Step size
                parts.Add(value.Substring(position, Math.Min(size, value.Length - position)))
            Next
            Dim result As String = String.Join(separator, parts)
            If pad AndAlso value.Length Mod size > 0 Then result &= New String("Z"c, size - value.Length Mod size)
            Return result
        End Function

        ''' <summary>Base32 text of bytes, five bits a character, lowest bits first.</summary>
        Friend Shared Function EncodeBase32(ByVal data As Byte()) As String
            If data Is Nothing OrElse data.Length = 0 Then Return String.Empty
            Dim sb As New StringBuilder()
            Dim bits As Integer = 0
            Dim count As Integer = 0
            For Each b As Byte In data
                bits = bits Or (CInt(b) << count)
                count += 8
                Do While count >= 5
                    sb.Append(Base32Alphabet(bits And &H1F))
                    bits >>= 5
                    count -= 5
                Loop
            Next
            If count > 0 Then sb.Append(Base32Alphabet(bits And &H1F))
            Return sb.ToString()
        End Function

        ''' <summary>Bytes of Base32 text; Nothing for empty text, a character outside the alphabet or stray bits.</summary>
        Friend Shared Function DecodeBase32(ByVal value As String) As Byte()
            If IsNullOrEmpty(value) Then Return Nothing
            Dim output As New List(Of Byte)
            Dim bits As Integer = 0
            Dim count As Integer = 0
            For Each ch As Char In value
                Dim index As Integer = Base32Alphabet.IndexOf(ch)
                If index = -1 Then Return Nothing
                bits = bits Or (index << count)
                count += 5
                If count >= 8 Then
                    output.Add(CByte(bits And &HFF))
                    bits >>= 8
                    count -= 8
                End If
            Next
            If bits <> 0 Then Return Nothing
            Return output.ToArray()
        End Function

        Friend Shared Function BytesToText(ByVal data As Byte()) As String
            Return EncodeBase32(data)
        End Function

        Friend Shared Function TextToBytes(ByVal text As String) As Byte()
            Return DecodeBase32(text)
        End Function

    End Class

    Friend NotInheritable Class ByteUtil
        Friend Shared Function IsEmpty(ByVal value As String) As Boolean
            Return value Is Nothing OrElse value.Length = 0
        End Function
    End Class
End Namespace
