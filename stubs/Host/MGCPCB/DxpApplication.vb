' Stands in for the PCB host's Application under the ProgId that 003 (place_designators) attaches
' to, "DxP.Application" with its version number: the same stand-in application.

Namespace MGCPCB
    <ProgId("DxP.Application")>
    Public Class DxpApplication
        Inherits Application
    End Class
End Namespace
