' Stands in for the PCB host's Vias collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Vias
        Inherits PcbCollection(Of Via)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
