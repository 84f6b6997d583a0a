' Stands in for the PCB host's MountingHoles collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class MountingHoles
        Inherits PcbCollection(Of MountingHole)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
