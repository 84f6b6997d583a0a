' Stands in for the PCB host's Components collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Components
        Inherits PcbCollection(Of Component)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
