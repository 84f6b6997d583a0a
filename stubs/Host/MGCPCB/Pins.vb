' Stands in for the PCB host's Pins collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Pins
        Inherits PcbCollection(Of Pin)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
