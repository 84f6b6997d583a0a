' The helper classes that the Licensing files use but that stand nowhere in the project. Each one
' carries only the members its callers use, with the behaviour worked out from those callers.

Namespace Licensing

''' <summary>A start time that can be released (ActivationRecord's time-out and retry stamps).</summary>
Friend Class CacheTimestamp
    Implements IDisposable
    Friend ReadOnly StartedAt As DateTime = DateTime.Now

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>
''' A stamp that also calls back once after dueTime ms and then every period ms (0 = once), until
''' it is disposed.
''' </summary>
Friend Class ActivationTimer
    Inherits CacheTimestamp
    Private _timer As System.Threading.Timer
    Private ReadOnly _callback As EventHandler

    Friend Sub New(ByVal dueTime As UInteger, ByVal period As UInteger, ByVal callback As EventHandler)
        _callback = callback
        _timer = New System.Threading.Timer(AddressOf OnTick, Nothing, CLng(dueTime), If(period = 0UI, System.Threading.Timeout.Infinite, CLng(period)))
    End Sub

    Private Sub OnTick(ByVal state As Object)
        _callback.Invoke(Me, EventArgs.Empty)
    End Sub

    Public Overrides Sub Dispose()
        If _timer IsNot Nothing Then
            _timer.Dispose()
            _timer = Nothing
        End If
    End Sub
End Class

''' <summary>One recorded event of UsageStore: its type, first and last time and details.</summary>
Friend Class UsageEntry
    Friend ReportType As String
    Friend ReportingTimeFirst As DateTime
    Friend ReportingTimeLast As DateTime
    Friend ReportObjectID As String
    Private _details As Hashtable

    Friend Sub New(ByVal type As String, ByVal first As DateTime, ByVal last As DateTime)
        ReportType = type
        ReportingTimeFirst = first
        ReportingTimeLast = last
    End Sub

    Friend ReadOnly Property HasDetails As Boolean
        Get
            Return _details IsNot Nothing AndAlso _details.Count > 0
        End Get
    End Property

    Friend ReadOnly Property Details As Hashtable
        Get
            If _details Is Nothing Then _details = New Hashtable
            Return _details
        End Get
    End Property
End Class

''' <summary>
''' The stream UsageStore writes its report through and reads it back from. It passes the bytes
''' on unchanged.
''' </summary>
Friend Class WrappedStream
    Inherits Stream
    Private ReadOnly _inner As Stream

    Friend Sub New(ByVal inner As Stream)
        _inner = inner
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return _inner.CanRead
        End Get
    End Property
    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            Return _inner.CanSeek
        End Get
    End Property
    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return _inner.CanWrite
        End Get
    End Property
    Public Overrides ReadOnly Property Length As Long
        Get
            Return _inner.Length
        End Get
    End Property
    Public Overrides Property Position As Long
        Get
            Return _inner.Position
        End Get
        Set(value As Long)
            _inner.Position = value
        End Set
    End Property
    Public Overrides Sub Flush()
        _inner.Flush()
    End Sub
    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        Return _inner.Read(buffer, offset, count)
    End Function
    Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
        Return _inner.Seek(offset, origin)
    End Function
    Public Overrides Sub SetLength(value As Long)
        _inner.SetLength(value)
    End Sub
    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        _inner.Write(buffer, offset, count)
    End Sub
End Class

''' <summary>The system calls the Licensing files make: metrics, colour depth, semaphores.</summary>
Friend NotInheritable Class DisplayInfo
    Private Sub New()
    End Sub

    <DllImport("user32.dll")>
    Friend Shared Function GetSystemMetrics(ByVal index As Integer) As Integer
    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Friend Shared Function CreateSemaphore(ByVal attributes As IntPtr, ByVal initialCount As Integer, ByVal maximumCount As Integer, ByVal name As String) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Friend Shared Function ReleaseSemaphore(ByVal handle As IntPtr, ByVal releaseCount As Integer, ByRef previousCount As Integer) As Boolean
    End Function

    Friend Shared Function GetColorDepth() As Integer
        Return Screen.PrimaryScreen.BitsPerPixel
    End Function
End Class

''' <summary>
''' The public-key cipher of the licence data. The key blob's layout is not held by the project
''' and no key is made, so every call refuses with a CryptographicException: nothing is ever
''' verified or decrypted with it (DESIGN.md, licence checks stay in force).
''' </summary>
Friend NotInheritable Class CipherProvider
    Private Sub New()
    End Sub

    Friend Shared Function Encrypt(ByVal data As Byte(), ByVal keyBlob As Byte()) As Byte()
        Throw New CryptographicException("No licence key is held.")
    End Function

    Friend Shared Function Decrypt(ByVal data As Byte(), ByVal keyBlob As Byte()) As Byte()
        Throw New CryptographicException("No licence key is held.")
    End Function
End Class

''' <summary>The 16-byte hash CryptoHelper uses for CALG_MD5: MD5 fed block by block.</summary>
Friend Class CustomHasher
    Private ReadOnly _md5 As MD5 = MD5.Create()

    Friend Sub BlockUpdate(ByVal data As Byte(), ByVal offset As Integer, ByVal length As Integer)
        _md5.TransformBlock(data, offset, length, Nothing, 0)
    End Sub

    Friend Function DoFinal(ByVal output As Byte(), ByVal offset As Integer) As Integer
        _md5.TransformFinalBlock(New Byte() {}, 0, 0)
        Dim hash As Byte() = _md5.Hash
        hash.CopyTo(output, offset)
        Return hash.Length
    End Function
End Class

''' <summary>A digest held as bytes (CryptoHelper.ComputeDigest).</summary>
Friend Class DigestValue
    Private ReadOnly _bytes As Byte()

    Private Sub New(ByVal bytes As Byte())
        _bytes = bytes
    End Sub

    Friend Shared Function FromBytes(ByVal bytes As Byte()) As DigestValue
        Return New DigestValue(TextUtilities.CopyBytes(bytes))
    End Function

    Friend Function GetBytes() As Byte()
        Return TextUtilities.CopyBytes(_bytes)
    End Function
End Class

''' <summary>The runtime's strong-name check of a file.</summary>
Friend NotInheritable Class StrongNameVerifier
    Private Sub New()
    End Sub

    <DllImport("mscoree.dll", CharSet:=CharSet.Unicode)>
    Friend Shared Function StrongNameSignatureVerificationEx(ByVal path As String, ByVal forceVerification As Boolean, ByRef wasVerified As Boolean) As Boolean
    End Function
End Class

''' <summary>The check ValidateFile uses where the newer strong-name type is missing.</summary>
Friend NotInheritable Class LegacyVerifier
    Private Sub New()
    End Sub

    ''' <summary>A file passes only when it carries a public key and the runtime verifies it.</summary>
    Friend Shared Function Verify(ByVal path As String) As Boolean
        Dim key As Byte() = Reflection.AssemblyName.GetAssemblyName(path).GetPublicKey()
        If TextUtilities.IsNullOrEmpty(key) Then Return False
        Dim verified As Boolean = False
        Return StrongNameVerifier.StrongNameSignatureVerificationEx(path, True, verified) AndAlso verified
    End Function
End Class

''' <summary>Whether this process is being watched by a debugger.</summary>
Friend NotInheritable Class ProcessInspector
    Private Sub New()
    End Sub

    Friend Shared Function IsMonitored() As Boolean
        Return Debugger.IsAttached
    End Function
End Class

End Namespace
