' The members of ActivationRecord that its other files (and LicenseForm, UsageStore, CryptoHelper,
' Main_Form.get_license) call but that stand nowhere in the project. Behaviour is worked out from
' those callers. The licence check stays in force: a record loads only when its licence text
' verifies against its activation key (TryValidate), and no key or licence is made here.

Namespace Licensing
Partial Friend Class ActivationRecord

    ''' <summary>Length of a licence key without its separators (IsValidKeyFormat): the Base32 text
    ''' of the 8 check bytes and the 8 secret bytes that DeriveKey joins.</summary>
    Friend Const KeyLength As Integer = 26

    Private _kind As Phase
    Private _protection As ChangeKind
    Private _protectionSet As Boolean
    Private _productCode As String
    Private _contactEmail As String
    Private _licenseFilePath As String
    Private _companyName As String
    Private _resourceName As String
    Private _sourceAssembly As Assembly
    Private _callerAssembly As Assembly
    Private _expectedAssemblyName As AssemblyName
    Friend CheckModeSetting As ControlFlags
    Friend _assemblyName As AssemblyName

    Private _changed As ActionEventHandler
    Private _readOnly As Boolean
    Private _enabled As Boolean
    Private _sessionId As Integer

    Private _activateNow As Boolean
    Private _expiryEvent As ManualResetEvent
    Private _expiryThread As Thread
    Private _pollEvent As ManualResetEvent
    Private _pollThread As Thread
    Private _pollState As ToggleState

    Friend _primaryLink As Object
    Friend _secondaryLink As Object

    ' The licence's own fields, filled only from verified licence data.
    Friend Policy As Integer
    Friend KindCode As LicenseType
    Friend LicenseData As Byte()
    Friend CertificateData As Byte()
    Friend SignatureBlob As Byte()
    Friend CreatedAt As Date
    Friend ExpiresAt As Date
    Friend LifetimeValue As Short
    Friend ProcessId As Integer
    Friend _installCode As String
    Friend _remainingUses As Integer
    Friend _usageCount As Integer
    Friend _customData As String
    Friend _userData As String

    Public Sub New()
        _errors = New Hashtable
        Options = ExportOptions.Flag0
        Edition = Licensing.Status.Idle
        Try
            _sessionId = Process.GetCurrentProcess().SessionId
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A record for the given licence text, checked with the given activation key. A key that
    ''' cannot be read is kept as the validation error (Flag2), so the record never loads.
    ''' </summary>
    Public Sub New(ByVal licenseText As String, ByVal activationKey As String)
        Me.New()
        Try
            ActivationCode = activationKey
        Catch ex As Exception
            _errors(ExportOptions.Flag2) = ex
        End Try
        LicensedTo = licenseText
    End Sub

    ''' <summary>The licence text. Setting it drops whatever was loaded before.</summary>
    Public Property LicensedTo As String
        Get
            Return ProductCode2
        End Get
        Set(ByVal value As String)
            ProductCode2 = value
            IsLoaded2 = False
            Options = ExportOptions.Flag0
        End Set
    End Property

    ''' <summary>
    ''' Loads the record once: True only when TryValidate verifies the licence text with the
    ''' activation key. A failure is kept under Flag2.
    ''' </summary>
    Friend Function ValidateLicense2() As Boolean
        If IsLoaded2 Then Return True
        Dim message As String = Nothing
        Try
            IsLoaded2 = TryValidate(message)
            If Not IsLoaded2 Then _errors(ExportOptions.Flag2) = New Exception(message)
        Catch ex As Exception
            IsLoaded2 = False
            _errors(ExportOptions.Flag2) = ex
        End Try
        Return IsLoaded2
    End Function

    ''' <summary>Keeps the verified licence bytes (CryptoHelper.DecryptAndVerify).</summary>
    Friend Sub SetData(ByVal data As Byte())
        LicenseData = data
    End Sub

    ''' <summary>Drops the licence's fields after an activation key that does not validate.</summary>
    Private Sub ResetState()
        IsLoaded2 = False
        StateFlags = 0
        KindCode = LicenseType.None
        LicenseData = Nothing
        _licenseOwner = Nothing
        _licenseKey2 = Nothing
    End Sub

    Private Sub ApplySecret(ByVal secret As Byte())
        _salt = secret
    End Sub

    Public Function CheckLicense() As Boolean
        Return ValidateLicense2() AndAlso Status = ExportOptions.None
    End Function

    ''' <summary>The licence holder's name.</summary>
    Public ReadOnly Property Name As String
        Get
            Return LicenseOwner
        End Get
    End Property

    Public Property LicenseKey2 As String
        Get
            Return _licenseKey2
        End Get
        Set(ByVal value As String)
            _licenseKey2 = value
        End Set
    End Property

    Public ReadOnly Property StorageType As Phase
        Get
            Return _kind
        End Get
    End Property

    Public ReadOnly Property Expires As Date
        Get
            ValidateLicense2()
            Return ExpiresAt
        End Get
    End Property

    Public ReadOnly Property Created As Date
        Get
            ValidateLicense2()
            Return CreatedAt
        End Get
    End Property

    Friend ReadOnly Property CreatedFileTime As Long
        Get
            Return CreatedAt.ToFileTime()
        End Get
    End Property

    ''' <summary>Flag5 marks a licence with an expiry date (EvaluateLicenseState compares ExpiresAt).</summary>
    Public ReadOnly Property HasExpiry As Boolean
        Get
            Return (StateFlags And ObjectFlags.Flag5) <> 0
        End Get
    End Property

    Public ReadOnly Property HasExpiry2 As Boolean
        Get
            ValidateLicense2()
            Return HasExpiry
        End Get
    End Property

    Private Function IsExpired() As Boolean
        Return Date.Now > ExpiresAt
    End Function

    ' Kinds of licence, as far as the flags tell before loading: an evaluation counts usage
    ' (Combo1), a limited one has an expiry date, a full one neither.
    Private ReadOnly Property IsEvaluationLicense As Boolean
        Get
            Return (StateFlags And ObjectFlags.Combo1) <> 0
        End Get
    End Property
    Private ReadOnly Property IsLimitedLicense As Boolean
        Get
            Return HasExpiry
        End Get
    End Property
    Private ReadOnly Property IsFullLicense As Boolean
        Get
            Return Not IsEvaluationLicense AndAlso Not IsLimitedLicense
        End Get
    End Property

    Public ReadOnly Property HasConnection As Boolean
        Get
            Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
        End Get
    End Property

    ''' <summary>Expiry thread: sets Flag4 when ExpiresAt passes, unless stopped first.</summary>
    Private Sub WaitForExpiry()
        Dim waitMs As Double = Math.Max(0, Math.Min((ExpiresAt - Date.Now).TotalMilliseconds, Integer.MaxValue))
        If Not _expiryEvent.WaitOne(CInt(waitMs)) Then
            Options = Options Or ExportOptions.Flag4
        End If
    End Sub

    ''' <summary>Poll thread: every ProcessId minutes, while On, reports the licence state.</summary>
    Private Sub RunPollLoop()
        Do Until _pollEvent.WaitOne(ProcessId * 60000)
            If _pollState = ToggleState.On Then TrySaveState()
        Loop
    End Sub

    Private Sub StopWorker()
        If _expiryEvent IsNot Nothing Then _expiryEvent.Set()
        _expiryThread = Nothing
        _expiryEvent = Nothing
    End Sub

    Private Sub StopTimer(ByVal waitForEnd As Boolean)
        If _pollEvent IsNot Nothing Then _pollEvent.Set()
        If waitForEnd AndAlso _pollThread IsNot Nothing Then _pollThread.Join()
        _pollThread = Nothing
        _pollEvent = Nothing
    End Sub

End Class

Partial Friend Class UsageTracker
    Friend Property Owner As ActivationRecord
        Get
            Return Storage
        End Get
        Set(value As ActivationRecord)
            Storage = value
        End Set
    End Property

    ''' <summary>Reads the stored counters again and repeats the clock check.</summary>
    Friend Sub Refresh()
        mLoaded = False
        ClockCheck = -1
        EnsureLoaded()
    End Sub

    Friend ReadOnly Property IsInvalid As Boolean
        Get
            Return IsClockTampered
        End Get
    End Property

    ' The counts EvaluateLicenseState compares with the record's limits, the same counters the
    ' record's Quota*/Offset properties read.
    Friend ReadOnly Property UsageCount As Integer
        Get
            Return DaysSinceFirstUse
        End Get
    End Property
    Friend ReadOnly Property DayCount As Integer
        Get
            Return ActiveDays
        End Get
    End Property
    Friend ReadOnly Property ItemCount As Integer
        Get
            Return LaunchCount
        End Get
    End Property
    Friend ReadOnly Property IdleCount As Integer
        Get
            Return TotalCount
        End Get
    End Property
End Class

Partial Friend Class ValueStore
    Friend Property Owner As ActivationRecord
        Get
            Return Storage
        End Get
        Set(value As ActivationRecord)
            Storage = value
        End Set
    End Property

    Friend Sub Refresh()
        Load()
    End Sub
End Class

End Namespace
