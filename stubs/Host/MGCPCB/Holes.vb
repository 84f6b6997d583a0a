' Stands in for the PCB host's Holes collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Holes
        Inherits PcbCollection(Of Hole)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
