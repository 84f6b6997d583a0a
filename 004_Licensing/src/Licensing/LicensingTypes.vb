' The enums and delegates of the Licensing library that its files use and no file of the first
' commit holds. Members and values are worked out from the callers (see the notes at each type).
Namespace Licensing

    ''' <summary>
    ''' Flag bits of a licence. The first 32 follow the order in which every mask of LicenseClient
    ''' lists them and are read from the licence as one UInt32; Layout lies past them, so every
    ''' mask clears it.
    ''' </summary>
    <Flags()>
    Friend Enum Permissions As Long
        Read = &H1L
        Write = &H2L
        Execute = &H4L
        Delete = &H8L
        Create = &H10L
        Modify = &H20L
        Share = &H40L
        Append = &H80L
        Lock = &H100L
        Sync = &H200L
        Hide = &H400L
        Archive = &H800L
        Temp = &H1000L
        Sparse = &H2000L
        Encrypt = &H4000L
        Compress = &H8000L
        Offline = &H10000L
        Index = &H20000L
        Pin = &H40000L
        Pad = &H80000L
        Trim = &H100000L
        Fill = &H200000L
        Seal = &H400000L
        Reset = &H800000L
        Pack = &H1000000L
        Scan = &H2000000L
        Tag = &H4000000L
        Sort = &H8000000L
        Merge = &H10000000L
        Split = &H20000000L
        Clip = &H40000000L
        Fuse = &H80000000L
        Layout = &H100000000L
    End Enum

    ''' <summary>
    ''' Status of a licence: 0 is a valid licence, every other value is a set of problem bits
    ''' (DescribeStatus walks the bits 1 to 2^26). The same bits key the Errors table. Unknown and
    ''' Unset are one value: a status not yet worked out.
    ''' </summary>
    <Flags()>
    Friend Enum LicenseStatus
        Valid = 0
        None = 0
        Unknown = &H1
        Unset = &H1
        NotActivated = &H2
        KeyInvalid = &H4
        Expired = &H8
        TrialExpired = &H10
        ValidationError = &H20
        KeyFormatError = &H40
        Storage = &H80
        Activation = &H100
        ActivationCheck = &H200
        AssemblyNameCheck = &H400
        AssemblyFileCheck = &H800
        SelfCheck = &H1000
        CheckFailed = &H2000
        Disposing = &H4000
        LimitReached = &H8000
        Refreshed = &H10000
        Registered = &H20000
        Registration = &H40000
        RemoteOverride = &H80000
        Restricted = &H100000
        Revoked = &H200000
        Persistent = &H400000
    End Enum

    ''' <summary>
    ''' Signature scheme of a licence. None (also None2) means no algorithm; IsLevelAllowed tests
    ''' the value as a set of bits.
    ''' </summary>
    <Flags()>
    Friend Enum AlgorithmKind
        None = 0
        None2 = 0
    End Enum

    Friend Enum ActivationResult
        Success = 0
        Failed = 1
        InvalidSerial = 2
        InvalidFormat = 3
    End Enum

    ''' <summary>
    ''' Where a licence is kept. 0 means no storage chosen (TryLoad and TrySave report it).
    ''' Disk is File, and the isolated storage has three names.
    ''' </summary>
    Friend Enum StorageKind
        File = 1
        Disk = 1
        Registry = 2
        Resource = 3
        IsolatedStorage = 4
        Isolated = 4
        Isolated_Storage = 4
        Xml = 5
        Any = 6
        Memory = 7
    End Enum

    ''' <summary>
    ''' How request texts are sent: Auto as they are, Strong hashed and enciphered, any other
    ''' value scrambled.
    ''' </summary>
    Friend Enum ToggleMode
        Auto = 0
        Strong = 1
    End Enum

    Friend Enum Scope
        [Default] = 0
    End Enum

    Friend Enum ActivationMode
        Standalone = 0
        Network = 1
        Server = 2
    End Enum

    ''' <summary>
    ''' Result of one background check: High when the registration was confirmed, Low when not.
    ''' </summary>
    Friend Enum Priority
        Low = 0
        High = 1
    End Enum

    ''' <summary>
    ''' Kind of a session entry: Idle an instant, Active an opened entry, Paused the closing of one.
    ''' </summary>
    Friend Enum StateMode
        Idle = 0
        Active = 1
        Paused = 2
    End Enum

    ''' <summary>
    ''' Options of the activation dialog; Default (0) opens it on the choices page.
    ''' </summary>
    <Flags()>
    Friend Enum ValidationOptions
        [Default] = 0
    End Enum

    ''' <summary>
    ''' Which parts of the licensed assembly name are stored (HasX) and compared (X): one byte, so
    ''' a stored part is a compared part.
    ''' </summary>
    <Flags()>
    Friend Enum AssemblyNameFlagsValue As Byte
        [Default] = 0
        Name = &H1
        HasName = &H1
        Major = &H2
        HasMajor = &H2
        Minor = &H4
        HasMinor = &H4
        Build = &H8
        HasBuild = &H8
        Revision = &H10
        HasRevision = &H10
        PublicKeyToken = &H20
        HasPublicKeyToken = &H20
    End Enum

    ''' <summary>
    ''' The option byte of a licence (LicenseClient.Options). A set value is a stored value, so
    ''' ExpirySet is HasTimestamp and KeySet is HasKey.
    ''' </summary>
    <Flags()>
    Friend Enum AssemblyNameFlags
        None = 0
        Persistent = &H1
        Enabled = &H2
        ExpirySet = &H4
        HasTimestamp = &H4
        Bound = &H8
        KeySet = &H10
        HasKey = &H10
        HasAlias = &H20
        HasHardwareId = &H40
    End Enum

    Friend Delegate Sub EntryChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
    Friend Delegate Sub RequestCompletedHandler(ByVal sender As Object, ByVal e As WebRequestEventArgs)
    Friend Delegate Sub ValueChangedHandler(ByVal sender As Object, ByVal e As ProbeEventArgs)
    Friend Delegate Sub StoreEntry(ByVal sender As Object, ByVal e As DataChunkEventArgs)
    Friend Delegate Sub ProgressHandler(ByVal sender As Object, ByVal e As ByteChunkEventArgs)
    Friend Delegate Sub StatusChangedHandler(ByVal sender As Object, ByVal e As EventArgs)

End Namespace

''' <summary>
''' Validation state of a licence (LicenseClient.ActivationState); the files reach it both as
''' ActivationState and as Global.ActivationState.
''' </summary>
Friend Enum ActivationState
    None = 0
    Unknown = 1
    Valid = 2
    Invalid = 3
    Failed = 4
    Trial = 5
End Enum
