' Stands in for the PCB host's Document (MGCPCB): the running design (StandIn.Design). Collections,
' Put*, Pick, transactions, units and Save work on the model; Validate gives a key for 0 and
' accepts no token (licence checks stay in force).

Namespace MGCPCB
    Partial Public Class Document
        Public ReadOnly D As StandIn.Design
        Private ReadOnly app As Application

        Public Sub New(d As StandIn.Design, Optional app As Application = Nothing)
            Me.D = d
            Me.app = If(app, New Application())
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return app
            End Get
        End Property

        ' ---- licence ----
        ''' <summary>Validate(0) gives the document key; no token is accepted.</summary>
        Public Function Validate(token As Integer) As Integer
            If token = 0 Then Return Math.Abs(D.FilePath.GetHashCode() Mod 1000000) + 1
            Throw New COMException("Invalid license token.", &H80004005)
        End Function

        ' ---- file, units, setup ----
        ''' <summary>The design file's full path with backslashes, as the host gives it.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return D.FilePath.Replace("/", "\")
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(D.FilePath)
            End Get
        End Property

        ''' <summary>The design's folder with backslashes (no trailing backslash).</summary>
        Public ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(D.FilePath).Replace("/", "\")
            End Get
        End Property

        Public Function Save() As Boolean
            D.Save()
            Return True
        End Function

        Public Property CurrentUnit As EPcbUnit
            Get
                Return CType(D.CurrentUnit, EPcbUnit)
            End Get
            Set(value As EPcbUnit)
                If value <> EPcbUnit.epcbUnitCurrent Then D.CurrentUnit = value
            End Set
        End Property

        Public ReadOnly Property SetupParameter As SetupParameter
            Get
                Return New SetupParameter(D)
            End Get
        End Property

        Public ReadOnly Property LayerCount As Integer
            Get
                Return D.LayerCount
            End Get
        End Property

        Public ReadOnly Property Clearance As Clearance
            Get
                Return New Clearance(D)
            End Get
        End Property

        Public ReadOnly Property ActiveView As View
            Get
                Return app.ActiveView
            End Get
        End Property

        Public ReadOnly Property PadstackEditor As PadstackEditorLib.PadstackEditorDlg
            Get
                Return New PadstackEditorLib.PadstackEditorDlg(D)
            End Get
        End Property

        ' ---- transactions ----
        Public Function TransactionStart(Optional drcMode As EPcbDRCMode = EPcbDRCMode.epcbDRCModeDRC) As Boolean
            D.BeginTransaction(drcMode)
            Return True
        End Function

        Public Function TransactionEnd(Optional commit As Boolean = True) As Boolean
            D.EndTransaction(commit)
            Return True
        End Function

        ' ---- collections ----
        Private Function Sel(Of T)(kind As String, s As EPcbSelectionType, Optional layer As Integer = 0) As List(Of T)
            Return D.WrapAll(Of T)({kind}, Function(i) StandIn.Design.SelMatch(i, s) AndAlso (layer = 0 OrElse i.Layer = layer))
        End Function

        Public ReadOnly Property Nets(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Nets
            Get
                Return New Nets(Sel(Of Net)("net", s))
            End Get
        End Property

        Public ReadOnly Property Vias(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Vias
            Get
                Return New Vias(Sel(Of Via)("via", s))
            End Get
        End Property

        Public ReadOnly Property Pins(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Pins
            Get
                Return New Pins(Sel(Of Pin)("pin", s))
            End Get
        End Property

        Public ReadOnly Property Components(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Components
            Get
                Return New Components(Sel(Of Component)("component", s))
            End Get
        End Property

        Public ReadOnly Property MountingHoles(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As MountingHoles
            Get
                Return New MountingHoles(Sel(Of MountingHole)("mountinghole", s))
            End Get
        End Property

        Public ReadOnly Property Traces(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional layer As Integer = 0) As Traces
            Get
                Return New Traces(Sel(Of Trace)("trace", s, layer))
            End Get
        End Property

        Public ReadOnly Property ConductiveAreas(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional layer As Integer = 0) As ConductiveAreas
            Get
                Return New ConductiveAreas(Sel(Of ConductiveArea)("area", s, layer))
            End Get
        End Property

        Public ReadOnly Property LayerRanges As LayerRanges
            Get
                Return New LayerRanges(Sel(Of LayerRange)("layerrange", EPcbSelectionType.epcbSelectAll))
            End Get
        End Property

        Public ReadOnly Property UserLayers As UserLayers
            Get
                Return New UserLayers(Sel(Of UserLayer)("userlayer", EPcbSelectionType.epcbSelectAll))
            End Get
        End Property

        Public ReadOnly Property RouteBorder As RouteBorder
            Get
                Return CType(StandIn.Design.Wrap(D.OfKind("routeborder").FirstOrDefault()), RouteBorder)
            End Get
        End Property

        Public ReadOnly Property BoardOutline As BoardOutline
            Get
                Return CType(StandIn.Design.Wrap(D.OfKind("boardoutline").FirstOrDefault()), BoardOutline)
            End Get
        End Property

        Public Function FindNet(name As String) As Net
            Return CType(StandIn.Design.Wrap(D.Find("net", name)), Net)
        End Function

        Public Function FindUserLayer(name As String) As UserLayer
            Return CType(StandIn.Design.Wrap(D.Find("userlayer", name)), UserLayer)
        End Function

        Public ReadOnly Property UserLayerGfxs(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional userLayerName As String = "", Optional bInclude As Boolean = False) As UserLayerGfxs
            Get
                Return New UserLayerGfxs(D.WrapAll(Of UserLayerGfx)({"userlayergfx"}, Function(i) StandIn.Design.SelMatch(i, s) AndAlso (userLayerName = "" OrElse userLayerName = "*" OrElse i.Str("userlayer") = userLayerName)))
            End Get
        End Property

        Public ReadOnly Property UserLayerTexts(Optional s As EPcbSelectionType = EPcbSelectionType.epcbSelectAll, Optional userLayerName As String = "", Optional bInclude As Boolean = False) As UserLayerTexts
            Get
                Return New UserLayerTexts(D.WrapAll(Of UserLayerText)({"userlayertext"}, Function(i) StandIn.Design.SelMatch(i, s) AndAlso (userLayerName = "" OrElse userLayerName = "*" OrElse i.Str("userlayer") = userLayerName)))
            End Get
        End Property

        ' ---- Put* ----
        ''' <summary>The named padstack over a layer span, or Nothing when the design has none of that name.</summary>
        Public Function PutPadstack(startLayer As Integer, endLayer As Integer, name As String, Optional b1 As Boolean = False, Optional b2 As Boolean = False) As Padstack
            Dim def = D.Find("padstack", name)
            If def Is Nothing Then Return Nothing
            Return New Padstack(def, startLayer, endLayer)
        End Function

        ''' <summary>Places a via; with DRC on (the transaction's mode) a via that breaks a clearance is not placed (Nothing).</summary>
        Public Function PutVia(x As Double, y As Double, padstack As Padstack, net As Net, Optional Type As Object = Nothing, Optional AnchorType As EPcbAnchorType = EPcbAnchorType.epcbAnchorNone, Optional ValueInUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Via
            If padstack Is Nothing Then Throw New COMException("Invalid padstack.", &H80070057)
            Dim fx = D.FromUser(x, ValueInUnit), fy = D.FromUser(y, ValueInUnit)
            Dim netName = If(net Is Nothing, "", net.Name)
            If D.DrcMode = EPcbDRCMode.epcbDRCModeDRC AndAlso Not D.ViaFits(fx, fy, StandIn.Design.Pad(padstack.Def) / 2, netName, padstack.StartLayer, padstack.EndLayer) Then Return Nothing
            Dim it As New StandIn.Item("via")
            it.SetAttr("x", fx) : it.SetAttr("y", fy)
            it.Attrs("padstack") = padstack.Name
            it.SetAttr("start", Math.Min(padstack.StartLayer, padstack.EndLayer))
            it.SetAttr("end", Math.Max(padstack.StartLayer, padstack.EndLayer))
            it.Net = netName
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), Via)
        End Function

        Public Function PutTrace(layer As Integer, net As Net, width As Double, count As Integer, points As Object, Optional unused As Object = Nothing, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Trace
            Dim it As New StandIn.Item("trace")
            it.Layer = layer
            it.Net = If(net Is Nothing, "", net.Name)
            it.SetAttr("width", D.FromUser(width, eUnit))
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), Trace)
        End Function

        Public Function PutObstruct(layer As Integer, width As Double, count As Integer, points As Object, type As EPcbObstructType, Optional b As Boolean = False, Optional unused As Object = Nothing, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As ConductorLayerGfx
            Dim it As New StandIn.Item("obstruct")
            it.Layer = layer
            it.SetAttr("type", CInt(type))
            it.SetAttr("width", D.FromUser(width, eUnit))
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), ConductorLayerGfx)
        End Function

        Public Function PutUserLayerGfx(userLayer As UserLayer, width As Double, count As Integer, points As Object, Optional filled As Boolean = False, Optional unused As Object = Nothing, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As UserLayerGfx
            Dim it As New StandIn.Item("userlayergfx")
            it.Attrs("userlayer") = userLayer.Name
            it.SetAttr("width", D.FromUser(width, eUnit))
            it.Points = D.FromArray(points, count, eUnit)
            D.Add(it)
            Return CType(StandIn.Design.Wrap(it), UserLayerGfx)
        End Function

        ' ---- pick ----
        ''' <summary>The kinds each EPcbObjectClassType picks (extend for new kinds).</summary>
        Public Shared ReadOnly PickKinds As New Dictionary(Of EPcbObjectClassType, String()) From {
            {EPcbObjectClassType.epcbObjectClassPadstackObject, {"via", "pin", "mountinghole"}},
            {EPcbObjectClassType.epcbObjectClassPin, {"pin"}},
            {EPcbObjectClassType.epcbObjectClassConductorLayerGfx, {"trace", "area", "obstruct", "contour"}},
            {EPcbObjectClassType.epcbObjectClassUserLayerGfx, {"userlayergfx"}},
            {EPcbObjectClassType.epcbObjectClassFabricationLayerGfx, {"fabgfx"}},
            {EPcbObjectClassType.epcbObjectClassFabricationLayerText, {"fabtext"}},
            {EPcbObjectClassType.epcbObjectClassComponent, {"component"}}}

        ''' <summary>The objects of the class whose extents touch the box.</summary>
        Public Function Pick(x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional classType As EPcbObjectClassType = EPcbObjectClassType.epcbObjectClassAll, Optional filter As Object = Nothing, Optional b1 As Boolean = False, Optional b2 As Boolean = False, Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Objects
            Dim box = {D.FromUser(Math.Min(x1, x2), eUnit), D.FromUser(Math.Min(y1, y2), eUnit), D.FromUser(Math.Max(x1, x2), eUnit), D.FromUser(Math.Max(y1, y2), eUnit)}
            Dim kinds As String() = Nothing
            If Not PickKinds.TryGetValue(classType, kinds) Then kinds = PickKinds.Values.SelectMany(Function(k) k).Distinct().ToArray()
            Dim res As New Objects
            For Each it In D.OfKind(kinds)
                Dim o = TryCast(StandIn.Design.Wrap(it), PcbObject)
                If o Is Nothing Then Continue For
                If TypeOf filter Is LayerObjects AndAlso Not CType(filter, LayerObjects).Admits(it) Then Continue For
                If StandIn.Geo.BoxesTouch(box, o.Extrema.Box) Then res.Add(o)
            Next
            Return res
        End Function
    End Class
End Namespace
