' Stands in for the PCB host's Nets collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Nets
        Inherits PcbCollection(Of Net)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
