' Stands in for the PCB host's ConductiveAreas collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class ConductiveAreas
        Inherits PcbCollection(Of ConductiveArea)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
