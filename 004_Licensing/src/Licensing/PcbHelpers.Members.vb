Namespace Licensing
    ' Members of PcbHelpers that its callers use and no file of the first commit holds.
    Partial Module PcbHelpers

        ''' <summary>The program's main window, whose file dialogs the file helpers use.</summary>
        Public ReadOnly Property MainForm() As RF_and_Power_Pin_Exit.Main_Form
            Get
                Return RF_and_Power_Pin_Exit.Main_Form
            End Get
        End Property

        ''' <summary>
        ''' The host's licence for the document (as 005's licenseDoc): Validate(0) gives the key,
        ''' the host's licence server turns it into a token, Validate(token) licenses the document.
        ''' 1 when licensed; -1 on an application error, -2 when no licence server object is made,
        ''' -3 when the document refuses the token; 0 for no document.
        ''' </summary>
        Public Function IsReadOnly(ByVal docObj As MGCPCB.Document) As Short
            Dim licServer As Object
            Dim dockeyInternal, token As Integer
            If docObj Is Nothing Then Return 0
            Try
                dockeyInternal = docObj.Validate(0)
            Catch
                Return -1
            End Try
            Try
                licServer = CreateObject("MGCPCBAutomationLicensing.Application")
            Catch
                Return -2
            End Try
            If licServer Is Nothing Then Return -2
            Try
                token = licServer.GetToken(dockeyInternal)
            Catch
                Return -1
            End Try
            Try
                docObj.Validate(token)
            Catch
                Return -3
            End Try
            Return 1
        End Function

        ''' <summary>A point table with rows 0 to rows and columns 0 to cols, every entry 0.</summary>
        Public Function magic_array(ByVal rows As Integer, ByVal cols As Integer) As Object(,)
            Dim result(rows, cols) As Object
            For i As Integer = 0 To rows
                For j As Integer = 0 To cols
                    result(i, j) = 0.0
                Next
            Next
            Return result
        End Function

        Public Sub insert_array_values_dbl(ByVal ary As Object(,), ByVal row As Integer, ByVal col As Integer, ByVal value As Double)
            ary(row, col) = value
        End Sub

    End Module

    ''' <summary>The shared exit of the main window: the document is let go and the form closes.</summary>
    Friend NotInheritable Class FormExitHandler
        Friend Shared Sub CloseForm(ByVal form As Form)
            PcbHelpers.ReleaseDocument()
            form.Close()
        End Sub
    End Class

    Partial Friend NotInheritable Class LicenseClient
        ''' <summary>Throws unless the licence's status is Valid (TryCheck records the failure).</summary>
        Friend Sub Verify()
            Dim current As LicenseStatus = Status
            If current <> LicenseStatus.Valid Then Throw New InvalidOperationException(current.ToString())
        End Sub
    End Class
End Namespace
