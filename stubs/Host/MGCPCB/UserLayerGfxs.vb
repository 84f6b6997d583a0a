' Stands in for the PCB host's UserLayerGfxs collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class UserLayerGfxs
        Inherits PcbCollection(Of UserLayerGfx)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
