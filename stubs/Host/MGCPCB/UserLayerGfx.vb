' Stands in for the PCB host's UserLayerGfx (MGCPCB): a user-layer graphic line (userlayer = layer name, width, pts).
Namespace MGCPCB
    <StandIn.Kind("userlayergfx")>
    Partial Public Class UserLayerGfx
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
