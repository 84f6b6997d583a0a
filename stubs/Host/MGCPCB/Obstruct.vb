' Stands in for the PCB host's Obstruct (MGCPCB): an obstruct line (layer, type, width, pts).
Namespace MGCPCB
    <StandIn.Kind("obstruct")>
    Partial Public Class Obstruct
        Inherits ConductorLayerGfx

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
