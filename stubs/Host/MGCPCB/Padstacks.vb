' Stands in for the PCB host's Padstacks collection (MGCPCB).
Namespace MGCPCB
    Partial Public Class Padstacks
        Inherits PcbCollection(Of Padstack)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
