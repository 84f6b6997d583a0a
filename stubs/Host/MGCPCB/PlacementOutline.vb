' Stands in for the PCB host's PlacementOutline (MGCPCB): a "placeoutline" line (comp = refdes, pts).
Namespace MGCPCB
    <StandIn.Kind("placeoutline")>
    Partial Public Class PlacementOutline
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub
    End Class

    ''' <summary>Stands in for the PCB host's PlacementOutlines collection (MGCPCB).</summary>
    Partial Public Class PlacementOutlines
        Inherits PcbCollection(Of PlacementOutline)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
