' Stands in for the PCB host's ConductiveArea (MGCPCB): a conductive area (plane shape) line (layer, net, pts, cut).
Namespace MGCPCB
    <StandIn.Kind("area")>
    Partial Public Class ConductiveArea
        Inherits ConductorLayerGfx

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
