' Verifies activation keys, tracks trial usage and round-trips a settings table through
' LicenseClient storage. DecryptToken decodes the activation key, splits it into a payload and a
' trailing signature, and checks the signature with VerifyToken. VerifyToken decrypts the
' signature via CipherProvider and compares it with a hash of the payload from HashBytes or
' FoldHash; MixKey builds the same hash before encrypting it. UsageTracker lazily loads a 28-byte
' record of dates and counters, updates it per use and saturates it when the clock looks set back.
' SettingsStore serializes its Hashtable through StateWriter and parses it back with SplitEntries.
' The remaining classes are single-purpose cast helpers and shared holder fields.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Reflection.Emit

Namespace Licensing
    Friend NotInheritable Class CryptoHelper
        ' Methods
        Friend Shared Function HashString(ByVal a As String, ByVal b As UInteger) As Byte()
            ' When ArrayHelper.IsNullOrEmpty reports the string, Nothing is returned and no hash
            ' is computed.
            If ArrayHelper.IsNullOrEmpty(a) Then
                Return Nothing
            End If
            Dim c As Byte() = Encoding.UTF8.GetBytes(a)
            Return CryptoHelper.HashBytes(c, b)
        End Function

        Friend Shared Function HashBytes(ByVal a As Byte(), ByVal b As UInteger) As Byte()
            ' Wraps the single array as a one-element block list so both entry points go through
            ' HashBlocks.
            Dim c As Byte()() = New Byte(0)() {}
            c(0) = a
            Return CryptoHelper.HashBlocks(c, b)
        End Function

        Friend Shared Function HashBlocks(ByVal a As Byte()(), ByVal b As UInteger) As Byte()
            Dim c As Byte() = Nothing
            ' Id 32772 selects SHA-1 (20-byte result); every other id goes to BlockHasher, whose
            ' result is written into a fixed 16-byte buffer.
            If (32772 = b) Then
                Dim d As HashAlgorithm = SHA1.Create()
                Dim e() As Byte
                ' Blocks are fed in list order, so the hash equals the hash of their
                ' concatenation; each block must be non-null.
                For Each e In a
                    d.TransformBlock(e, 0, e.Length, e, 0)
                Next
                ' A zero-length final block closes the hash; a(0) only supplies a non-null array,
                ' so an empty block list throws IndexOutOfRangeException here.
                d.TransformFinalBlock(a(0), 0, 0)
                c = d.Hash
            Else
                Dim f As New BlockHasher
                c = New Byte(15) {}
                For Each g As Byte() In a
                    f.Update(g, 0, g.Length)
                Next
                f.DoFinal(c, 0)
            End If
            Return c
        End Function

        Friend Shared Function DecryptToken(ByVal a As LicenseClient, ByVal b As Byte()) As Boolean
            ' Token length in bits read from the key material b; its eighth is the signature size
            ' in bytes at the end of the decoded key.
            Dim c As Integer = CryptoHelper.GetTokenLength(b)
            Dim d As Byte() = Nothing
            Try
                ' A 64-bit token means the activation key is Base32; a Nothing from the decoder
                ' becomes an ArgumentException, which the Catch below does not intercept.
                If (64 = c) Then
                    d = ArrayHelper.DecodeBase32(a.ActivationKey)
                    If (d Is Nothing) Then
                        Throw New ArgumentException(EmbeddedText.ReadString(19102))
                    End If
                Else
                    Dim e As Char
                    Dim f As Integer
                    Dim g As Char
                    Dim h As Integer
                    ' Before Base64 decoding, the character just ahead of the padding suffix is
                    ' looked up in ArrayHelper.Base32Alphabet; an index not divisible by 16 (or by
                    ' 4 for the shorter suffix) is rejected as a FormatException.
                    If a.ActivationKey.EndsWith(EmbeddedText.ReadString(19143)) Then
                        e = a.ActivationKey(a.ActivationKey.Length - 3)
                        f = ArrayHelper.Base32Alphabet.IndexOf(e)
                        If f Mod 16 <> 0 Then
                            Throw New FormatException()
                        End If
                    ElseIf a.ActivationKey.EndsWith(EmbeddedText.ReadString(18382)) Then
                        g = a.ActivationKey(a.ActivationKey.Length - 2)
                        h = ArrayHelper.Base32Alphabet.IndexOf(g)
                        If h Mod 4 <> 0 Then
                            Throw New FormatException()
                        End If
                    End If
                    d = Convert.FromBase64String(a.ActivationKey)
                End If
            Catch ex As FormatException
                ' Every FormatException, from the checks above or from Convert.FromBase64String,
                ' is rewrapped as a plain Exception with the inner cause kept.
                Throw New Exception(EmbeddedText.ReadString(19148), ex)
            End Try
            ' Example: a 80-byte decoded key with c = 512 gives i = 16, so bytes 0–15 are the
            ' payload j and bytes 16–79 the 64-byte signature k. A key shorter than c\8 makes i
            ' negative and the array allocation throws.
            Dim i As Integer = d.Length - (c \ 8)
            Dim j() As Byte = New Byte(i - 1) {}
            Buffer.BlockCopy(d, 0, j, 0, i)
            Dim k() As Byte = New Byte((d.Length - i) - 1) {}
            Buffer.BlockCopy(d, i, k, 0, k.Length)
            Dim l As Boolean = CryptoHelper.VerifyToken(j, k, b)
            ' The payload reaches a.Deserialize only after verification; a failed check throws, so
            ' a normal return is always True.
            If l Then
                a.Deserialize(j)
            Else
                Throw New Exception(EmbeddedText.ReadString(19362))
            End If
            Return l
        End Function

        Friend Shared Function VerifyToken(ByVal a() As Byte, ByVal b() As Byte, ByVal c() As Byte) As Boolean
            ' The signature is decrypted with key c, and the result must start with the expected
            ' hash of payload a.
            Dim d As Byte() = CipherProvider.Decrypt(b, c)
            Dim e As Byte() = Nothing
            ' Tokens of 128 bits or less use the 7-byte FoldHash; longer ones use the full 16-byte
            ' BlockHasher hash.
            If CryptoHelper.GetTokenLength(c) <= 128 Then
                e = CryptoHelper.FoldHash(a)
            Else
                e = CryptoHelper.HashBytes(a, 32771)
            End If
            ' Leading zero bytes of the expected hash are replaced by 1, 2, 3, … up to the first
            ' nonzero byte, e.g. 00 00 5A → 01 02 5A. MixKey applies the same rule, so both sides
            ' must stay identical.
            Dim f As Integer = 0
            Do While (f < e.Length)
                If e(f) <> 0 Then
                    Exit Do
                End If
                e(f) = CByte(f + 1)
                f += 1
            Loop
            ' Only e.Length bytes are compared; anything past that in the decrypted signature is
            ' ignored.
            Return ArrayHelper.BytesEqual(d, 0, e, 0, e.Length)
        End Function

        Friend Shared Function CreateRandomBytes(ByVal a As Integer) As Byte()
            Dim b() As Byte = New Byte(a - 1) {}
            Dim c As New RNGCryptoServiceProvider
            ' GetNonZeroBytes makes every byte nonzero; a = 0 returns an empty array.
            c.GetNonZeroBytes(b)
            Return b
        End Function

        Friend Shared Function GetTokenLength(ByVal a() As Byte) As Integer
            ' Reads the 16-bit value at offsets 1–2 in machine byte order and doubles it; on
            ' little-endian, bytes 00 01 there give 256 → 512. The array needs at least 3 bytes.
            Return (BitConverter.ToInt16(a, 1) * 2)
        End Function

        Friend Shared Function ConcatToBase64(ByVal a() As Byte, ByVal b() As Byte) As String
            Dim c() As Byte = New Byte(((a.Length + b.Length) - 1)) {}
            a.CopyTo(c, 0)
            b.CopyTo(c, a.Length)
            ' Payload a comes first and b is appended, matching the payload-then-signature split
            ' in DecryptToken.
            Return Convert.ToBase64String(c)
        End Function

        Friend Shared Function BuildKeyString(ByVal a As Byte(), ByVal b As Byte(), ByVal c As Integer, ByVal d As Boolean) As String
            Dim bytes As Byte() = New Byte(((a.Length + b.Length) - 1)) {}
            a.CopyTo(bytes, 0)
            b.CopyTo(bytes, a.Length)
            Dim format As String = ArrayHelper.EncodeBase32(bytes)
            ' Same a-then-b layout as ConcatToBase64, but Base32-encoded and passed with c and d
            ' to ArrayHelper.FormatKey.
            Return ArrayHelper.FormatKey(format, EmbeddedText.ReadString(7326), c, d)
        End Function

        Private Shared Function FoldHash(ByVal a As Byte()) As Byte()
            ' Id 32771 is not 32772, so this is the 16-byte BlockHasher result.
            Dim b As Byte() = CryptoHelper.HashBytes(a, 32771)
            Dim c() As Byte = New Byte(6) {}
            Dim d As Integer = 0
            Dim e As Integer = 0
            ' Keeps the bytes at even indices 0, 2, …, 12; the loop stops before index 14, so
            ' exactly 7 bytes fill c(0) to c(6).
            Do While (e < (b.Length - 2))
                c(d) = b(e)
                d += 1
                e += 2
            Loop
            Return c
        End Function

        Friend Shared Function MixKey(ByVal a As Byte(), ByVal b As Byte()) As Byte()
            Dim c As Byte() = Nothing
            ' Same hash choice and zero-byte substitution as VerifyToken, so a value built here
            ' compares equal there once CipherProvider decrypts it.
            If CryptoHelper.GetTokenLength(a) <= 128 Then
                c = CryptoHelper.FoldHash(b)
            Else
                c = CryptoHelper.HashBytes(b, 32771)
            End If
            Dim i As Integer = 0
            Do While i < c.Length
                If c(i) <> 0 Then
                    Exit Do
                End If
                c(i) = CByte(i + 1)
                i += 1
            Loop
            Return CipherProvider.Encrypt(c, a)
        End Function

        Friend Shared Function UnpackBytes(ByVal a As Byte()) As Byte()
            ' Round-trips the bytes through ByteSequence and returns its array form.
            Dim b As ByteSequence = ByteSequence.FromBytes(a)
            Return b.ToArray()
        End Function
    End Class

    Friend NotInheritable Class UsageTracker
        ''' <summary>
        ''' Defaults to the construction time until Load replaces it with the stored value.
        ''' </summary>
        Private firstUseDate As DateTime = DateTime.Now
        Private lastUseDate As DateTime = MinDate
        Friend Store As LicenseClient
        Private dayCount As Int32
        Private loaded As Boolean
        Private sessionCount As Int32
        Private runCount As Int32
        ''' <summary>
        ''' Cache for ClockRolledBack: -1 not yet checked, 1 rolled back, 0 not.
        ''' </summary>
        Friend ClockState As Integer = -1
        ''' <summary>
        ''' These two flags record which counters the last RecordUsage raised, so UndoIncrements can
        ''' reverse exactly those.
        ''' </summary>
        Friend DayIncremented As Boolean
        Friend SessionIncremented As Boolean
        ' Ticks of the usage timer, counted up to the idle timeout (LicenseClient.HandleUsageTick).
        Friend Counter As Integer


        ' Properties
        Friend Property Days() As Integer
            Get
                ' Each accessor loads first, so a setter never saves over stored values that were
                ' never read; setters persist immediately.
                Me.EnsureLoaded()
                Return Me.dayCount
            End Get
            Set(ByVal value As Integer)
                Me.EnsureLoaded()
                Me.dayCount = value
                Dim flag As Boolean = Me.Save()
            End Set
        End Property

        Friend Property Sessions() As Integer
            Get
                Me.EnsureLoaded()
                Return Me.sessionCount
            End Get
            Set(ByVal value As Integer)
                Me.EnsureLoaded()
                Me.sessionCount = value
                Dim flag As Boolean = Me.Save()
            End Set
        End Property

        ''' <summary>
        ''' RecordUsage leaves this counter alone; it changes only through this setter, Reset,
        ''' Expire or Load.
        ''' </summary>
        Friend Property Runs() As Integer
            Get
                Me.EnsureLoaded()
                Return Me.runCount
            End Get
            Set(ByVal value As Integer)
                Me.EnsureLoaded()
                Me.runCount = value
                Dim flag As Boolean = Me.Save()
            End Set
        End Property
        Friend ReadOnly Property FirstUse() As DateTime
            Get
                Me.EnsureLoaded()
                Return Me.firstUseDate
            End Get
        End Property

        Friend Property ElapsedDays() As Integer
            Get
                Me.EnsureLoaded()
                ' Counts calendar days inclusively: first use today gives 1, yesterday gives 2. A
                ' future first use or a span over 32767 reports 32767.
                Dim span As TimeSpan = DateTime.Now.Date.Subtract(Me.FirstUse.Date)
                Dim num As Integer = 0
                If ((span.Days < 0) OrElse (span.Days > &H7FFF)) Then
                    num = &H7FFF
                Else
                    num = span.Days + 1
                End If
                Return num
            End Get
            Set(ByVal value As Integer)
                Me.EnsureLoaded()
                ' Back-dates first use by value days from the current time of day, so setting 0
                ' and reading back gives 1.
                Me.firstUseDate = DateTime.Now.AddDays(CDbl(-value))
                Dim flag As Boolean = Me.Save()
            End Set
        End Property
        Friend ReadOnly Property LastUse() As DateTime
            Get
                Me.EnsureLoaded()
                Return Me.lastUseDate
            End Get
        End Property
        Friend ReadOnly Property ClockRolledBack() As Boolean
            Get
                ' Computed once per instance; later clock changes are not seen until a new tracker
                ' is made.
                If (Me.ClockState = -1) Then
                    Me.ClockState = If(Me.DetectClockRollback(), 1, 0)
                End If
                Return (Me.ClockState = 1)
            End Get
        End Property
        ' Methods
        Public Sub New(ByVal a As LicenseClient)
            Me.Store = a
        End Sub

        Private Sub EnsureLoaded()
            If Not Me.loaded Then
                Me.Load()
                Me.loaded = True
            End If
        End Sub

        Public Sub Reset()
            Me.firstUseDate = DateTime.Now
            ' Resetting last use to MinDate makes the next RecordUsage count a new day.
            Me.lastUseDate = MinDate
            Me.dayCount = 0
            Me.sessionCount = 0
            Me.runCount = 0
            Dim flag As Boolean = Me.Save()
        End Sub

        Friend Function Save() As Boolean
            Dim bytes As Byte() = Me.ToBytes()
            If (Not bytes Is Nothing) Then
                Me.Store.StoreValue(bytes)
            End If
            ' Always returns False; every caller discards the result.
            Return False
        End Function

        ''' <summary>
        ''' Saturates every counter at 32767 and moves first use to MinDate so ElapsedDays reports
        ''' the maximum; nothing is saved here.
        ''' </summary>
        Private Sub Expire()
            Me.sessionCount = &H7FFF
            Me.dayCount = &H7FFF
            Me.runCount = &H7FFF
            Me.firstUseDate = MinDate
        End Sub

        Friend Sub Load()
            ' Set before reading so the rollback check below, which reaches EnsureLoaded through
            ' DetectClockRollback, does not call Load again.
            Me.loaded = True
            Dim data As Byte() = Nothing
            Try
                data = Me.Store.RequestValue()
            Catch
                ' A failing store leaves the in-memory state expired and the exception still
                ' propagates.
                Me.Expire()
                Throw
            End Try
            If (Not data Is Nothing) Then
                Me.FromBytes(data)
            Else
                ' No stored record yet: the defaults are written at once, fixing first use at the
                ' current time.
                Dim flag As Boolean = Me.Save()
            End If
            If Me.ClockRolledBack Then
                Me.Expire()
            End If
        End Sub

        Friend Sub UndoIncrements()
            If Me.DayIncremented Then
                Me.DayIncremented = False
                Me.dayCount -= 1
                ' Last use moves to the day before first use, which normally differs from today,
                ' so the next RecordUsage counts the day again.
                Me.lastUseDate = Me.firstUseDate.AddDays(-1)
            End If
            If Me.SessionIncremented Then
                Me.SessionIncremented = False
                Me.sessionCount -= 1
            End If
            Dim flag As Boolean = Me.Save()
        End Sub

        Friend Sub RecordUsage()
            ' When the clock looks rolled back nothing is counted or saved. ClockRolledBack also
            ' forces the record to load before the fields below are read.
            If Not Me.ClockRolledBack Then
                Dim now As DateTime = DateTime.Now
                If (Me.sessionCount < &H7FFF) Then
                    Me.sessionCount += 1
                    Me.SessionIncremented = True
                End If
                ' Days count once per calendar date: last use Tuesday 23:00 and a call Wednesday
                ' 01:00 adds one day; a second call Wednesday adds none, while sessions rise on
                ' every call.
                If (now.Date <> Me.lastUseDate.Date) Then
                    If (Me.dayCount < &H7FFF) Then
                        Me.DayIncremented = True
                        Me.dayCount += 1
                    End If
                    Me.lastUseDate = now
                End If
                Dim flag As Boolean = Me.Save()
            End If
        End Sub


        Friend Function DetectClockRollback() As Boolean
            Me.EnsureLoaded()
            ' Only trial licenses are checked; a stored first or last use later than now counts as
            ' a rollback.
            If Not Me.Store.IsTrial Then
                Return False
            End If
            Dim now As DateTime = DateTime.Now
            If ((Me.firstUseDate > now) OrElse (Me.lastUseDate > now)) Then
                Return True
            End If
            Return False
        End Function


        Private Function ToBytes() As Byte()
            ' Layout: bytes 0–7 first-use file time, 8–15 last-use file time, 16–19 days, 20–23
            ' sessions, 24–27 runs, in BitConverter's machine byte order.
            Dim data As Byte() = New Byte(((8 + 8) + 12) - 1) {}
            Dim index As Integer = 0
            Dim bytes As Byte() = BitConverter.GetBytes(Me.firstUseDate.ToFileTime)
            bytes.CopyTo(data, index)
            index = (index + 8)
            bytes = BitConverter.GetBytes(Me.lastUseDate.ToFileTime)
            bytes.CopyTo(data, index)
            index = (index + 8)
            bytes = BitConverter.GetBytes(Me.dayCount)
            bytes.CopyTo(data, index)
            index = (index + 4)
            bytes = BitConverter.GetBytes(Me.sessionCount)
            bytes.CopyTo(data, index)
            index = (index + 4)
            bytes = BitConverter.GetBytes(Me.runCount)
            bytes.CopyTo(data, index)
            index = (index + 4)
            Return data
        End Function

        Private Sub FromBytes(ByVal a() As Byte)
            ' Mirrors ToBytes offset for offset; fewer than 28 bytes makes BitConverter throw.
            Dim startIndex As Integer = 0
            Dim fileTime As Long = BitConverter.ToInt64(a, startIndex)
            Me.firstUseDate = DateTime.FromFileTime(fileTime)
            startIndex = (startIndex + 8)
            fileTime = BitConverter.ToInt64(a, startIndex)
            Me.lastUseDate = DateTime.FromFileTime(fileTime)
            startIndex = (startIndex + 8)
            Me.dayCount = BitConverter.ToInt32(a, startIndex)
            startIndex = (startIndex + 4)
            Me.sessionCount = BitConverter.ToInt32(a, startIndex)
            startIndex = (startIndex + 4)
            Me.runCount = BitConverter.ToInt32(a, startIndex)
            startIndex = (startIndex + 4)
        End Sub

        ' Fields
        Private Shared MinDate As DateTime = New DateTime(&H76C, 1, 1)
    End Class

    Friend NotInheritable Class StateWriter
        ' Methods
        Friend Sub New()
            Me.Buffer = New MemoryStream
        End Sub

        ''' <summary>
        ''' Nothing writes only a separator, which SplitEntries reads back as Nothing; an empty
        ''' string writes the empty marker first so it reads back as String.Empty.
        ''' </summary>
        Friend Sub WriteEntry(ByVal a As String)
            If (a Is Nothing) Then
                Me.Buffer.Write(StateWriter.SeparatorBytes, 0, StateWriter.SeparatorBytes.Length)
            ElseIf (a.Length = 0) Then
                Me.Buffer.Write(StateWriter.EmptyMarkerBytes, 0, StateWriter.EmptyMarkerBytes.Length)
                Me.Buffer.Write(StateWriter.SeparatorBytes, 0, StateWriter.SeparatorBytes.Length)
            Else
                If (a.Length = 1) Then
                    ' A one-character value equal to the empty marker is swapped for the alternate
                    ' text, which SplitEntries turns back into the marker, keeping it distinct
                    ' from an empty entry.
                    If (a = EmbeddedText.ReadString(19634)) Then
                        a = EmbeddedText.ReadString(19637)
                    End If
                End If
                ' SplitEntries skips any backtick preceded by '~' and runs ArrayHelper.Unescape on
                ' each entry, so Escape and Unescape must stay inverse.
                a = ArrayHelper.Escape(a)
                Dim byteCount As Integer = Encoding.UTF8.GetByteCount(a)
                If (byteCount > Me.EncodeBuffer.Length) Then
                    ' The 200-byte buffer grows to the larger of the needed size and double its
                    ' length, limiting reallocations.
                    Me.EncodeBuffer = New Byte(Math.Max(byteCount, (Me.EncodeBuffer.Length * 2)) - 1) {}
                End If
                Dim count As Integer = Encoding.UTF8.GetBytes(a, 0, a.Length, Me.EncodeBuffer, 0)
                Me.Buffer.Write(Me.EncodeBuffer, 0, count)
                Me.Buffer.Write(StateWriter.SeparatorBytes, 0, StateWriter.SeparatorBytes.Length)
            End If
        End Sub

        Friend Function ToBytes() As Byte()
            ' The first call caches the array; entries written afterwards, or bytes given to
            ' SetBytes, decide what later calls return.
            If (Not Me.Result Is Nothing) Then
                Return Me.Result
            End If
            ' Returns Nothing when nothing has been written.
            If (Me.Buffer.Position = 0) Then
                Return Nothing
            End If
            Me.Result = Me.Buffer.ToArray
            Return Me.Result
        End Function

        Friend Sub SetBytes(ByVal a As Byte())
            Me.Result = a
        End Sub

        ' Fields
        Private Shared SeparatorBytes As Byte() = Encoding.UTF8.GetBytes(ArrayHelper.Separator)
        Friend Result As Byte()
        Private Shared EmptyMarkerBytes As Byte() = Encoding.UTF8.GetBytes(EmbeddedText.ReadString(19634))
        Friend Buffer As MemoryStream
        Friend EncodeBuffer As Byte() = New Byte(199) {}
    End Class

    Friend NotInheritable Class SettingsStore
        Private loaded As Boolean
        ' Methods
        Public Sub New(ByVal a As LicenseClient)
            Me.Store = a
        End Sub

        Private Sub EnsureLoaded()
            If Not Me.loaded Then
                Me.Load()
                Me.loaded = True
            End If
        End Sub

        Public Sub Persist()
            Dim flag As Boolean = Me.Save()
        End Sub

        Friend Function Save() As Boolean
            Dim bytes As Byte() = Me.ToBytes()
            If (bytes Is Nothing) Then
                ' Nothing becomes an empty array, so the store always receives an array and the
                ' check below always passes.
                bytes = New Byte((0 - 1)) {}
            End If
            If (Not bytes Is Nothing) Then
                Me.Store.SetValue(bytes)
            End If
            Return False
        End Function

        Friend Sub Load()
            Me.loaded = True
            Dim data As Byte() = Me.Store.LoadSettings()
            ' A missing or empty stored value leaves Entries unchanged rather than clearing it.
            If (Not data Is Nothing AndAlso (data.Length > 0)) Then
                Me.FromBytes(data)
            End If
        End Sub

        Friend Sub SaveChanges()
            Dim flag As Boolean = Me.Save()
        End Sub

        Friend Sub Initialize()
            If (Not Me.loaded) Then
                Me.EnsureLoaded()
            End If
        End Sub
        Friend Sub SaveSnapshot()
            Dim flag As Boolean = Me.Save()
        End Sub

        Private Function ToBytes() As Byte()
            Dim a As New StateWriter
            ' Each key is written followed by its value, so entries alternate key, value; values
            ' are stored as their ToString text, and Nothing values as a bare separator.
            Dim enumerator As IEnumerator = Me.Entries.Keys.GetEnumerator
            Try
                Do While enumerator.MoveNext
                    ' Keys must be strings; any other key type makes CStr fail.
                    Dim key As String = CStr(enumerator.Current)
                    a.WriteEntry(key.ToString)
                    Dim obj2 As Object = Me.Entries(key)
                    a.WriteEntry(If((Not obj2 Is Nothing), obj2.ToString, Nothing))
                Loop
            Finally
                Dim disposable As IDisposable = TryCast(enumerator, IDisposable)
                If (Not disposable Is Nothing) Then
                    disposable.Dispose()
                End If
            End Try
            Return a.ToBytes
        End Function

        Private Sub FromBytes(ByVal a() As Byte)
            ' Parsed entries are taken in pairs; an odd count makes list.Item(index + 1) throw
            ' ArgumentOutOfRangeException.
            Me.Entries.Clear()
            If (Not a Is Nothing) Then
                Dim text As String = Encoding.UTF8.GetString(a, 0, a.Length)
                Dim list As ArrayList = SettingsStore.SplitEntries(text)
                Dim index As Integer = 0
                Do While (index < list.Count)
                    Me.Entries(list.Item(index)) = list.Item((index + 1))
                    index += 2
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Example "a`b`": the first backtick adds "a", the second adds "b", then the loop ends at
        ''' the string end. "``" yields two Nothing entries, and text after the last backtick is
        ''' added as a final entry.
        ''' </summary>
        Friend Shared Function SplitEntries(ByVal a As String) As ArrayList
            Dim list As New ArrayList
            If ((a Is Nothing) OrElse (a.Length = 0)) Then
                Return list
            End If
            Dim startIndex As Integer = 0
            Dim num2 As Integer = 0
            Do While (startIndex < a.Length)
                Dim offset As Integer = a.IndexOf("`"c, startIndex)
                If (offset = -1) Then
                    Dim str As String = a.Substring(startIndex, (a.Length - startIndex))
                    str = ArrayHelper.Unescape(str)
                    list.Add(str)
                    Exit Do
                End If
                ' An escaped backtick does not end the entry: only the search point moves, and
                ' num2 keeps the entry start, so "x~`y`" yields "x~`y" before unescaping.
                If ((offset > 0) AndAlso (a(offset - 1) = "~"c)) Then
                    startIndex = (offset + 1)
                Else
                    If (offset = num2) Then
                        list.Add(Nothing)
                    Else
                        Dim str2 As String = a.Substring(num2, (offset - num2))
                        str2 = ArrayHelper.Unescape(str2)
                        ' Reverses WriteEntry's mapping: the marker becomes String.Empty and the
                        ' alternate text becomes the marker.
                        If (str2 = EmbeddedText.ReadString(19634)) Then
                            str2 = String.Empty
                        ElseIf (str2 = EmbeddedText.ReadString(19637)) Then
                            str2 = EmbeddedText.ReadString(19634)
                        End If
                        list.Add(str2)
                    End If
                    startIndex = (offset + 1)
                    num2 = startIndex
                End If
            Loop
            Return list
        End Function

        ' Fields
        Friend Entries As New Hashtable
        Friend Store As LicenseClient
    End Class

    Friend NotInheritable Class PlacementOutlineCast
        ' Methods
        Friend Shared Function ToPlacementOutline(ByVal a As Object) As MGCPCB.PlacementOutline
            ' CType throws InvalidCastException when the object is not this type.
            Return CType(a, MGCPCB.PlacementOutline)
        End Function
    End Class

    Friend NotInheritable Class ParameterCounter
        ' Methods
        Friend Shared Function GetParameterCount(ByVal a() As System.Reflection.ParameterInfo) As UIntPtr
            ' The parameter count is returned as a native-sized unsigned integer.
            Return New UIntPtr(CUInt(a.Length))
        End Function
    End Class

    Friend NotInheritable Class TypeHandleProvider
        ' Methods
        Friend Shared Function GetTypeHandle() As RuntimeTypeHandle
            Return GetType(Resources2).TypeHandle
        End Function
    End Class

    Friend NotInheritable Class ArrayCast
        ' Methods
        Friend Shared Function ToArray(ByVal a As Object) As Array
            Return CType(a, Array)
        End Function
    End Class

    Friend NotInheritable Class ConstructorCast
        ' Methods
        Friend Shared Function AsConstructor(ByVal a As Object) As System.Reflection.ConstructorInfo
            ' TryCast returns Nothing instead of throwing when the object is of another type.
            Return TryCast(a, System.Reflection.ConstructorInfo)
        End Function
    End Class

    Friend NotInheritable Class FieldCast
        ' Methods
        Friend Shared Function AsField(ByVal a As Object) As System.Reflection.FieldInfo
            Return TryCast(a, System.Reflection.FieldInfo)
        End Function
    End Class

    Friend NotInheritable Class PinCast
        ' Methods
        Friend Shared Function ToPin(ByVal a As Object) As MGCPCB.Pin
            Return CType(a, MGCPCB.Pin)
        End Function
    End Class

    Friend NotInheritable Class GeometryCast
        ' Methods
        Friend Shared Function ToGeometry(ByVal a As Object) As MGCPCB.Geometry
            Return CType(a, MGCPCB.Geometry)
        End Function
    End Class

    Friend NotInheritable Class StringArrayFactory
        ' Methods
        Friend Shared Function CreateStringArray(ByVal a As Integer) As String()
            ' Creates an array of a elements, all Nothing; a = 0 gives an empty array.
            Return New String((a - 1)) {}
        End Function
    End Class

    Friend NotInheritable Class ConductiveAreaCast
        ' Methods
        Friend Shared Function ToConductiveArea(ByVal a As Object) As MGCPCB.ConductiveArea
            Return CType(a, MGCPCB.ConductiveArea)
        End Function
    End Class


    Friend NotInheritable Class MySettingsCast
        ' Methods
        Friend Shared Function ToSettings(ByVal a As Object) As My.MySettings
            Return CType(a, My.MySettings)
        End Function
    End Class

    Friend NotInheritable Class OpCodeCast
        ' Methods
        Friend Shared Function ToOpCode(ByVal a As Object) As OpCode
            ' OpCode is a structure, so this unboxes and throws when the object holds a different
            ' type.
            Return CType(a, OpCode)
        End Function
    End Class

    Friend NotInheritable Class IntCast
        ' Methods
        Friend Shared Function ToInt(ByVal a As Object) As Int32
            ' DirectCast requires a boxed Int32; other numeric types throw rather than convert.
            Return DirectCast(a, Int32)
        End Function
    End Class

    ''' <summary>
    ''' Each holder class keeps one shared field that starts as Nothing and is shared across the
    ''' whole process.
    ''' </summary>
    Friend NotInheritable Class DynamicMethodHolder
        ' Fields
        Friend Shared EmitMethod As DynamicMethod
    End Class

    Friend NotInheritable Class SaveDialogHolder
        ' Fields
        Friend Shared SaveDialog As SaveFileDialog
    End Class

    Friend NotInheritable Class ContainerHolder
        ' Fields
        Friend Shared Container As System.ComponentModel.IContainer
    End Class

    Friend NotInheritable Class FailureHolder
        ' Fields
        Friend Shared Failure As Exception
    End Class

    Friend NotInheritable Class MainFormHolder
        ' Fields
        Friend Shared MainWindow As RF_and_Power_Pin_Exit.Main_Form
    End Class

    Friend NotInheritable Class TypeListHolder
        ' Fields
        Friend Shared Types As Type()
    End Class

End Namespace
