' Stands in for the PCB host's FabricationLayerTexts collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class FabricationLayerTexts
        Inherits PcbCollection(Of FabricationLayerText)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
