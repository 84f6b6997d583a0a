' Stands in for the PCB host's RouteBorder (MGCPCB): the route border line (pts).
Namespace MGCPCB
    <StandIn.Kind("routeborder")>
    Partial Public Class RouteBorder
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
