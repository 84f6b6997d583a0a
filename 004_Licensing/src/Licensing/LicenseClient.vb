' Holds the state of one license: the normalized key, a cached validation result, usage and seat
' limits with their flag bits, and the storage location, and exposes that state to COM clients.
' Every constructor chains to the parameterless one, which resets the limits to their "unlimited"
' sentinel values before any key or application id is assigned. Most public getters first call
' IsValidated, which runs the real validation once and caches the outcome in ActivationState.
' Setting LicenseKey or calling ClearState sets that cache back to Unknown, so the next getter
' validates again. The seat properties count holders through a named gate whose name includes the
' activation key.
Imports System.Runtime.InteropServices

Namespace Licensing
<Guid("D5C6A29A-0399-46ad-880C-33F3A8A5B19F"), ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)>
Partial Friend NotInheritable Class LicenseClient
    Private Shared SharedSalt As String

    ''' <summary>
    ''' Set from the shared DefaultActivationMode when the object is built. Later changes to the
    ''' default do not affect instances that already exist.
    ''' </summary>
    Friend CurrentActivationMode As ActivationMode
    Friend ActivationKey As String
    Friend ServiceUrl As String
    Friend CryptoKey As Byte()
    Friend PayloadBytes As Byte()
    ''' <summary>
    ''' Shared, so a single count covers every instance in the process.
    ''' </summary>
    Friend Shared ActiveInstanceCount As Integer
    Friend Flags As Permissions
    Friend Attributes As Scope
    Friend Options As Reflection.AssemblyNameFlags
    Friend ActivationState As ActivationState
    ''' <summary>
    ''' Once True, Reset does nothing and the MaxUses and SeatLimit setters are allowed. While
    ''' False, those setters throw.
    ''' </summary>
    Friend IsInitialized As Boolean

    ''' <summary>
    ''' Short.MaxValue is the "no limit" sentinel written by Reset. The MaxUses setter treats it the
    ''' same as zero or a negative value.
    ''' </summary>
    Friend MaxUseCount As Short

    ''' <summary>
    ''' Doubles as the initial and maximum count of the named gate that SeatsInUse creates.
    ''' </summary>
    Friend RemainingUses As Short
    Friend GraceDays As Short

    Friend IdleTimeoutValue As Short

    Friend AbsoluteTimeoutValue As Short
    Friend ExpiryTimeoutValue As Short
    Friend RenewTimeoutValue As Short


    Friend Level As Short

    Friend Hash() As Byte

    Friend AlgorithmKind As AlgorithmKind
    Friend CreatedTime As Date
    Friend ExpiresAt As Date
    Friend Duration As TimeSpan
    Friend HardwareId As String
    Friend Blob() As Byte

    Private _isSynced As Boolean
    Private _serverLink As StatusChangedHandler

    Private _expiredHandler2 As EventHandler

    Private _primaryHandle As PeriodicTimer


    Private _errorHandler As EventHandler

    Private _requestChannel As PeriodicTimer

    Private _instanceGate As NamedSemaphore

    Friend Mode As LicenseStatus

    Private Child As UsageTracker
    Private Sibling As SettingsStore
    Friend LastErrorMessage As String
    Friend ProductCode As String

    Private _isRenewalPending As Boolean
    Private _isOffline As Boolean


    Private _rawState As Byte()
    Friend Description As String

    Friend AssemblyId As Reflection.AssemblyName
    Friend HostAssembly As Reflection.Assembly

    Friend IsActivated As Boolean

    Friend EncryptionMode As ToggleMode
    Friend ActivationCode As String

    Private _validFrom As ProgressHandler

    Friend ChallengeToken As String
    Friend [Alias] As String


    Friend IntervalMinutes As Integer
    Private _gate As Threading.ManualResetEvent
    Private _workerThread As Threading.Thread
    Private _probeMode As Priority
    Private Timestamp As Date
    Private _isFetching As Boolean
    Private _isStopRequested As Boolean
    Private _closeEvent As Threading.ManualResetEvent
    Private _monitorThread As Threading.Thread
    Friend Key() As Byte

    ''' <summary>
    ''' The parameterless constructor resets all state first, so ApplicationId is assigned to a
    ''' fully defaulted object.
    ''' </summary>
    Public Sub New(ByVal applicationId As String)
        Me.New()
        Me.ApplicationId = applicationId
    End Sub


    ''' <summary>
    ''' The application id is assigned before the key, because the LicenseKey setter validates
    ''' straight away.
    ''' </summary>
    Public Sub New(ByVal licenseKey As String, ByVal applicationId As String)
        Me.New(applicationId)
        Me.LicenseKey = licenseKey
    End Sub

    ''' <summary>
    ''' Passes an empty location, so the path field for the chosen storage kind is set to an empty
    ''' string.
    ''' </summary>
    Public Sub New(ByVal kind As StorageKind, ByVal applicationId As String)
        Me.New(kind, String.Empty, applicationId)
    End Sub

    ''' <summary>
    ''' Only the path field that matches the storage kind receives the location. For example, kind
    ''' File with "a.lic" sets FilePath and leaves RegistryPath, XmlPath and IsolatedPath unchanged.
    ''' A kind matching none of the four sets no path at all.
    ''' </summary>
    Public Sub New(ByVal kind As StorageKind, ByVal location As String, ByVal applicationId As String)
        Me.New()
        StorageType = kind
        If kind = StorageKind.File Then
            FilePath = location
        End If
        If kind = StorageKind.Registry Then
            RegistryPath = location
        End If
        If kind = StorageKind.Xml Then
            XmlPath = location
        End If
        If kind = StorageKind.Isolated Then
            IsolatedPath = location
        End If
        Me.ApplicationId = applicationId
    End Sub

    Private _isEnabled As Boolean = True
    ''' <summary>
    ''' Holds errors keyed by LicenseStatus. A Visual Basic field initializer runs before the body
    ''' of any constructor that does not chain through Me.New, so this table already exists before
    ''' LicenseKey or IsValidated can use it.
    ''' </summary>
    Friend Errors As Hashtable = New Hashtable()
    Friend AssemblyNameFlagsValue As AssemblyNameFlagsValue = AssemblyNameFlagsValue.Default
    Friend ConfigKind As StorageKind = StorageKind.Registry

    Friend CachedFilePath As String = String.Empty
    Friend CustomerEmail As String = String.Empty
    Friend CompanyName As String = String.Empty
    Friend ProductVersion As String = String.Empty
    Friend StoredLicenseKey As String = String.Empty

    Friend AdminContact As String = String.Empty

    ''' <summary>
    ''' DefaultActivationMode is a shared field, so it is initialized before this constructor runs
    ''' and is safe to read here.
    ''' </summary>
    Public Sub New()
        CurrentActivationMode = DefaultActivationMode
        Mode = LicenseStatus.Unknown
        ActivationState = ActivationState.Unknown
        Reset()
        ServiceUrl = String.Empty
    End Sub

    Friend Shared DefaultActivationMode As ActivationMode = ActivationMode.Standalone
    ''' <summary>
    ''' Captured once, when the type is first initialized, not per instance.
    ''' </summary>
    Private Shared _startTickCount As Integer = Environment.TickCount
    Private Shared _secretBytes As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Friend Shared ProtocolVersion As Integer = 1

    ''' <summary>
    ''' These three properties test the shared default mode, not an instance's
    ''' CurrentActivationMode.
    ''' </summary>
    Friend Shared ReadOnly Property IsStandalone() As Boolean
        Get
            Return DefaultActivationMode = ActivationMode.Standalone
        End Get
    End Property

    Friend Shared ReadOnly Property IsNetwork() As Boolean
        Get
            Return DefaultActivationMode = ActivationMode.Network
        End Get
    End Property
    Friend Shared ReadOnly Property IsServer() As Boolean
        Get
            Return DefaultActivationMode = ActivationMode.Server
        End Get
    End Property

    ''' <summary>
    ''' Restores the sentinel defaults: Short.MaxValue for every limit and timeout, Date.MaxValue
    ''' for the expiry and timestamp, and empty values for the keys and blobs. It returns at once
    ''' after initialization, so a loaded license is never wiped by a later call.
    ''' </summary>
    Friend Sub Reset()
        If IsInitialized Then Return
        AlgorithmKind = AlgorithmKind.None
        Hash = Nothing
        CreatedTime = Date.MinValue
        ExpiresAt = Date.MaxValue
        Timestamp = Date.MaxValue

        Key = Nothing
        Blob = Nothing
        HardwareId = String.Empty

        AbsoluteTimeoutValue = Short.MaxValue
        ExpiryTimeoutValue = Short.MaxValue
        RenewTimeoutValue = Short.MaxValue
        Level = Short.MaxValue
        RemainingUses = Short.MaxValue
        GraceDays = Short.MaxValue
        IdleTimeoutValue = Short.MaxValue
        MaxUseCount = Short.MaxValue
        ' The default flags leave out both the Offline and Sparse bits, so HasUseLimit and
        ' HasSeatLimit start out False.
        Flags = Permissions.Write _
        Or Permissions.Execute _
        Or Permissions.Create

        Attributes = Scope.Default
        Options = Reflection.AssemblyNameFlags.None
        PayloadBytes = Nothing
        ChallengeToken = Nothing
        [Alias] = Nothing
        Duration = New TimeSpan
        IntervalMinutes = 0
        AssemblyId = Nothing

    End Sub

    Public Property LicenseKey As String
        Get
            Return ActivationKey
        End Get
        Set(ByVal value As String)
            ' Throws when ValidateSerial returns True for the incoming value, and in that case
            ' nothing below changes.
            If ValidateSerial(value) Then
                Throw New Exception(EmbeddedText.ReadString(7674))
            End If
            ActivationKey = ArrayHelper.Normalize(value)

            ' Every cached result derived from the old key is dropped here. Setting
            ' ActivationState back to Unknown is what makes the IsValidated call below actually
            ' validate again, instead of returning the old result.
            ActivationCode = Nothing                             ' Flush this
            Mode = LicenseStatus.Unknown
            ActivationState = ActivationState.Unknown
            Child = Nothing
            Sibling = Nothing

            ResetCache()

            Errors.Clear()


            ' Validation runs as soon as the key is set. If it fails, Reset restores the defaults,
            ' unless IsInitialized has already made Reset a no-op.
            If Not IsValidated() Then
                Reset()
            End If

        End Set
    End Property
    ''' <summary>
    ''' Performs the same flush as the LicenseKey setter but keeps the current key and does not
    ''' validate again. Validation happens lazily on the next getter that calls IsValidated.
    ''' </summary>
    Public Sub ClearState()
        ResetCache()
        ActivationCode = Nothing                             ' Flush this
        Mode = LicenseStatus.Unknown
        ActivationState = ActivationState.Unknown
        Child = Nothing
        Sibling = Nothing
        Errors.Clear()
    End Sub

    Public Property ServerUrl() As String
        Get
            Return ServiceUrl
        End Get
        Set(ByVal value As String)
            ServiceUrl = value
        End Set
    End Property

    Public Function Validate() As Boolean
        Return IsValidated()
    End Function

    ''' <summary>
    ''' Runs the validation at most once per Unknown state and stores the outcome as Valid, Invalid
    ''' or Failed. Invalid and Failed are not retried until something sets the state back to
    ''' Unknown. Exceptions are stored in Errors and never propagate, so callers only ever see
    ''' False.
    ''' </summary>
    Friend Function IsValidated() As Boolean

        If ActivationState = ActivationState.Unknown Then

            Try
                Dim message As String = Nothing
                ActivationState = If(Validate(message), ActivationState.Valid, ActivationState.Invalid)
                ' A non-empty message is recorded even when validation succeeds, which lets
                ' warnings survive alongside a Valid result.
                If message IsNot Nothing AndAlso message.Length <> 0 Then
                    Errors.Item(LicenseStatus.ValidationError) = New Exception(message)
                End If

            Catch ex As Exception
                ActivationState = ActivationState.Failed
                Errors.Item(LicenseStatus.ValidationError) = ex
            End Try

        End If

        Return ActivationState = ActivationState.Valid

    End Function


    Public Property MaxUses() As Short
        Get
            ' The result is discarded. The call only makes sure any pending validation has run
            ' before the field is read.
            Dim isValid As Boolean = IsValidated()
            Return MaxUseCount
        End Get
        Set(ByVal value As Short)

            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If

            MaxUseCount = value

            ' The mask keeps every listed permission except Offline, so an unlimited value (zero
            ' or less, or Short.MaxValue) clears that bit. For example, 10 sets Offline, 0 clears
            ' it, and 32767 clears it.
            If MaxUseCount <= 0 OrElse MaxUseCount >= Short.MaxValue Then
                Flags _
                    = Flags _
                    And (Permissions.Read _
                    Or Permissions.Write _
                    Or Permissions.Execute _
                    Or Permissions.Delete _
                    Or Permissions.Create _
                    Or Permissions.Modify _
                    Or Permissions.Share _
                    Or Permissions.Append _
                    Or Permissions.Lock _
                    Or Permissions.Sync _
                    Or Permissions.Hide _
                    Or Permissions.Archive _
                    Or Permissions.Temp _
                    Or Permissions.Sparse _
                    Or Permissions.Encrypt _
                    Or Permissions.Compress _
                    Or Permissions.Index _
                    Or Permissions.Pin _
                    Or Permissions.Pad _
                    Or Permissions.Trim _
                    Or Permissions.Fill _
                    Or Permissions.Seal _
                    Or Permissions.Reset _
                    Or Permissions.Pack _
                    Or Permissions.Scan _
                    Or Permissions.Tag _
                    Or Permissions.Sort _
                    Or Permissions.Merge _
                    Or Permissions.Split _
                    Or Permissions.Clip _
                    Or Permissions.Fuse)
            Else
                Flags _
                    = Flags _
                    Or Permissions.Offline
            End If

        End Set
    End Property

    Public ReadOnly Property HasUseLimit() As Boolean
        Get
            Dim isValid As Boolean = IsValidated()
            ' Reports the Offline bit maintained by the MaxUses setter.
            Return Not ((Flags And Permissions.Offline)) = 0
        End Get
    End Property

    Public Property SeatLimit() As Short
        Get
            Dim isValid As Boolean = IsValidated()
            Return RemainingUses
        End Get
        Set(ByVal value As Short)
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            RemainingUses = value


            ' Uses the same rule as MaxUses, but tracks the Sparse bit, which is left out of this
            ' mask. For example, SeatLimit = 5 sets Sparse, and 0 clears it.
            If RemainingUses <= 0 OrElse RemainingUses >= Short.MaxValue Then

                Flags _
                    = Flags _
                    And (Permissions.Read _
                    Or Permissions.Write _
                    Or Permissions.Execute _
                    Or Permissions.Delete _
                    Or Permissions.Create _
                    Or Permissions.Modify _
                    Or Permissions.Share _
                    Or Permissions.Append _
                    Or Permissions.Lock _
                    Or Permissions.Sync _
                    Or Permissions.Hide _
                    Or Permissions.Archive _
                    Or Permissions.Temp _
                    Or Permissions.Encrypt _
                    Or Permissions.Compress _
                    Or Permissions.Offline _
                    Or Permissions.Index _
                    Or Permissions.Pin _
                    Or Permissions.Pad _
                    Or Permissions.Trim _
                    Or Permissions.Fill _
                    Or Permissions.Seal _
                    Or Permissions.Reset _
                    Or Permissions.Pack _
                    Or Permissions.Scan _
                    Or Permissions.Tag _
                    Or Permissions.Sort _
                    Or Permissions.Merge _
                    Or Permissions.Split _
                    Or Permissions.Clip _
                    Or Permissions.Fuse)
            Else
                Flags _
                    = Flags _
                    Or Permissions.Sparse
            End If
        End Set
    End Property

    Public ReadOnly Property HasSeatLimit() As Boolean
        Get
            Dim isValid As Boolean = IsValidated()
            ' Reports the Sparse bit maintained by the SeatLimit setter.
            Return Not (Flags _
                    And Permissions.Sparse) = 0
        End Get
    End Property

    Public ReadOnly Property SeatsInUse() As Short

        Get
            Dim created As Boolean = False

            Try
                Dim isValid As Boolean = IsValidated()

                ' Returns 0 when no seat limit is set, without touching the gate.
                If (Flags And Permissions.Sparse) = 0 Then
                    Return 0
                End If

                ' The gate is named from an embedded prefix plus the activation key, so every
                ' instance using the same key opens the same gate. The gate is sized to
                ' RemainingUses.
                If _instanceGate Is Nothing Then
                    _instanceGate = New NamedSemaphore(RemainingUses, RemainingUses, EmbeddedText.ReadString(7947) & ActivationKey)
                    created = True
                End If

                ' Tries to acquire the gate without waiting. On success, the count reported by
                ' Wait(1), plus one, is subtracted from SeatLimit. For example, with SeatLimit 5
                ' and Wait(1) returning 2, the result is 5 − 3 = 2. If the gate cannot be
                ' acquired, SeatLimit is returned unchanged.
                If _instanceGate.WaitOne(0, True) Then
                    Dim inUse As Integer = _instanceGate.Wait(1) + 1
                    Return CShort(SeatLimit() - inUse)
                Else
                    Return SeatLimit()
                End If
            Catch
                ' Any failure while opening or waiting on the gate falls back to the full seat
                ' limit.
                Return SeatLimit()
            Finally
                Try
                    ' Only a gate created by this call is closed here. A gate that already existed
                    ' stays open for later calls.
                    If created Then
                        If Not _instanceGate Is Nothing Then
                            _instanceGate.Close()
                            _instanceGate = Nothing
                        End If
                    End If
                Catch
                End Try
            End Try

        End Get
    End Property

    Public ReadOnly Property SeatsAvailable() As Short
        Get
            ' Both terms call IsValidated, but the result is cached, so the validation itself runs
            ' at most once.
            Dim available As Short = CShort(SeatLimit() - SeatsInUse())
            ' Clamps negative results to zero. For example, with SeatLimit 5 and SeatsInUse 7, the
            ' difference −2 becomes 0.
            If available < 0 Then
                available = 0
            End If
            Return available
        End Get
    End Property


End Class
End Namespace
