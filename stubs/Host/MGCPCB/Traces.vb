' Stands in for the PCB host's Traces collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Traces
        Inherits PcbCollection(Of Trace)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
