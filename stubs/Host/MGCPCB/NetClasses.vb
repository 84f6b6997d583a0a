' Stands in for the PCB host's NetClasses collection (MGCPCB): "(Default)", the "netclass" lines
' (name) and the classes the nets name.
Namespace MGCPCB
    Partial Public Class NetClasses
        Inherits PcbCollection(Of NetClass)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
