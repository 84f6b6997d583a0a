' Stands in for the PCB host's Properties collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Properties
        Inherits PcbCollection(Of [property])

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
