' Stands in for the PCB host's Document (MGCPCB), continued: components by type and name pattern,
' fabrication texts and graphics, FindComponent, PutFabricationLayerText, net classes, dimensions.
Namespace MGCPCB
    Partial Public Class Document
        ''' <summary>Components by selection, type and refdes pattern ("" or "*" for all; * and ? wildcards).</summary>
        Public ReadOnly Property Components(s As EPcbSelectionType, compType As EPcbComponentType, cellType As EPcbCelltype, pattern As String) As Components
            Get
                Return New Components(D.WrapAll(Of Component)({"component"}, Function(i) StandIn.Design.SelMatch(i, s) AndAlso
                    (compType = EPcbComponentType.epcbCompAll OrElse CType(StandIn.Design.Wrap(i), Component).Type = compType) AndAlso
                    (String.IsNullOrEmpty(pattern) OrElse i.Str("refdes") Like pattern)))
            End Get
        End Property

        ''' <summary>Stand-in only: whether a fabrication line matches type (0 all), selection and side.</summary>
        Friend Shared Function FabMatch(i As StandIn.Item, type As EPcbFabricationType, s As EPcbSelectionType, side As EPcbSide) As Boolean
            Return (type = EPcbFabricationType.epcbFabAll OrElse CInt(i.Num("fab")) = type) AndAlso StandIn.Design.SelMatch(i, s) AndAlso (CInt(i.Num("side", 1)) And side) <> 0
        End Function

        Public ReadOnly Property FabricationLayerTexts(Optional ByVal type As EPcbFabricationType = EPcbFabricationType.epcbFabAll, Optional ByVal s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional ByVal side As EPcbSide = EPcbSide.epcbSideTopOrBottom, Optional ByVal bIncludeComponents As Boolean = True) As FabricationLayerTexts
            Get
                Return New FabricationLayerTexts(D.WrapAll(Of FabricationLayerText)({"fabtext"}, Function(i) FabMatch(i, type, s, side) AndAlso (bIncludeComponents OrElse i.Str("comp") = "")))
            End Get
        End Property

        Public ReadOnly Property FabricationLayerGfxs(Optional ByVal type As EPcbFabricationType = EPcbFabricationType.epcbFabAll, Optional ByVal s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional ByVal side As EPcbSide = EPcbSide.epcbSideTopOrBottom, Optional ByVal bIncludeComponents As Boolean = True) As FabricationLayerGfxs
            Get
                Return New FabricationLayerGfxs(D.WrapAll(Of FabricationLayerGfx)({"fabgfx"}, Function(i) FabMatch(i, type, s, side) AndAlso (bIncludeComponents OrElse i.Str("comp") = "")))
            End Get
        End Property

        Public Function FindComponent(refdes As String) As Component
            Return CType(StandIn.Design.Wrap(D.Items.FirstOrDefault(Function(i) i.Kind = "component" AndAlso i.Str("refdes") = refdes)), Component)
        End Function

        ''' <summary>Places a fabrication text; height and pen width in eUnit, orientation 0.</summary>
        Public Function PutFabricationLayerText(text As String, x As Double, y As Double, type As EPcbFabricationType, side As EPcbSide, height As Double, mirrored As Boolean, penWidth As Double, font As String, attr As EPcbTextAttr, hJust As EPcbHorizontalJustification, vJust As EPcbVerticalJustification, Optional component As Component = Nothing, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent, Optional eAngleUnit As EPcbAngleUnit = EPcbAngleUnit.epcbAngleUnitDegrees) As FabricationLayerText
            Dim it As New StandIn.Item("fabtext")
            it.SetAttr("fab", CInt(type))
            it.SetAttr("side", CInt(side))
            If component IsNot Nothing Then it.Attrs("comp") = component.RefDes
            it.Attrs("text") = text
            it.SetAttr("x", D.FromUser(x, eUnit)) : it.SetAttr("y", D.FromUser(y, eUnit))
            it.SetAttr("height", D.FromUser(height, eUnit))
            it.SetAttr("width", D.FromUser(penWidth, eUnit))
            it.Attrs("font") = font
            it.SetAttr("mirror", If(mirrored, 1, 0))
            it.SetAttr("hjust", CInt(hJust)) : it.SetAttr("vjust", CInt(vJust))
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), FabricationLayerText)
        End Function

        ''' <summary>"(Default)", the "netclass" lines and the classes the nets name; scheme is not used.</summary>
        Public ReadOnly Property NetClasses(Optional scheme As String = "") As NetClasses
            Get
                Dim names As New List(Of String) From {"(Default)"}
                names.AddRange(D.OfKind("netclass").Select(Function(i) i.Name))
                names.AddRange(D.OfKind("net").Select(Function(i) i.Str("netclass", "(Default)")))
                Return New NetClasses(names.Distinct().Select(Function(n) New NetClass(D, n)))
            End Get
        End Property

        Public ReadOnly Property Dimensions(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Dimensions
            Get
                Return New Dimensions(Sel(Of Dimension)("dimension", s))
            End Get
        End Property
    End Class
End Namespace
