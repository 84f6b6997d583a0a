' Sends form-encoded requests to the configured service and unwraps their XML replies, and parses
' a binary certificate into the license fields. SendRequest lets RequestCompleted handlers see
' each new HttpWebRequest, posts the encoded pairs, reads the root element's text and turns a
' marked reply into a PcbException. Deserialize reads a 32-bit Flags word, then one field per set
' bit in a fixed order, moving a shared cursor; fields whose bit is clear get defaults. A later
' Options byte gates the trailing fields. The DeleteAllowed and DescriptionText setters require
' IsInitialized and keep the matching Flags bit in step with the data.
Imports System.Text
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.ConstrainedExecution
Imports System.Net
Imports System.Net.Security
Imports System.Threading
Imports System.Xml
Imports System.Reflection

Namespace Licensing
Partial Friend NotInheritable Class LicenseClient

    ''' <summary>
    ''' Lock-free removal: each pass builds a new invocation list without value and CompareExchange
    ''' stores it only if the field still holds the list it started from; if another thread changed
    ''' the field meanwhile, the returned value differs and the loop retries with it. Removing the
    ''' last handler makes the field Nothing.
    ''' </summary>
    Public Sub RemoveRequestCompleted(ByVal value As RequestCompletedHandler)
        Dim current As RequestCompletedHandler = Me._requestCompletedEvent
        Dim previous As RequestCompletedHandler
        Do
            previous = current
            Dim updated As RequestCompletedHandler = CType([Delegate].Remove(previous, value), RequestCompletedHandler)
            current = Interlocked.CompareExchange(Me._requestCompletedEvent, updated, previous)
        Loop While current IsNot previous
    End Sub

    ''' <summary>
    ''' Runs before SendRequest sets Method and ContentType, so handlers see the request first and
    ''' those two properties are then overwritten. The Nothing check skips building event args when
    ''' no handler is attached.
    ''' </summary>
    Public Sub OnRequestSending(ByVal request As HttpWebRequest)
        If _requestCompletedEvent IsNot Nothing Then
            Dim e As New WebRequestEventArgs(request)
            RaiseEvent _requestCompleted(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Fails with InvalidOperationException before any network work when ServiceUrl is Nothing or
    ''' empty; url is joined onto ServiceUrl by ArrayHelper.CombineUrl.
    ''' </summary>
    Public Function SendRequest(ByVal url As String, ByVal data() As String, ByVal type() As String) As String
        If ServiceUrl Is Nothing OrElse ServiceUrl.Length = 0 Then
            Throw New InvalidOperationException(EmbeddedText.ReadString(10324))
        End If

        Dim u As String = ArrayHelper.CombineUrl(ServiceUrl, url)
        Dim req As HttpWebRequest = DirectCast(WebRequest.Create(u), HttpWebRequest)
        OnRequestSending(req)
        req.Method = EmbeddedText.ReadString(10526)
        req.ContentType = EmbeddedText.ReadString(10535)
        Dim p As String = ArrayHelper.BuildPostData(data, type)
        ' Encoding.ASCII turns any non-ASCII character into '?', so BuildPostData must already
        ' produce ASCII-only text.
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(p)

        ' ContentLength has to be set before GetRequestStream; with zero bytes no request stream
        ' is opened at all.
        req.ContentLength = bytes.Length

        Dim s As Stream
        If bytes.Length > 0 Then
            s = req.GetRequestStream()
            s.Write(bytes, 0, bytes.Length)
            s.Close()
        End If

        Dim res As WebResponse = Nothing
        Dim text As String = Nothing
        Dim sr As StreamReader = Nothing

        Try

            ' A WebException from GetResponse propagates unchanged after the Finally block closes
            ' whatever was opened.
            res = req.GetResponse()
            sr = New StreamReader(res.GetResponseStream())
            text = sr.ReadToEnd()

            If text.Length > 0 Then

                Try
                    Dim xml As New XmlDocument()
                    ' With no resolver, external entities and DTDs referenced by the reply are not
                    ' fetched while loading.
                    xml.XmlResolver = Nothing
                    xml.LoadXml(text)
                    ' InnerText joins every text node under the root, so any child markup is
                    ' flattened into one string.
                    text = xml.DocumentElement.InnerText
                Catch
                    ' Any parse or root-access failure is replaced by a generic exception carrying
                    ' an embedded message; the original error is not kept.
                    Throw New Exception(EmbeddedText.ReadString(10602))
                End Try
            End If

        Finally
            ' The reader is closed before the response so both are released even when reading or
            ' parsing throws.
            If sr IsNot Nothing Then
                sr.Close()
            End If

            If res IsNot Nothing Then
                res.Close()
            End If
        End Try

        ' The prefix test runs on the unwrapped text: a reply whose text is the marker followed by
        ' a message raises PcbException carrying only the message part.
        If text.StartsWith(EmbeddedText.ReadString(10635)) Then
            Throw New PcbException(text.Substring(EmbeddedText.ReadString(10635).Length))
        End If

        Return text
    End Function

    ''' <summary>
    ''' The getter tests only the Delete bit of Flags.
    ''' </summary>
    Public Property DeleteAllowed() As Boolean
        Get
            Dim validated As Boolean = IsValidated()
            Return (Flags And Permissions.Delete) <> 0
        End Get
        Set(ByVal value As Boolean)
            ' Changing the flag is refused until the object is initialized.
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If

            If value Then
                Flags = Flags Or Permissions.Delete
            Else
                ' Clearing ANDs Flags with every listed bit except Delete, so Delete is removed
                ' and any bit not named here is removed too.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Execute Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Field order here must match the writer byte for byte, since each optional field's offset
    ''' depends on every earlier set bit. BitConverter reads in the machine's byte order. Example:
    ''' Flags with only Read and Create set reads Flags from bytes 0-3, the algorithm word from 4-7
    ''' and the file time from 8-15, ending with pos at 16.
    ''' </summary>
    Friend Sub Deserialize(ByVal certData As Byte())
        Dim pos As Integer = 0

        Flags = CType(BitConverter.ToUInt32(certData, pos), Permissions)
        pos += 4

        ' Stays None unless Read is set; it may also be derived from Hash further down.
        AlgorithmKind = AlgorithmKind.None

        If (Flags And Permissions.Read) <> 0 Then
            AlgorithmKind = CType(CInt(BitConverter.ToUInt32(certData, pos)), AlgorithmKind)
            pos += 4
        End If

        CreatedTime = DateTime.MinValue

        If (Flags And Permissions.Create) <> 0 Then
            Dim val As Int64 = BitConverter.ToInt64(certData, pos)
            ' The Int64 is a Windows file time (100-ns ticks since 1601 UTC) converted to local
            ' time; negative or too-large values throw.
            CreatedTime = DateTime.FromFileTime(val)
            pos += 8
        End If

        ExpiresAt = DateTime.MaxValue

        If (Flags And Permissions.Modify) <> 0 Then
            Dim val As Int64 = BitConverter.ToInt64(certData, pos)
            ExpiresAt = DateTime.FromFileTime(val)
            pos += 8
        End If

        Blob = Nothing

        If (Flags And Permissions.Share) <> 0 Then
            ' The length is a signed 16-bit value, so 0xFFFF reads as -1; EnsureAvailable rejects
            ' it and any length running past the array end.
            Dim len As Integer = BitConverter.ToInt16(certData, pos)
            pos += 2

            EnsureAvailable(certData, pos, len)
            Blob = New Byte(len - 1) {}
            Buffer.BlockCopy(certData, pos, Blob, 0, len)
            pos += len
        End If

        ' Short.MaxValue marks an absent 16-bit field, so a stored 32767 cannot be told apart from
        ' a missing one.
        AbsoluteTimeoutValue = Short.MaxValue

        If (Flags And Permissions.Lock) <> 0 Then
            AbsoluteTimeoutValue = BitConverter.ToInt16(certData, pos)
            pos += 2
        End If

        ExpiryTimeoutValue = Short.MaxValue

        If (Flags And Permissions.Sync) <> 0 Then
            ExpiryTimeoutValue = BitConverter.ToInt16(certData, pos)
            pos += 2
        End If

        RenewTimeoutValue = Short.MaxValue

        If (Flags And Permissions.Hide) <> 0 Then
            RenewTimeoutValue = BitConverter.ToInt16(certData, pos)
            pos += 2
        End If

        Level = Short.MaxValue

        If (Flags And Permissions.Archive) <> 0 Then
            Level = BitConverter.ToInt16(certData, pos)
            pos += 2
        End If

        RemainingUses = Short.MaxValue

        If (Flags And Permissions.Sparse) <> 0 Then
            ' Only one byte is read here, giving 0-255, unlike the two-byte neighbouring fields.
            RemainingUses = certData(pos)
            pos += 1
        End If

        GraceDays = Short.MaxValue

        If (Flags And Permissions.Encrypt) <> 0 Then
            GraceDays = BitConverter.ToInt16(certData, pos) : pos += 2
        End If

        IdleTimeoutValue = Short.MaxValue

        If (Flags And Permissions.Compress) <> 0 Then
            IdleTimeoutValue = BitConverter.ToInt16(certData, pos)
            pos += 2
        End If

        MaxUseCount = Short.MaxValue

        If (Flags And Permissions.Offline) <> 0 Then
            MaxUseCount = BitConverter.ToInt16(certData, pos)
            pos += 2
        End If

        HardwareId = String.Empty

        If (Flags And Permissions.Append) <> 0 Then
            ' Unsigned 16-bit length (0-65535); zero leaves HardwareId empty. The Options
            ' HardwareId block below can overwrite this value.
            Dim len As Integer = BitConverter.ToUInt16(certData, pos)
            pos += 2

            If len > 0 Then
                HardwareId = Encoding.UTF8.GetString(certData, pos, len)
                pos += len
            End If
        End If

        PayloadBytes = Nothing

        ' The payload is present only with Delete set and Sort clear. Its size is CryptoKey's
        ' token length in bits divided by 8 with integer division, e.g. 1024 bits gives 128 bytes.
        If (Flags And Permissions.Delete) <> 0 AndAlso (Flags And Permissions.Sort) = 0 Then
            Dim kl As Integer = CryptoHelper.GetTokenLength(CryptoKey)
            EnsureAvailable(certData, pos, kl \ 8)
            PayloadBytes = New Byte(kl \ 8 - 1) {}
            Buffer.BlockCopy(certData, pos, PayloadBytes, 0, kl \ 8)
            pos += kl \ 8
        End If

        AssemblyId = Nothing

        If (Flags And Permissions.Pad) <> 0 Then
            AssemblyId = New AssemblyName()

            ' The reader works on a view starting at pos, so its Position is relative and is added
            ' back to pos once the assembly block ends.
            Dim ms As New MemoryStream(certData, pos, certData.Length - pos, False)
            Dim br As New BinaryReader(ms, Encoding.UTF8)

            AssemblyNameFlagsValue = CType(br.ReadByte(), AssemblyNameFlagsValue)

            If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.HasName) <> 0 Then
                ' BinaryReader.ReadString reads a 7-bit-encoded length prefix followed by UTF-8
                ' bytes.
                AssemblyId.Name = br.ReadString()
            End If

            ' Missing version parts default to Integer.MaxValue so the four-part Version
            ' constructor always gets all four values.
            Dim major As Integer = Integer.MaxValue
            Dim minor As Integer = Integer.MaxValue
            Dim build As Integer = Integer.MaxValue
            Dim revision As Integer = Integer.MaxValue

            If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.HasMajor) <> 0 Then
                major = br.ReadInt32()
            End If

            If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.HasMinor) <> 0 Then
                minor = br.ReadInt32()
            End If

            If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.HasBuild) <> 0 Then
                build = br.ReadInt32()
            End If

            If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.HasRevision) <> 0 Then
                revision = br.ReadInt32()
            End If

            AssemblyId.Version = New Version(major, minor, build, revision)

            If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.HasPublicKeyToken) <> 0 Then
                ' ReadBytes returns fewer than 8 bytes instead of throwing when the stream ends
                ' early.
                Dim k As Byte() = br.ReadBytes(8)

                If k IsNot Nothing Then
                    AssemblyId.SetPublicKeyToken(k)
                End If
            End If

            pos += CInt(ms.Position)
        End If

        ChallengeToken = Nothing

        If (Flags And Permissions.Seal) <> 0 Then
            Dim len As Integer = BitConverter.ToUInt16(certData, pos)
            pos += 2

            If len > 0 Then
                ChallengeToken = Encoding.UTF8.GetString(certData, pos, len)
                pos += len
            End If
        End If

        Hash = Nothing

        If (Flags And Permissions.Reset) <> 0 Then
            ' The hash length is a single byte, so at most 255 bytes.
            Dim len As Integer = certData(pos)
            pos += 1
            EnsureAvailable(certData, pos, len)
            Hash = New Byte(len - 1) {}
            Array.Copy(certData, pos, Hash, 0, len)
            pos += len

            ' Without an explicit algorithm word, the algorithm kind is derived from the hash
            ' bytes themselves.
            If (Flags And Permissions.Read) = 0 Then
                AlgorithmKind = ArrayHelper.GetAlgorithmKind(Hash)
            End If
        ElseIf CInt(AlgorithmKind) <> 0 Then
            ' With no stored hash but a nonzero algorithm kind, Hash becomes that value's four
            ' bytes, e.g. kind 5 gives {5,0,0,0} on a little-endian machine.
            Hash = BitConverter.GetBytes(CUInt(CInt(AlgorithmKind)))
        End If

        Duration = New TimeSpan()

        If (Flags And Permissions.Tag) <> 0 Then
            ' The Int64 is a tick count of 100 ns each.
            Duration = New TimeSpan(BitConverter.ToInt64(certData, pos))
            pos += 8
        End If

        Description = Nothing

        If (Flags And Permissions.Sort) <> 0 Then
            Dim len As Integer = BitConverter.ToUInt16(certData, pos)
            pos += 2

            If len > 0 Then
                Description = Encoding.UTF8.GetString(certData, pos, len)
                pos += len
            End If
        End If

        IntervalMinutes = 0

        If (Flags And Permissions.Split) <> 0 Then
            IntervalMinutes = BitConverter.ToInt32(certData, pos)
            pos += 4
        End If

        ' The Clip and Fuse fields are single bytes cast straight to their enum types.
        Attributes = Scope.Default

        If (Flags And Permissions.Clip) <> 0 Then
            Attributes = CType(certData(pos), Scope)
            pos += 1
        End If

        Options = AssemblyNameFlags.None

        If (Flags And Permissions.Fuse) <> 0 Then
            Options = CType(certData(pos), AssemblyNameFlags)
            pos += 1
        End If

        ' The Options byte gates all remaining fields; without Fuse it stays None and none of them
        ' are read.
        Timestamp = DateTime.MaxValue

        If (Options And AssemblyNameFlags.HasTimestamp) <> 0 Then
            Dim val As Int64 = BitConverter.ToInt64(certData, pos)
            Timestamp = DateTime.FromFileTime(val)
            pos += 8
        End If

        Key = Nothing

        If (Options And AssemblyNameFlags.HasKey) <> 0 Then
            ' Signed 16-bit length again, checked by EnsureAvailable before the copy.
            Dim len As Integer = BitConverter.ToInt16(certData, pos)
            pos += 2
            EnsureAvailable(certData, pos, len)
            Key = New Byte(len - 1) {}
            Buffer.BlockCopy(certData, pos, Key, 0, len)
            pos += len
        End If

        [Alias] = Nothing

        If (Options And AssemblyNameFlags.HasAlias) <> 0 Then
            Dim len As Integer = BitConverter.ToUInt16(certData, pos)
            pos += 2

            If len > 0 Then
                [Alias] = Encoding.UTF8.GetString(certData, pos, len)
                pos += len
            End If
        End If

        If (Options And AssemblyNameFlags.HasHardwareId) <> 0 Then
            Dim size As UInt32 = BitConverter.ToUInt32(certData, pos)
            pos += 4
            ' EnsureAvailable takes a Long, so a UInt32 size above Integer.MaxValue is compared
            ' without overflow and rejected before CInt could fail.
            EnsureAvailable(certData, pos, size)
            Dim len As Integer = CInt(size)

            If len > 0 Then
                HardwareId = Encoding.UTF8.GetString(certData, pos, len)
                pos += len
            End If
        End If

        ' The array reference itself is stored, so later changes by the caller to that array show
        ' through _rawState.
        _rawState = certData
    End Sub

    ''' <summary>
    ''' Takes count as Long so 32-bit unsigned sizes fit. Throws unless pos lies in 0..data.Length
    ''' and count fits in what remains; e.g. length 10, pos 8, count 3 throws because only 2 bytes
    ''' remain.
    ''' </summary>
    Private Shared Sub EnsureAvailable(ByVal data As Byte(), ByVal pos As Integer, ByVal count As Long)
        If count < 0 OrElse pos < 0 OrElse pos > data.Length OrElse count > data.Length - pos Then
            Throw New ArgumentOutOfRangeException("count")
        End If
    End Sub

    Public Property DescriptionText() As String
        Get
            Dim validated As Boolean = IsValidated()
            Return Description
        End Get
        Set(ByVal value As String)
            ' As with DeleteAllowed, changes are refused until the object is initialized.
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If

            Description = value

            ' A non-empty text sets Sort; Nothing or an empty string clears it. Deserialize also
            ' checks Sort to decide whether a payload block is present.
            If Description IsNot Nothing AndAlso Description.Length > 0 Then
                Flags = Flags Or Permissions.Sort
            Else
                ' The mask names every listed bit except Sort, so Sort and any bit not named here
                ' are cleared.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Execute Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

End Class
End Namespace
