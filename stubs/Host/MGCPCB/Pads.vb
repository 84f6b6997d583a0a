' Stands in for the PCB host's Pads collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Pads
        Inherits PcbCollection(Of Pad)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
