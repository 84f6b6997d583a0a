' Stands in for the PCB host's PlacementObstruct (MGCPCB): a "placeobstruct" line (layer = side:
' 1 top, 512 bottom as the code puts them; width, type, pts, cut).
Namespace MGCPCB
    <StandIn.Kind("placeobstruct")>
    Partial Public Class PlacementObstruct
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
