' Stands in for the host's automation licence server (MGCPCBAutomationLicensing.Application). It
' always refuses: GetToken gives no token.

Namespace MGCPCBAutomationLicensing
    <ProgId("MGCPCBAutomationLicensing.Application")>
    Public Class Application
        Public Function GetToken(key As Integer) As Integer
            Throw New COMException("No automation licence is available.", &H80040154)
        End Function
    End Class
End Namespace
