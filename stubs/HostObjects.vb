' Stands in for the Visual Basic runtime's GetObject(, ProgId) attach to a running automation
' server, which Mono cannot do: it attaches to the running host stand-in (stubs/Host) instead,
' finding the class by its ProgId attribute (trailing version numbers such as ".863" or ".10.0" are ignored).
' The host "runs" when the environment variable PCB_DESIGN names a design file; otherwise the
' attach fails as it does when no host runs. Each program compiles this file into itself.
Namespace Global.Microsoft.VisualBasic
    Friend Module HostObjects
        Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
            Dim progId = If([Class], "")
            Dim m = System.Text.RegularExpressions.Regex.Match(progId, "^(.*?)(\.\d+)+$")
            If m.Success Then progId = m.Groups(1).Value
            Dim host = GetType(Global.MGCPCB.Application).Assembly
            For Each t In host.GetTypes()
                For Each a As System.Runtime.InteropServices.ProgIdAttribute In t.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), False)
                    If String.Equals(a.Value, progId, StringComparison.OrdinalIgnoreCase) AndAlso String.IsNullOrEmpty(PathName) AndAlso Global.StandIn.Design.IsRunning Then
                        Return Activator.CreateInstance(t)
                    End If
                Next
            Next
            Throw New Exception("Cannot create ActiveX component.")
        End Function
    End Module
End Namespace
