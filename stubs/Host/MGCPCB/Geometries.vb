' Stands in for the PCB host's Geometries collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Geometries
        Inherits PcbCollection(Of Geometry)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
