' Stands in for the PCB host's Clearance (MGCPCB): the design's clearance rules, "clearance" lines
' (a, b = via/trace/pad/plane or *, value).
Namespace MGCPCB
    Partial Public Class Clearance
        Friend ReadOnly D As StandIn.Design

        Public Sub New(d As StandIn.Design)
            Me.D = d
        End Sub

        Public Function GetClearanceRule(itemA As Object, itemB As Object, layerA As Integer, layerB As Integer, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Return D.ToUser(D.ClearanceValue(StandIn.Design.ClearanceClass(itemA), StandIn.Design.ClearanceClass(itemB)), eUnit)
        End Function
    End Class
End Namespace
