' Stands in for the PCB host's Document (MGCPCB), continued: fabrication layer graphics.
Namespace MGCPCB
    Partial Public Class Document
        Public Function PutFabricationLayerGfx(type As EPcbFabricationType, side As EPcbSide, width As Double, count As Integer, points As Object, Optional filled As Boolean = False, Optional component As Object = Nothing, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As FabricationLayerGfx
            Dim it As New StandIn.Item("fabgfx")
            it.SetAttr("fab", CInt(type))
            it.SetAttr("side", CInt(side))
            it.SetAttr("width", D.FromUser(width, eUnit))
            it.SetAttr("filled", If(filled, 1, 0))
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), FabricationLayerGfx)
        End Function
    End Class
End Namespace
