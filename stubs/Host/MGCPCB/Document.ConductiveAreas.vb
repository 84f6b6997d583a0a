' Stands in for the PCB host's Document (MGCPCB), continued: PutConductiveArea adds a conductive
' area ("area" line) on a layer and net from a points array (arc entries kept as given).
Namespace MGCPCB
    Partial Public Class Document
        Public Function PutConductiveArea(layer As Integer, net As Net, count As Integer, points As Object, Optional cutouts As Object = Nothing, Optional anchor As EPcbAnchorType = EPcbAnchorType.epcbAnchorNone, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As ConductiveArea
            Dim it As New StandIn.Item("area")
            it.Layer = layer
            it.Net = If(net Is Nothing, "", net.Name)
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), ConductiveArea)
        End Function
    End Class
End Namespace
