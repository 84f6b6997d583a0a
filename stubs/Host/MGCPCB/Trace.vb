' Stands in for the PCB host's Trace (MGCPCB): a "trace" line (layer, net, width, pts).
Namespace MGCPCB
    <StandIn.Kind("trace")>
    Partial Public Class Trace
        Inherits ConductorLayerGfx

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property Length(Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Dim l = 0.0
                For i = 0 To Data.Points.Count - 2
                    l += Math.Sqrt((Data.Points(i + 1)(0) - Data.Points(i)(0)) ^ 2 + (Data.Points(i + 1)(1) - Data.Points(i)(1)) ^ 2)
                Next
                Return Design.ToUser(l, eUnit)
            End Get
        End Property
    End Class
End Namespace
