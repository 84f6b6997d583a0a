' Stands in for the PCB host's BoardOutline (MGCPCB): the board outline line (pts).
Namespace MGCPCB
    <StandIn.Kind("boardoutline")>
    Partial Public Class BoardOutline
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
