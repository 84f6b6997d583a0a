' Stands in for the PCB host's UserLayerText (MGCPCB): a user-layer text line (userlayer = layer name, text, x, y).
Namespace MGCPCB
    <StandIn.Kind("userlayertext")>
    Partial Public Class UserLayerText
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
