' Stands in for the PCB host's LayerRanges collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class LayerRanges
        Inherits PcbCollection(Of LayerRange)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
