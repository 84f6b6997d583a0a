' Stands in for the PCB host's Component (MGCPCB), continued: position, type, its fabrication
' texts and graphics (the "fabtext" and "fabgfx" lines with comp=refdes) and its extents.
' Attr comptype=testpoint marks a test point.
Namespace MGCPCB
    Partial Public Class Component
        Public ReadOnly Property X(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return PositionX(eUnit)
            End Get
        End Property

        Public ReadOnly Property Y(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return PositionY(eUnit)
            End Get
        End Property

        Public ReadOnly Property Type As EPcbComponentType
            Get
                Return If(Data.Str("comptype") = "testpoint", EPcbComponentType.epcbCompTestPoint, EPcbComponentType.epcbCompGeneral)
            End Get
        End Property

        Private Function Owned(kind As String) As Func(Of StandIn.Item, Boolean)
            Return Function(i) i.Kind = kind AndAlso i.Str("comp") = RefDes
        End Function

        Public ReadOnly Property FabricationLayerTexts(Optional ByVal type As EPcbFabricationType = EPcbFabricationType.epcbFabAll, Optional ByVal s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional ByVal side As EPcbSide = EPcbSide.epcbSideTopOrBottom) As FabricationLayerTexts
            Get
                Return New FabricationLayerTexts(Design.WrapAll(Of FabricationLayerText)({"fabtext"}, Function(i) Owned("fabtext")(i) AndAlso Document.FabMatch(i, type, s, side)))
            End Get
        End Property

        Public ReadOnly Property FabricationLayerGfxs(Optional ByVal type As EPcbFabricationType = EPcbFabricationType.epcbFabAll, Optional ByVal s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional ByVal side As EPcbSide = EPcbSide.epcbSideTopOrBottom) As FabricationLayerGfxs
            Get
                Return New FabricationLayerGfxs(Design.WrapAll(Of FabricationLayerGfx)({"fabgfx"}, Function(i) Owned("fabgfx")(i) AndAlso Document.FabMatch(i, type, s, side)))
            End Get
        End Property

        ''' <summary>The box of its placement outlines, else of its pins, else its origin.</summary>
        Public Overrides ReadOnly Property Extrema As Extrema
            Get
                Dim items = Design.Items.Where(Owned("placementoutline")).ToList()
                If items.Count = 0 Then items = Design.Items.Where(Function(i) i.Kind = "pin" AndAlso i.Str("comp") = RefDes).ToList()
                Dim boxes = items.Select(Function(i) i.Bounds()).Where(Function(b) b IsNot Nothing).ToList()
                If boxes.Count = 0 Then Return New Extrema(Design, Data.Num("x"), Data.Num("y"), Data.Num("x"), Data.Num("y"))
                Return New Extrema(Design, boxes.Min(Function(b) b(0)), boxes.Min(Function(b) b(1)), boxes.Max(Function(b) b(2)), boxes.Max(Function(b) b(3)))
            End Get
        End Property
    End Class
End Namespace
