' Stands in for the PCB host's RuleArea (MGCPCB): a "rulearea" line. 004 declares one and puts
' none, so it holds only what every design object has.
Namespace MGCPCB
    <StandIn.Kind("rulearea")>
    Partial Public Class RuleArea
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class
End Namespace
