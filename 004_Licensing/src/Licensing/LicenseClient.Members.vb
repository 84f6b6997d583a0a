Namespace Licensing
    ' Members of LicenseClient that its own files, ActivationForm, SessionInfo and the main form
    ' call and no file of the first commit holds. Each is written from its callers.
    Partial Friend NotInheritable Class LicenseClient

        Friend Const DefaultCount As Integer = 0

        ' Where the licence code is kept for each storage kind (constructor, TryLoad, TrySave).
        Friend FilePath As String = String.Empty
        Friend RegistryPath As String = String.Empty
        Friend XmlPath As String = String.Empty
        Friend IsolatedPath As String = String.Empty

        ' Byte order of the public key as decoded by PublicKey: as it is unless told otherwise.
        Friend KeyIsPlain As Boolean
        Friend SwapKeyBytes As Boolean
        Friend ReverseKeyBytes As Boolean

        ' Replies of the licence server (Activate2, TryRefresh, the update requests).
        Friend ResponseText As String
        Friend CurrentEmail As String

        ' The licence this one is layered on (read while the Layout flag is set).
        Friend Parent As LicenseClient

        Private _productId As String = String.Empty
        Private _applicationName As String = String.Empty
        Private _trialSettings As String = String.Empty
        Private _counter As LevelCounter
        Private _usage As UsageMinutes
        Private _updateOptions As LicenseUpdateOptions

        ''' <summary>
        ''' The status of the licence: Valid (0) only for a licence code that validates against
        ''' the public key and has not expired; else the bit saying why. Worked out again after the
        ''' key or state is cleared.
        ''' </summary>
        Public ReadOnly Property Status() As LicenseStatus
            Get
                Return CurrentStatus
            End Get
        End Property

        Friend Function EvaluateLicense() As LicenseStatus
            If ArrayHelper.IsNullOrEmpty(ActivationKey) Then
                Mode = LicenseStatus.NotActivated
            ElseIf Not IsValidated() Then
                Mode = LicenseStatus.KeyInvalid
            ElseIf HasExpiration AndAlso Expiration < DateTime.Now Then
                Mode = LicenseStatus.Expired
            Else
                Mode = LicenseStatus.Valid
            End If
            If Errors.ContainsKey(LicenseStatus.ValidationError) Then Mode = Mode Or LicenseStatus.ValidationError
            Return Mode
        End Function

        ''' <summary>The public key the licence code is checked against (the constructors' applicationId).</summary>
        Public Property ApplicationId() As String
            Get
                Return PublicKey
            End Get
            Set(ByVal value As String)
                PublicKey = value
            End Set
        End Property

        ''' <summary>The hash the licence carries for the product it is bound to (its machine id field).</summary>
        Public ReadOnly Property MachineHash() As String
            Get
                Return MachineId
            End Get
        End Property

        Public ReadOnly Property ExpirationDate() As DateTime
            Get
                Return Expiration
            End Get
        End Property

        Public ReadOnly Property StartDate() As DateTime
            Get
                Return Created
            End Get
        End Property

        Public ReadOnly Property ActivationMessage() As String
            Get
                Return ResponseText
            End Get
        End Property

        Public Function GetMachineIdBytes() As Byte()
            Return CryptoHelper.HashString(Environment.MachineName, 32771UI)
        End Function

        Public Function GetMachineId() As String
            Return Convert.ToBase64String(GetMachineIdBytes())
        End Function

        Public Property ProductId() As String
            Get
                Return _productId
            End Get
            Set(ByVal value As String)
                _productId = value
            End Set
        End Property

        Public Property ApplicationName() As String
            Get
                Return _applicationName
            End Get
            Set(ByVal value As String)
                _applicationName = value
            End Set
        End Property

        Public Property TrialSettings() As String
            Get
                Return _trialSettings
            End Get
            Set(ByVal value As String)
                _trialSettings = value
            End Set
        End Property

        Public Property ServerAddress() As String
            Get
                Return ServerUrl
            End Get
            Set(ByVal value As String)
                ServerUrl = value
            End Set
        End Property

        ''' <summary>The location of the chosen storage kind, as the constructor sets it.</summary>
        Public Property StoragePath() As String
            Get
                Select Case ConfigKind
                    Case StorageKind.File : Return FilePath
                    Case StorageKind.Registry : Return RegistryPath
                    Case StorageKind.Xml : Return XmlPath
                    Case StorageKind.IsolatedStorage : Return IsolatedPath
                End Select
                Return String.Empty
            End Get
            Set(ByVal value As String)
                Select Case ConfigKind
                    Case StorageKind.File : FilePath = value
                    Case StorageKind.Registry : RegistryPath = value
                    Case StorageKind.Xml : XmlPath = value
                    Case StorageKind.IsolatedStorage : IsolatedPath = value
                End Select
            End Set
        End Property

        Friend ReadOnly Property IsolatedFileName() As String
            Get
                Return IsolatedPath
            End Get
        End Property

        ''' <summary>The stored form of the licence: the licence code TrySave writes and TryLoad reads back.</summary>
        Friend Property SerializedText() As String
            Get
                Return ActivationKey
            End Get
            Set(ByVal value As String)
                LicenseKey = value
            End Set
        End Property

        Friend ReadOnly Property Channel() As ActivationMode
            Get
                Return CurrentActivationMode
            End Get
        End Property

        Friend ReadOnly Property IsTrial() As Boolean
            Get
                Return ActivationState = ActivationState.Trial
            End Get
        End Property

        Friend ReadOnly Property IsTemporary() As Boolean
            Get
                Return IsTrial
            End Get
        End Property

        Friend ReadOnly Property HasSerial() As Boolean
            Get
                Return IsValidSerial(ActivationKey)
            End Get
        End Property

        Public ReadOnly Property UsesAllowed() As Integer
            Get
                Return MaxUses
            End Get
        End Property

        Public ReadOnly Property UsesDone() As Integer
            Get
                Return UsageCounter.Runs
            End Get
        End Property

        Public ReadOnly Property HasSessionLimit() As Boolean
            Get
                Return HasSeatLimit
            End Get
        End Property

        Public ReadOnly Property SessionsAllowed() As Integer
            Get
                Return SeatLimit
            End Get
        End Property

        Public ReadOnly Property SessionsDone() As Integer
            Get
                Return UsageCounter.Sessions
            End Get
        End Property

        Public ReadOnly Property HasLaunchLimit() As Boolean
            Get
                Return HasGracePeriod
            End Get
        End Property

        Public ReadOnly Property LaunchesAllowed() As Integer
            Get
                Return GracePeriodDays
            End Get
        End Property

        Public ReadOnly Property LaunchesDone() As Integer
            Get
                Return UsageCounter.Days
            End Get
        End Property

        ''' <summary>The settings store, loaded before its entries are read or changed.</summary>
        Friend ReadOnly Property SettingsStore() As SettingsStore
            Get
                TickWatcher.Initialize()
                Return TickWatcher
            End Get
        End Property

        ''' <summary>Reads the settings record that SetValue writes.</summary>
        Friend Function LoadSettings() As Byte()
            Using registryKey As RegistryKey = OpenSettingsKey(False)
                If registryKey IsNot Nothing Then Return TryCast(registryKey.GetValue(Nothing), Byte())
            End Using
            Return Nothing
        End Function

        Friend ReadOnly Property Counter() As LevelCounter
            Get
                If _counter Is Nothing Then _counter = New LevelCounter()
                Return _counter
            End Get
        End Property

        Friend ReadOnly Property Usage() As UsageMinutes
            Get
                If _usage Is Nothing Then _usage = New UsageMinutes()
                Return _usage
            End Get
        End Property

        Friend ReadOnly Property UpdateOptions() As LicenseUpdateOptions
            Get
                If _updateOptions Is Nothing Then _updateOptions = New LicenseUpdateOptions(Me)
                Return _updateOptions
            End Get
        End Property

        ''' <summary>The assembly the licence is for: the program that was started.</summary>
        Friend Sub CaptureCallerAssembly()
            If HostAssembly Is Nothing Then HostAssembly = Reflection.Assembly.GetEntryAssembly()
        End Sub

        ''' <summary>The text after separator in text, or Nothing when it holds none.</summary>
        Friend Function ExtractValue(ByVal text As String, ByVal separator As String) As String
            If ArrayHelper.IsNullOrEmpty(separator) Then Return Nothing
            Dim index As Integer = text.IndexOf(separator, StringComparison.Ordinal)
            If index < 0 Then Return Nothing
            Return text.Substring(index + separator.Length)
        End Function

        ''' <summary>Checks the licence taken over from the server once more.</summary>
        Friend Function CommitLicense() As Boolean
            Return IsValidated()
        End Function

        ''' <summary>Drops the raw licence bytes after the fields changed; copied tells they came from another licence.</summary>
        Friend Sub Invalidate(Optional ByVal copied As Boolean = False)
            _rawState = Nothing
            _isSynced = copied
        End Sub

        ''' <summary>Drops the raw licence bytes read for the old key.</summary>
        Friend Sub ResetCache()
            _rawState = Nothing
        End Sub

        Public Sub Release()
            Dispose()
        End Sub

    End Class

    ''' <summary>The level used of a layered licence (LicenseClient.MaximumLevel, Decrement).</summary>
    Friend NotInheritable Class LevelCounter
        Friend Value As Short
    End Class

    ''' <summary>Minutes used of a layered licence's timeouts (LicenseClient.IdleElapsed and the like).</summary>
    Friend NotInheritable Class UsageMinutes
        Friend IdleMinutes As Integer
        Friend ExpiryMinutes As Integer
        Friend RenewMinutes As Integer
    End Class

    ''' <summary>What LicenseClient.Reset2 resets after a refused activation: the validated state, so the next check runs again.</summary>
    Friend NotInheritable Class LicenseUpdateOptions
        Private ReadOnly _client As LicenseClient

        Friend Sub New(ByVal client As LicenseClient)
            _client = client
        End Sub

        Friend Sub Reset2()
            _client.ClearState()
        End Sub
    End Class
End Namespace
