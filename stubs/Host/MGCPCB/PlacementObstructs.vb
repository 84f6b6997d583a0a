' Stands in for the PCB host's PlacementObstructs collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class PlacementObstructs
        Inherits PcbCollection(Of PlacementObstruct)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
