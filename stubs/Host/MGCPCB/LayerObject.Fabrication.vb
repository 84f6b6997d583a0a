' Stands in for the PCB host's LayerObject (MGCPCB), continued: a fabrication layer (type, side),
' and the LayerObjects collection that Pick takes as its layer filter.
Namespace MGCPCB
    Partial Public Class LayerObject
        Public Property FabricationType As EPcbFabricationType
        Public Property FabricationSide As EPcbSide
        Public Property IsFabrication As Boolean

        Public Sub SetFabricationLayer(type As EPcbFabricationType, side As EPcbSide)
            FabricationType = type
            FabricationSide = side
            IsFabrication = True
        End Sub
    End Class

    Partial Public Class LayerObjects
        Inherits PcbCollection(Of LayerObject)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub

        ''' <summary>Stand-in only: whether a picked fabrication object lies on one of these layers
        ''' (objects of other kinds, and fabrication layers not given, pass).</summary>
        Friend Function Admits(it As StandIn.Item) As Boolean
            If it.Kind <> "fabtext" AndAlso it.Kind <> "fabgfx" Then Return True
            Dim fabs = list.Where(Function(l) l.IsFabrication).ToList()
            If fabs.Count = 0 Then Return True
            Return fabs.Any(Function(l) (l.FabricationType = 0 OrElse CInt(it.Num("fab")) = l.FabricationType) AndAlso (CInt(it.Num("side", 1)) And l.FabricationSide) <> 0)
        End Function
    End Class
End Namespace
