' Stands in for the licence library's CryptoLicense (LogicNP.CryptoLicensing). It always refuses:
' Status is never Valid, no user data, no feature present.
Namespace LogicNP.CryptoLicensing
    Public Class CryptoLicense
        Public Sub New()
        End Sub

        Public Sub New(licenseCode As String, validationKey As String)
        End Sub

        Public ReadOnly Property Status As LicenseStatus
            Get
                Return LicenseStatus.KeyInvalid
            End Get
        End Property

        Public ReadOnly Property UserData As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property DateExpires As Date
            Get
                Return Date.MinValue
            End Get
        End Property

        Public Function IsFeaturePresentEx(mask As Integer) As Boolean
            Return False
        End Function
    End Class
End Namespace
