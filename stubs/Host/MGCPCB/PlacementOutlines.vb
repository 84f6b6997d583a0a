' Stands in for the PCB host's PlacementOutlines collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class PlacementOutlines
        Inherits PcbCollection(Of PlacementOutline)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
