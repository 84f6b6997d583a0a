Namespace Licensing
    ' The two properties LicenseClient.Activate sets before it shows the dialog.
    Partial Friend NotInheritable Class ActivationForm

        ''' <summary>The licence code offered in the key box.</summary>
        Public Property LicenseKey() As String
            Get
                Return txtKey.Text
            End Get
            Set(ByVal value As String)
                txtKey.Text = value
            End Set
        End Property

        ''' <summary>The caller's unique code, kept with the dialog.</summary>
        Public Property UniqueCode() As String
    End Class
End Namespace
