' Stands in for the PCB host's PlacementOutline (MGCPCB): a "placementoutline" line (comp = refdes, pts).
Namespace MGCPCB
    <StandIn.Kind("placementoutline")>
    Partial Public Class PlacementOutline
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
