' Stands in for the PCB host's Objects collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Objects
        Inherits PcbCollection(Of Object)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
