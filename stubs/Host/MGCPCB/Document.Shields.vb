' Stands in for the PCB host's Document (MGCPCB), continued: placement obstructs, plane shapes,
' board outline and route border put anew, holes by name and board contours, user layer texts and
' nets by name pattern.
Namespace MGCPCB
    Partial Public Class Document
        ''' <summary>Side of a placement obstruct layer: 1 top; 512 (or the last layer) bottom.</summary>
        Private Function ObstructSide(layer As Integer) As Integer
            If layer = 512 OrElse (layer = D.LayerCount AndAlso layer <> 1) Then Return 512
            Return layer
        End Function

        ''' <summary>The placement obstructs on a side (layer 0: both sides).</summary>
        Public ReadOnly Property PlacementObstructs(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional layer As Integer = 0) As PlacementObstructs
            Get
                Return New PlacementObstructs(D.WrapAll(Of PlacementObstruct)({"placeobstruct"}, Function(i) StandIn.Design.SelMatch(i, s) AndAlso (layer = 0 OrElse ObstructSide(i.Layer) = ObstructSide(layer))))
            End Get
        End Property

        Public Function PutPlacementObstruct(layer As Integer, width As Double, count As Integer, points As Object, Optional type As Integer = 0, Optional unused As Object = Nothing, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As PlacementObstruct
            Dim it As New StandIn.Item("placeobstruct")
            it.Layer = layer
            it.SetAttr("type", type)
            it.SetAttr("width", D.FromUser(width, eUnit))
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), PlacementObstruct)
        End Function

        Public ReadOnly Property PlaneShapes(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional layer As Integer = 0) As PlaneShapes
            Get
                Return New PlaneShapes(D.WrapAll(Of PlaneShape)({"planeshape"}, Function(i) StandIn.Design.SelMatch(i, s) AndAlso (layer = 0 OrElse i.Layer = layer)))
            End Get
        End Property

        ''' <summary>The one object of a kind (board outline, route border) is replaced by a new one.</summary>
        Private Function PutOutline(kind As String, count As Integer, points As Object, width As Double, eUnit As EPcbUnit) As StandIn.Item
            ' The points array holds numbers; an array of texts is refused.
            If CType(points, Array).Cast(Of Object)().Any(Function(v) TypeOf v Is String) Then Throw New Runtime.InteropServices.COMException("Invalid points array.", &H80070057)
            For Each old In D.OfKind(kind).ToList()
                D.Remove(old)
            Next
            Dim it As New StandIn.Item(kind)
            If width <> 0 Then it.SetAttr("width", D.FromUser(width, eUnit))
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return it
        End Function

        Public Function PutBoardOutline(count As Integer, points As Object, Optional width As Double = 0, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As BoardOutline
            Return CType(StandIn.Design.Wrap(PutOutline("boardoutline", count, points, width, eUnit)), BoardOutline)
        End Function

        Public Function PutRouteBorder(count As Integer, points As Object, Optional width As Double = 0, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As RouteBorder
            Return CType(StandIn.Design.Wrap(PutOutline("routeborder", count, points, width, eUnit)), RouteBorder)
        End Function

        ''' <summary>The names of the design's holes ("hole" lines: name, hole = drill size) that match the pattern.</summary>
        Public Function HoleNames(Optional pattern As String = "*", Optional b As Boolean = True) As Object()
            Return D.OfKind("hole").Select(Function(i) i.Name).Where(Function(n) n Like pattern).Cast(Of Object)().ToArray()
        End Function

        ''' <summary>The named hole, or Nothing when the design has none of that name.</summary>
        Public Function PutHole(name As String) As Hole
            Dim def = D.Find("hole", name)
            If def Is Nothing Then Return Nothing
            Return New Hole(New Padstack(def, 1, D.LayerCount))
        End Function

        ''' <summary>A board contour (a "contour" line) drilled with the hole along the points.</summary>
        Public Function PutContourEx(count As Integer, points As Object, startLayer As Integer, endLayer As Integer, hole As Hole, compensation As EPcbCompensationType, type As EPcbContourType, Optional b As Boolean = False, Optional unused As Object = Nothing, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Contour
            Dim it As New StandIn.Item("contour")
            it.Layer = startLayer
            it.SetAttr("start", startLayer)
            it.SetAttr("end", endLayer)
            If hole IsNot Nothing Then
                it.Attrs("hole") = hole.Name
                it.SetAttr("width", hole.Padstack.HoleDiameter)
            End If
            it.SetAttr("compensation", CInt(compensation))
            it.SetAttr("type", CInt(type))
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), Contour)
        End Function

        Public Function PutUserLayerText(text As String, x As Double, y As Double, userLayer As UserLayer, height As Double, Optional angle As Double = 0, Optional width As Double = 0, Optional font As String = "", Optional mirror As Integer = 0, Optional hJust As EPcbHorizontalJustification = EPcbHorizontalJustification.epcbJustifyHCenter, Optional vJust As EPcbVerticalJustification = EPcbVerticalJustification.epcbJustifyVCenter, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As UserLayerText
            Dim it As New StandIn.Item("userlayertext")
            it.Attrs("userlayer") = userLayer.Name
            it.Attrs("text") = text
            it.SetAttr("x", D.FromUser(x, eUnit))
            it.SetAttr("y", D.FromUser(y, eUnit))
            it.SetAttr("height", D.FromUser(height, eUnit))
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), UserLayerText)
        End Function

        ''' <summary>The nets whose names match the pattern (* and ? wildcards).</summary>
        Public ReadOnly Property Nets(s As EPcbSelectionType, b As Boolean, Optional pattern As String = "*") As Nets
            Get
                Return New Nets(D.WrapAll(Of Net)({"net"}, Function(i) StandIn.Design.SelMatch(i, s) AndAlso i.Name Like pattern))
            End Get
        End Property
    End Class
End Namespace
