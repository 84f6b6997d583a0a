' Stands in for the PCB host's UserLayerTexts collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class UserLayerTexts
        Inherits PcbCollection(Of UserLayerText)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
