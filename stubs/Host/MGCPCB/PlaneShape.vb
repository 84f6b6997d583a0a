' Stands in for the PCB host's PlaneShape (MGCPCB): a "planeshape" line (layer, net, pts).
Namespace MGCPCB
    <StandIn.Kind("planeshape")>
    Partial Public Class PlaneShape
        Inherits ConductorLayerGfx

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public Overrides ReadOnly Property Type2 As Integer
            Get
                Return EPcbConductorLayerGfxType.epcbGfxPlaneShape
            End Get
        End Property
    End Class
End Namespace
