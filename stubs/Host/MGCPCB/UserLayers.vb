' Stands in for the PCB host's UserLayers collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class UserLayers
        Inherits PcbCollection(Of UserLayer)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
