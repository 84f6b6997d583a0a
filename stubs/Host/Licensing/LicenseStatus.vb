' Stands in for the licence library's LicenseStatus (LogicNP.CryptoLicensing).
Namespace LogicNP.CryptoLicensing
    Public Enum LicenseStatus
        Valid = 0
        Unset = 1
        None = 2
        Unknown = 3
        Expired = 4
        TrialExpired = 5
        KeyInvalid = 6
        KeyFormatError = 7
        ValidationError = 8
        CheckFailed = 9
        LimitReached = 10
        Revoked = 11
        NotActivated = 12
        Activation = 13
        ActivationCheck = 14
        AssemblyFileCheck = 15
        AssemblyNameCheck = 16
        Disposing = 17
        EvaluationTampered = 18
        Persistent = 19
        Refreshed = 20
        Registered = 21
        Registration = 22
        RemoteOverride = 23
        Restricted = 24
        SelfCheck = 25
        Storage = 26
    End Enum
End Namespace
