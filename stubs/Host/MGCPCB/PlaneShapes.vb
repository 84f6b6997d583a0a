' Stands in for the PCB host's PlaneShapes collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class PlaneShapes
        Inherits PcbCollection(Of PlaneShape)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
