' Stands in for the PCB host's UserLayer (MGCPCB): a "userlayer" line (name).
Namespace MGCPCB
    <StandIn.Kind("userlayer")>
    Partial Public Class UserLayer
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
