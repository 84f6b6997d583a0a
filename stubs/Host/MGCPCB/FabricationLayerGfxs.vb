' Stands in for the PCB host's FabricationLayerGfxs collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class FabricationLayerGfxs
        Inherits PcbCollection(Of FabricationLayerGfx)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
