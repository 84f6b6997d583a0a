' Shared state and helpers for placing reference-designator text on the silkscreen or assembly
' layers of the board open through CadAutomation. order_comps_by_size ranks components by
' placement-outline area. prepare_comps moves existing designator text off the board, or keeps
' silk text that already passes. check_silk_text tests whether a candidate text rectangle held in
' TextRect lies inside the board and is clear of fabrication items, pads and listed net classes.
' get_rekt measures a text with a GDI font to build that rectangle, and the rotate and resize
' helpers reshape it. Most helpers pass data through the module's public fields rather than
' parameters, so TextRect, board_geom, obj_mode, side and fgx_id have to be set before the checks
' run.
Imports Licensing

Namespace place_designators
Public Module Module_Public_Items
    ''' <summary>
    ''' When True, check_silk_text also rejects rectangles over conductor shapes, planes or traces
    ''' whose net class is listed in netclasses_to_avoid; it checks layer 1 for side 1 and the last
    ''' layer otherwise.
    ''' </summary>
    Public avoid_nets As Boolean
    Public comp As MGCPCB.Component
    Public refdes As String
    Public comp_selected As Integer
    ''' <summary>
    ''' Side value 1 or 2; setup_layers uses it to choose display items and the active layer, and
    ''' check_silk_text uses it to choose the conductor layer to inspect.
    ''' </summary>
    Public side As Integer
    Public txt_location As Integer
    Public txtorientation As Integer
    Public txt_orientation As Integer
    Public fablos As MGCPCB.LayerObjects
    Public fablo As MGCPCB.LayerObject
    Public assy_refdes_ht_start As Integer
    Public RefdesHeightAlt As Integer
    Public min_assy_refdes_ht As Integer
    Public min_silk_refdes_ht As Integer
    Public silk_refdes_ht_start As Integer
    Public scan_step As Integer
    Public max_cross_dist As Integer
    Public dist_past_part_edge As Integer
    ''' <summary>
    ''' silklfactor and assylfactor scale the half-height in resize_rct; the place_l and place_h
    ''' factor pairs scale the measured text width and height in get_rekt.
    ''' </summary>
    Public silklfactor As Double
    Public silkplace_l_factor As Double
    Public silkplace_h_factor As Double
    Public assylfactor As Double
    Public assyplace_l_factor As Double
    Public assyplace_h_factor As Double
    ''' <summary>
    ''' Multiplier from text height to stroke width in set_stroke_width.
    ''' </summary>
    Public stroke_factor As Double
    ''' <summary>
    ''' Bounding box shared across methods: order_comps_by_size, get_extents_for_assytxt and
    ''' get_extents_for_silktxt overwrite all four values on each call, so read them right after the
    ''' call that filled them.
    ''' </summary>
    Public maxx As Double
    Public minx As Double
    Public maxy As Double
    Public miny As Double
    ''' <summary>
    ''' Set by order_comps_by_size: the largest and smallest outline areas seen, and the mean over
    ''' the components it counted.
    ''' </summary>
    Public max_area As Double
    Public min_area As Double
    Public area_factor As Double
    Public area_average As Double
    Public silkfont_str As String
    Public assyfont_str As String
    Public txt_type As Integer
    ''' <summary>
    ''' Set by prepare_comps; board_geom is the polygon used for the enclosure tests in this module.
    ''' </summary>
    Public BoardOutline As MGCPCB.BoardOutline
    Public board_geom As MGCPCB.Geometry
    Public kill_loop As Boolean
    Public layer_setup_complete As Boolean
    Public old_stroke_factor As String
    Public error_file_path As String
    Public sdd_home As String
    Public quadrant_only As Boolean
    Public scan_steps As Integer
    Public aspect_ratio As Double
    Public old_aspect_ratio As Double
    Public filename As String
    Public maximize_size As Boolean
    Public current_unit As Integer

    ''' <summary>
    ''' First switches a fixed set of silkscreen, assembly, manufacturing and board-geometry display
    ''' items off. For txt_type 1 (assembly items) or 2 (silkscreen items) it then turns back on
    ''' only the items for the chosen side. It sets the active layer to 1 for side 1, or to the
    ''' document's layer count for side 2. Any other txt_type or side leaves only the initial
    ''' switch-off in effect. Display and PcbGui must already hold live objects; order_comps_by_size
    ''' is the method here that assigns them. The method ends by switching the GUI to place mode.
    ''' </summary>
    Sub setup_layers()

        Display.[Option]("SilkscreenTop") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("SilkscreenBottom") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("AssemblyTop") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("AssemblyBottom") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("Assembly/Top") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("Assembly/Bottom") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("ManufacturingTop") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("Part Names") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled 'For Assembly (ManufacturingTop)
        Display.[Option]("BoardGeometry/PlacementOutline") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/SILKSCREEN_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/SILKSCREEN_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/ASSEMBLY_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/ASSEMBLY_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/PLACE_BOUND_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/PLACE_BOUND_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/MISCELLANEOUS") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/DRAWING_FORMAT") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/DRILL_DRAWING") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/ASSEMBLY_NOTES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.[Option]("BoardGeometry/ASSEMBLY_NOTES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/DIMENSION") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/ASSEMBLY_FAB_NOTES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/SILKSCREEN_REFDES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/ASSEMBLY_REFDES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
        Display.Visible("BoardGeometry/ASSEMBLY_VARIANT") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled


        Debug.Print("txt_type: " & txt_type)
        Debug.Print("side: " & side)

        Select Case txt_type
            Case 1

                Display.Visible("Assembly/Top") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Display.Visible("Assembly/Bottom") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Display.[Option]("BoardGeometry/ASSEMBLY_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Display.[Option]("BoardGeometry/ASSEMBLY_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Select Case side
                    Case 1
                        PcbGui.ActiveRouteLayer = 1 'GUI active layer always top in PB
                        Display.[Option]("ManufacturingTop") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("Assembly/Top") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/ASSEMBLY_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/PLACE_BOUND_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                    Case 2
                        PcbGui.ActiveRouteLayer = CadAutomation.ActiveDocument.LayerCount
                        Display.Visible("BoardGeometry/ASSEMBLY_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("Assembly/Bottom") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.[Option]("ManufacturingTop") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/PLACE_BOUND_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/ASSEMBLY_REFDES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled


                End Select
            Case 2
                Display.Visible("BoardGeometry/SILKSCREEN_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Display.Visible("BoardGeometry/SILKSCREEN_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Display.[Option]("BoardGeometry/ASSEMBLY_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Display.[Option]("BoardGeometry/ASSEMBLY_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                Select Case side
                    Case 1
                        PcbGui.ActiveRouteLayer = 1 'GUI active layer always top in PB
                        Display.Visible("BoardGeometry/SILKSCREEN_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/PLACE_BOUND_TOP") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/SILKSCREEN_REFDES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.[Option]("SilkscreenTop") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled
                        Display.Visible("BoardGeometry/SILKSCREEN_REFDES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                    Case 2
                        PcbGui.ActiveRouteLayer = CadAutomation.ActiveDocument.LayerCount

                        Display.Visible("BoardGeometry/SILKSCREEN_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/PLACE_BOUND_BOTTOM") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.Visible("BoardGeometry/SILKSCREEN_REFDES") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                        Display.[Option]("SilkscreenBottom") = MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled
                End Select

        End Select

        PcbGui.ActiveMode = MGCPCB.EPcbMode.epcbModePlace

    End Sub

    Public need_to_fix As New ArrayList
    ''' <summary>
    ''' Refdes strings of components whose silk text already passed check_silk_text in
    ''' prepare_comps; order_comps_by_size leaves them out when txt_type is 2.
    ''' </summary>
    Public comps_to_ignore As List(Of String)
    ''' <summary>
    ''' alist holds two-element String arrays {area, refdes} built by order_comps_by_size;
    ''' SortedComponents then receives just the refdes values in sorted order.
    ''' </summary>
    Public alist As New ArrayList
    Public SortedComponents As New ArrayList
    Public reflist_to_move As New ArrayList
    ''' <summary>
    ''' Entries are compared with refdes values that have their digits removed (see
    ''' parse_refdes_text), so an entry "R" covers R1, R22 and so on.
    ''' </summary>
    Public reflist_to_preserve As New ArrayList
    Public netclasses_to_avoid As New List(Of String)

    ''' <summary>
    ''' Stroke width is height times stroke_factor, halved only for refdes U18; e.g. ht 30 with
    ''' stroke_factor 0.1 gives 3, or 1.5 for U18.
    ''' </summary>
    Function set_stroke_width(ht As Double, ref As String) As Double
        Dim cw As Double
        cw = ht * stroke_factor
        If ref = "U18" Then cw = cw / 2
        Return cw
    End Function
    ''' <summary>
    ''' Accepts the literal "S" and an empty box as valid, along with anything IsNumeric accepts, so
    ''' code that parses the text afterwards can still receive those two non-numeric values.
    ''' </summary>
    Function verify_numeric_input(c As Control) As Boolean

        verify_numeric_input = True
        If c.Text = "S" Then
            Return verify_numeric_input
        ElseIf c.Text = "" Then
            Return verify_numeric_input
        ElseIf Not IsNumeric(c.Text) Then
            verify_numeric_input = False
        End If
    End Function
    ''' <summary>
    ''' Stores the log path, in the active document's folder, in error_file_path; the function
    ''' assigns no return value, so callers read the field.
    ''' </summary>
    Function set_error_file_path()

        Dim pcbdir As String
        Dim dir_str As String
        pcbdir = CadAutomation.ActiveDocument.Path
        dir_str = CadAutomation.ActiveDocument.Path & "\"
        Debug.Print("funtion set_error_file_path = " & dir_str)
        error_file_path = dir_str & "Place_Designators_Error_Log.txt"
        Debug.Print("function set_error_file_path result: " & error_file_path)


    End Function
    ''' <summary>
    ''' Collects each component's placement-outline area, sorts the areas in descending order, and
    ''' fills SortedComponents with refdes strings largest first. It also updates max_area, min_area
    ''' and area_average. With txt_type 2, components listed in comps_to_ignore are skipped
    ''' entirely, so they affect neither the order nor the area statistics.
    ''' </summary>
    Sub order_comps_by_size(ByVal comps As MGCPCB.Components)

        Dim comp As MGCPCB.Component
        Dim poutlines As MGCPCB.PlacementOutlines
        Dim poutline As MGCPCB.PlacementOutline
        Dim i As Integer
        Dim j As Integer
        Dim ext As MGCPCB.Extrema
        Dim xdist As Double
        Dim ydist As Double
        Dim dist As Double
        Dim uparrow As String = "^"
        Dim downarrow As String = "v"
        Dim arr(1) As String

        Dim sb As New System.Text.StringBuilder
        Dim sw As New Stopwatch


        ' These GUI handles are module fields that setup_layers also depends on; this is where
        ' they are refreshed.
        PcbGui = CadAutomation.CadApplication.Gui
        view = CadAutomation.ActiveDocument.ActiveView
        Display = view.DisplayControl

        ' Both lists are cleared so that repeated calls don't accumulate entries from a previous
        ' run.
        SortedComponents.Clear()
        alist.Clear()

        i = 0
        sb.Length = 0

        Dim tot_area As Double = 0

        For Each comp In comps
            Debug.Print("*****   order_by_size: " & comp.RefDes & "   *****")
            If txt_type = 2 Then
                Select Case True
                    Case comps_to_ignore.Contains(comp.RefDes)
                        Continue For
                End Select
            End If
            poutlines = comp.PlacementOutlines

            ' Bounds are reset for each component; a component with no placement outlines keeps
            ' all zeros and gets area 0.
            j = 0
            minx = 0
            miny = 0
            maxx = 0
            maxy = 0

            For Each poutline In poutlines
                ext = poutline.Extrema
                ' The first outline seeds the box, rounded to whole units by CInt; later outlines
                ' only widen it, so the result is the union of all the outlines' extrema.
                If j = 0 Then
                    minx = CDbl(CInt(ext.MinX))
                    miny = CDbl(CInt(ext.MinY))
                    maxx = CDbl(CInt(ext.MaxX))
                    maxy = CDbl(CInt(ext.MaxY))
                End If
                If j > 0 Then
                    If ext.MinX < minx Then minx = ext.MinX
                    If ext.MinY < miny Then miny = ext.MinY
                    If ext.MaxX > maxx Then maxx = ext.MaxX
                    If ext.MaxY > maxy Then maxy = ext.MaxY
                End If
                j = j + 1
            Next

            xdist = maxx - minx
            ydist = maxy - miny

            ' Area is the bounding-box product rounded to a whole number, e.g. 120 x 45 = 5400.
            dist = Math.Round(xdist * ydist)
            tot_area = tot_area + dist

            Debug.Print(vbTab & maxx & " / " & minx & " / " & maxy & " / " & miny)
            Debug.Print(vbTab & "Area: " & dist)

            arr = New String(1) {}

            ' Stored as a string; the numeric quicksort compares it with a Double pivot, and late
            ' binding then converts it to a number instead of comparing text.
            arr(0) = dist.ToString()

            ' The first counted component seeds both extremes, so the fields' earlier values never
            ' skew max_area or min_area.
            If i = 0 Then
                max_area = dist
                min_area = dist
            End If

            If dist > max_area Then max_area = dist
            If dist < min_area Then min_area = dist

            arr(1) = comp.RefDes.ToString()

            Dim ind As Integer = alist.Add(arr)

            i = i + 1

        Next

        ' idx 0 sorts on the area string and dir 0 gives descending order; e.g. areas 400, 2500,
        ' 100 become 2500, 400, 100.
        quicksort_arrlist_of_arrays_numeric(alist, 0, 0, alist.Count - 1, 0)
        ' i counts only components that were not skipped; when none are counted, the Double
        ' division is 0/0 and gives NaN.
        area_average = tot_area / i

        Debug.Print("AREA_AVERAGE: " & area_average & " (mils)")
        Debug.Print("AREA_AVERAGE: " & area_average * 0.0000254 * 0.0000254 & " (mils)")

        Dim imax As Integer = alist.Count - 1
        i = 0
        For i = 0 To imax
            ' alist(i)(1) is the refdes half of each pair.
            Dim ind As Integer = SortedComponents.Add(alist(i)(1))
        Next
    End Sub
    ''' <summary>
    ''' Runs in one transaction with DRC off. It handles each component on the requested side whose
    ''' digit-stripped refdes is not in reflist_to_preserve. It looks at every fabrication text of
    ''' the requested type whose string equals the refdes. A type 2 text is kept when ignore_if_good
    ''' is set and check_silk_text passes, which also adds the component to comps_to_ignore.
    ''' Otherwise, a text inside the board is moved up by the board's height and set to orientation
    ''' 0. Texts that carry a property named " pstMsgSection " are not touched.
    ''' </summary>
    Sub prepare_comps(comps As MGCPCB.Components, type As Integer, side As Integer)

        Dim comp As MGCPCB.Component
        Dim fablayer_texts As MGCPCB.FabricationLayerTexts
        Dim fabtxt_obj As MGCPCB.FabricationLayerText

        BoardOutline = CadAutomation.ActiveDocument.BoardOutline
        board_geom = BoardOutline.Geometry

        Dim h As Double
        ' h is the board outline's height; adding it to a Y inside the outline puts the text at or
        ' above the outline's top extreme.
        h = BoardOutline.Extrema.MaxY - BoardOutline.Extrema.MinY

        Dim old_x As Double
        Dim old_y As Double
        Dim new_y As Double

        ' The moves happen only if the transaction starts; otherwise the method changes nothing.
        If CadAutomation.ActiveDocument.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
            For Each comp In comps
                If comp.Side <> side Then Continue For
                Dim rd As String
                rd = parse_refdes_text(comp.RefDes)

                If reflist_to_preserve.Contains(rd) = False Then

                    fablayer_texts = comp.FabricationLayerTexts(type, MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbSide.epcbSideTopOrBottom)

                    For Each fabtxt_obj In fablayer_texts


                        Dim ps As MGCPCB.Properties
                        Dim fabtxt_obj_name As String


                        ps = fabtxt_obj.Properties
                        For Each pr As MGCPCB.property In ps

                            ' A text that carries this property is skipped through next_frame.
                            If pr.Name = " pstMsgSection " Then


                                GoTo next_frame
                            End If
                        Next


                        fabtxt_obj_name = fabtxt_obj.UniqueId

                        ' Only texts whose own Type matches the requested one are processed.
                        If fabtxt_obj.Type <> type Then
                            GoTo next_frame
                        End If

                        If fabtxt_obj.TextString = comp.RefDes Then
                            If type = 2 Then
                                If ignore_if_good Then
                                    ' check_silk_text reads TextRect and fgx_id from module
                                    ' fields, so both are set from this text before the call;
                                    ' fgx_id is compared with the ids in that method's final pick.
                                    TextRect = get_rekt(fabtxt_obj)
                                    fgx_id = fabtxt_obj.UniqueId
                                    Debug.Print("InProgress: " & comp.RefDes)

                                    ' A passing text stays where it is; GoTo next_comp skips the
                                    ' rest of this component's texts.
                                    If check_silk_text(fabtxt_obj_name, "TxT_Prepare") = True Then
                                        comps_to_ignore.Add(comp.RefDes)
                                        GoTo next_comp
                                    End If
                                End If
                            End If
                            ' Texts already outside the board are left where they are.
                            If board_geom.IsPointEnclosed(fabtxt_obj.X, fabtxt_obj.Y) Then

                                old_x = fabtxt_obj.X
                                old_y = fabtxt_obj.Y + h 'arbitrarily move up at least one board height
                                fabtxt_obj.Move(CDbl(old_x), CDbl(old_y))

                                ' Orientation is reset to 0 so that later placement starts from
                                ' horizontal text.
                                fabtxt_obj.Format.Orientation = 0

                            End If

                        End If

next_frame:

                    Next 'fabtxt_obj
                End If
next_comp:
            Next 'comp

            If CadAutomation.ActiveDocument.TransactionEnd(True) Then

            End If
        End If

    End Sub

    Public PcbGui As MGCPCB.Gui
    Public Display As MGCPCB.DisplayControl
    Public view As MGCPCB.View
    Public globl As MGCPCB.GlobalDisplayControl
    Public comp_gfx As MGCPCB.UserLayerGfx
    Public rkt_gfx As MGCPCB.UserLayerGfx
    ''' <summary>
    ''' Rectangle corners written by get_rekt: the center minus and plus the half-extents X and Y.
    ''' </summary>
    Public RectMinX As Double
    Public RectMaxX As Double
    Public rcty1 As Double
    Public rcty2 As Double
    Public mode As Double
    ''' <summary>
    ''' obj_mode 0 selects the assembly font and factors in get_rekt and resize_rct; any other value
    ''' selects the silkscreen ones.
    ''' </summary>
    Public obj_mode As Integer
    Public pass_check As Boolean
    ''' <summary>
    ''' Candidate rectangle read by check_silk_text and reshaped by rotate_rct_to_0,
    ''' rotate_rct_to_90 and resize_rct; X and Y are half-extents about CenterX and CenterY.
    ''' </summary>
    Public TextRect As txt_rect
    Public gap As Double
    Public ElapsedTime As TimeSpan
    Public terminate As Boolean
    Public fabtxt_obj_name As String
    Public selected_fabtexts As MGCPCB.FabricationLayerTexts
    Public selected_fabtext_list As Dictionary(Of String, MGCPCB.Component)


    Public one_comp As Boolean
    Public one_comp_ref As String
    Public old_side As Integer
    ''' <summary>
    ''' Makes prepare_comps keep silk texts that already pass check_silk_text.
    ''' </summary>
    Public ignore_if_good As Boolean
    ''' <summary>
    ''' Unique id that check_silk_text's final pick leaves out of its tally.
    ''' </summary>
    Public fgx_id As String

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Side value that check_silk_text compares with for one class of picked fabrication graphics.
    ''' </summary>
    Public fabside As Integer
#Enable Warning IDE0044 ' Add readonly modifier

    Public lock_when_placed As Boolean
    Public on_failure_use_defaults As Boolean
    Public active_ref As String


    ''' <summary>
    ''' Returns True only when the TextRect rectangle lies inside the board and nothing in it
    ''' clashes. Each test below returns False on its first hit, in this order: board enclosure,
    ''' fabrication graphics, other fabrication texts, listed net classes (when avoid_nets is set),
    ''' then a tally of pads and graphics. id is the unique id of the text being placed, so that
    ''' text is not counted as an obstacle to itself; source only labels the debug output.
    ''' </summary>
    Function check_silk_text(ByVal id As String, source As String) As Boolean

        Dim my_rct(3) As Double

        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim layerobjs As MGCPCB.Objects
        Dim total As Integer
        Dim solder As Integer
        Dim bottom_layer As Integer

        total = 0
        solder = 0

        If Not board_geom.IsPointEnclosed(TextRect.CenterX, TextRect.CenterY) Then Return False

        Debug.Print("******** TEXT CHECKING: " & source)

        ' Corners are the center plus or minus the half-extents; e.g. center (1000, 500) with X 60
        ' and Y 20 gives (940, 480) to (1060, 520).
        x1 = TextRect.CenterX - TextRect.X
        y1 = TextRect.CenterY - TextRect.Y
        x2 = TextRect.CenterX + TextRect.X
        y2 = TextRect.CenterY + TextRect.Y

        ' Only the four corners are tested against the board outline.
        If is_rect_inside_board(x1, y1, x2, y2) = False Then Return False

        Dim layerObjPickObj As Object

        ' The pick is limited to the layer objects held in fablos; any fabrication graphic found
        ' in the rectangle fails the check.
        layerobjs = CadAutomation.ActiveDocument.Pick(x1, y1, x2, y2, MGCPCB.EPcbObjectClassType.epcbObjectClassFabricationLayerGfx, fablos, True, True)

        For Each layerObjPickObj In layerobjs
            Dim fgx As MGCPCB.FabricationLayerGfx
            fgx = layerObjPickObj
        Next

        If layerobjs.Count > 0 Then
            check_silk_text = False
            Exit Function
        End If

        ' Any fabrication text in the rectangle whose unique id differs from id fails the check;
        ' an empty pick passes.
        layerobjs = CadAutomation.ActiveDocument.Pick(x1, y1, x2, y2, MGCPCB.EPcbObjectClassType.epcbObjectClassFabricationLayerText, fablos, True, True)

        Dim unique_id_match As Boolean = True

        For Each layerObjPickObj In layerobjs
            Dim flt As MGCPCB.FabricationLayerText
            flt = layerObjPickObj
            If Not flt.UniqueId = id Then
                unique_id_match = False
            End If
        Next

        If Not unique_id_match Then
            check_silk_text = False
            Exit Function
        End If

        If avoid_nets = True Then
            ' Layer 1 is inspected for side 1, and the document's last layer for any other side.
            If side = 1 Then
                bottom_layer = 1
            Else
                bottom_layer = CadAutomation.ActiveDocument.LayerCount
            End If
            Dim conductor_layer_gfx As Object
            Dim cnd_layer_gfx_obj As Object
            ' Only conductive shapes, plane shapes and traces on that one layer are examined;
            ' their net class name must not appear in netclasses_to_avoid.
            conductor_layer_gfx = CadAutomation.ActiveDocument.Pick(x1, y1, x2, y2, MGCPCB.EPcbObjectClassType.epcbObjectClassConductorLayerGfx, Nothing, False, False)
            For Each layerObjPickObj In conductor_layer_gfx
                cnd_layer_gfx_obj = layerObjPickObj
                Dim clgx As MGCPCB.ConductorLayerGfx
                clgx = cnd_layer_gfx_obj
                If clgx.Layer = bottom_layer Then
                    If clgx.Type2 = MGCPCB.EPcbConductorLayerGfxType.epcbGfxConductiveShape Then
                        Dim ca As MGCPCB.ConductiveArea
                        ca = clgx
                        If netclasses_to_avoid.Contains(ca.Net.NetClass.Name) Then
                            check_silk_text = False
                            Exit Function
                        End If
                    End If
                    If clgx.Type2 = MGCPCB.EPcbConductorLayerGfxType.epcbGfxPlaneShape Then
                        Dim plshp As MGCPCB.PlaneShape
                        plshp = clgx
                        If netclasses_to_avoid.Contains(plshp.Net.NetClass.Name) Then
                            check_silk_text = False
                            Exit Function
                        End If
                    End If
                    If clgx.Type2 = MGCPCB.EPcbConductorLayerGfxType.epcbGfxTrace Then
                        Dim trace As MGCPCB.Trace
                        trace = clgx
                        If netclasses_to_avoid.Contains(trace.Net.NetClass.Name) Then
                            check_silk_text = False
                            Exit Function
                        End If
                    End If
                End If
            Next
        End If



        ' The final pick uses a raw object-class value and tallies hits by each object's Type and
        ' Layer properties; any hit counted here fails the check.
        layerobjs = CadAutomation.ActiveDocument.Pick(x1, y1, x2, y2, CType(5, MGCPCB.EPcbObjectClassType), Nothing, True, True)

        For Each layerObjPickObj In layerobjs

            ' An object cast to Pin adds one for each soldermask fabrication pad, so a pin with
            ' two soldermask pads adds 2.
            If layerObjPickObj.Type = 1 And layerObjPickObj.Layer = 1 Then

                Dim pin As MGCPCB.Pin
                Dim fp As MGCPCB.FabricationPads
                Dim fpad As MGCPCB.FabricationPad

                pin = layerObjPickObj
                fp = pin.FabricationPads

                For Each fpad In fp

                    If fpad.Type = MGCPCB.EPcbFabricationPadType.epcbFabPadSoldermask Then
                        total = total + 1
                    End If

                Next
            End If


            ' An object cast to Via is tallied the same way as a pin.
            If layerObjPickObj.Type = 1 And layerObjPickObj.Layer = 2 Then
                Dim via As MGCPCB.Via
                Dim fp As MGCPCB.FabricationPads
                Dim fpad As MGCPCB.FabricationPad
                via = layerObjPickObj
                fp = via.FabricationPads


                For Each fpad In fp
                    If fpad.Type = MGCPCB.EPcbFabricationPadType.epcbFabPadSoldermask Then
                        total = total + 1
                    End If


                Next
            End If

            ' Counted only when its side equals fabside; setting Selected marks the graphic as
            ' selected in the design as a side effect.
            If layerObjPickObj.Type = 4 And layerObjPickObj.Layer = 16 Then
                Dim fgx As MGCPCB.FabricationLayerGfx
                fgx = layerObjPickObj
                fgx.Selected = True
                If fgx.Side = fabside Then
                    total = total + 1
                End If
            End If

            ' Counted unless its unique id equals fgx_id.
            If layerObjPickObj.Type = 4 And layerObjPickObj.Layer = 2 Then
                Dim fgx As MGCPCB.FabricationLayerGfx
                fgx = layerObjPickObj

                If Not fgx.UniqueId = fgx_id Then
                    total = total + 1
                End If

            End If


        Next

        ' A zero tally means the final pick found no obstacles.
        If total = 0 Then
            Return True

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Keeps every non-digit character, so "R12" becomes "R" and "U5A" becomes "UA"; Char.IsNumber
    ''' also drops non-ASCII numeric characters.
    ''' </summary>
    Function parse_refdes_text(ByVal refdes As String) As String
        Dim c As Char
        Dim sb As New System.Text.StringBuilder
        For Each c In refdes
            If Not Char.IsNumber(c) Then
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    Public _timer As New Stopwatch

    ''' <summary>
    ''' Writes to the shared minx, maxx, miny and maxy the union of the extrema of the component's
    ''' assembly fabrication graphics. The bounds start at the component origin. If maxx still
    ''' equals comp.X after the loop (no graphics, or their right edge lies exactly there), the
    ''' placement outlines are merged into the current bounds.
    ''' </summary>
    Sub get_extents_for_assytxt(comp As MGCPCB.Component)

        Dim coords(3) As String

        Dim fablayer_gfxs As MGCPCB.FabricationLayerGfxs
        Dim fablayer_gfx As MGCPCB.FabricationLayerGfx

        Dim ext As MGCPCB.Extrema

        Dim i As Integer

        Dim ulayer As MGCPCB.UserLayer
        Dim user_field_arr(2, 4) As Object

        ulayer = CadAutomation.ActiveDocument.FindUserLayer(userlayername)

        maxx = comp.X
        minx = comp.X
        maxy = comp.Y
        miny = comp.Y

        fablayer_gfxs = comp.FabricationLayerGfxs(MGCPCB.EPcbFabricationType.epcbFabAssembly, MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbSide.epcbSideTopOrBottom)

        i = 0
        For Each fablayer_gfx In fablayer_gfxs

            ext = fablayer_gfx.Extrema

            ' The first graphic replaces the origin seed, so the origin drops out whenever
            ' graphics exist.
            If i = 0 Then
                minx = ext.MinX
                miny = ext.MinY
                maxx = ext.MaxX
                maxy = ext.MaxY
            End If

            i = i + 1

            If ext.MaxX > maxx Then maxx = ext.MaxX

            If ext.MinX < minx Then
                minx = ext.MinX
            End If

            If ext.MaxY > maxy Then maxy = ext.MaxY

            If ext.MinY < miny Then miny = ext.MinY

        Next

        If maxx = comp.X Then

            Dim poutlines As MGCPCB.PlacementOutlines
            Dim poutline As MGCPCB.PlacementOutline

            poutlines = comp.PlacementOutlines

            For Each poutline In poutlines

                ext = poutline.Extrema

                If ext.MaxX > maxx Then maxx = ext.MaxX
                If ext.MinX < minx Then minx = ext.MinX
                If ext.MaxY > maxy Then maxy = ext.MaxY
                If ext.MinY < miny Then miny = ext.MinY

            Next
        End If

    End Sub


    ''' <summary>
    ''' Stores the union of the component's placement-outline extrema in the shared bounds; with no
    ''' outlines, all four stay 0.
    ''' </summary>
    Public Sub get_extents_for_silktxt(comp As MGCPCB.Component)

        Dim coords(3) As String

        Dim poutlines As MGCPCB.PlacementOutlines
        Dim poutline As MGCPCB.PlacementOutline
        Dim silk_gfxs As MGCPCB.FabricationLayerGfxs
        Dim silk_gfx As MGCPCB.FabricationLayerGfx
        Dim ext As MGCPCB.Extrema
        Dim i As Integer
        Dim text_obj As Object
        Dim ulayer As MGCPCB.UserLayerGfx

        i = 0

        poutlines = comp.PlacementOutlines
        maxx = 0
        minx = 0
        maxy = 0
        miny = 0

        For Each poutline In poutlines

            ext = poutline.Extrema

            If i = 0 Then
                minx = ext.MinX
                miny = ext.MinY
                maxx = ext.MaxX
                maxy = ext.MaxY
            End If

            i = i + 1

            If ext.MaxX > maxx Then maxx = ext.MaxX
            If ext.MinX < minx Then minx = ext.MinX
            If ext.MaxY > maxy Then maxy = ext.MaxY
            If ext.MinY < miny Then miny = ext.MinY

        Next
    End Sub

    ''' <summary>
    ''' In-place quicksort of an ArrayList of arrays keyed on element idx, over indexes first to
    ''' last inclusive. It partitions around the middle element's value: for dir 0, y advances past
    ''' keys larger than the pivot and x retreats past smaller keys, then the two are swapped and
    ''' both move on. Each side is then sorted recursively. A dir other than 0 or 1 leaves the list
    ''' unchanged.
    ''' </summary>
    Public Sub quicksort_arrlist_of_arrays_numeric(ByVal alist As ArrayList, ByVal idx As Integer, ByVal first As Long, ByVal last As Long, ByVal dir As Integer)
        If alist.Count <= 1 Then Exit Sub
        'dir = 0 for descending sort, 1 for ascending sort.
        Dim x, y As Long
        Dim dblValue As Double
        Dim arrTemp() As Object
        y = first
        x = last
        ' The pivot index is the truncated midpoint; e.g. first 0 and last 5 give index 2. The
        ' Double copy keeps the pivot fixed while elements are swapped.
        dblValue = alist(CInt(Int((first + last) / 2)))(idx)
        If dir = 0 Then
            Do
                While alist(y)(idx) > dblValue
                    y = y + 1
                End While
                While alist(x)(idx) < dblValue
                    x = x - 1
                End While
                If y <= x Then
                    arrTemp = alist(y)
                    alist(y) = alist(x)
                    alist(x) = arrTemp
                    y = y + 1
                    x = x - 1
                End If
            Loop Until y > x
            ' Recursion happens only on ranges that still hold at least two elements.
            If first < x Then quicksort_arrlist_of_arrays_numeric(alist, idx, first, x, dir)
            If y < last Then quicksort_arrlist_of_arrays_numeric(alist, idx, y, last, dir)
        ElseIf dir = 1 Then
            Do
                While alist(y)(idx) < dblValue
                    y = y + 1
                End While
                While alist(x)(idx) > dblValue
                    x = x - 1
                End While
                If y <= x Then
                    arrTemp = alist(y)
                    alist(y) = alist(x)
                    alist(x) = arrTemp
                    y = y + 1
                    x = x - 1
                End If
            Loop Until y > x
            If first < x Then quicksort_arrlist_of_arrays_numeric(alist, idx, first, x, dir)
            If y < last Then quicksort_arrlist_of_arrays_numeric(alist, idx, y, last, dir)
        End If
    End Sub

    ''' <summary>
    ''' Same partitioning as the numeric version, but ordered by compare_strings: "down" tests
    ''' strictly greater and "up" tests greater-or-equal. So for dir 0, the left scan skips keys
    ''' greater than the pivot and the right scan skips keys smaller than it.
    ''' </summary>
    Public Sub quicksort_arrlist_of_arrays_alphanumeric(ByVal alist As ArrayList, ByVal idx As Integer, ByVal first As Long, ByVal last As Long, ByVal dir As Integer)
        If alist.Count <= 1 Then Exit Sub
        'This program is used to sort an ArrayList containing arrays.
        'It is based off of the Quicksort algorithm for numeric data.
        'dir = 0 for descending sort, 1 for ascending sort.
        Dim x, y As Long
        Dim strValue As String
        Dim strTemp() As Object
        y = first
        x = last
        strValue = alist(CInt(Int((first + last) / 2)))(idx)
        If dir = 0 Then
            Do
                While compare_strings(alist(y)(idx), strValue, "down")
                    y = y + 1
                End While
                While Not compare_strings(alist(x)(idx), strValue, "up")
                    x = x - 1
                End While
                If y <= x Then
                    strTemp = alist(y)
                    alist(y) = alist(x)
                    alist(x) = strTemp
                    y = y + 1
                    x = x - 1
                End If
            Loop Until y > x
            If first < x Then
                quicksort_arrlist_of_arrays_alphanumeric(alist, idx, first, x, dir)
            End If
            If y < last Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, y, last, dir)
        ElseIf dir = 1 Then
            Do
                While Not compare_strings(alist(y)(idx), strValue, "up")
                    y = y + 1
                End While
                While compare_strings(alist(x)(idx), strValue, "down")
                    x = x - 1
                End While
                If y <= x Then
                    strTemp = alist(y)
                    alist(y) = alist(x)
                    alist(x) = strTemp
                    y = y + 1
                    x = x - 1
                End If
            Loop Until y > x
            If first < x Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, first, x, dir)
            If y < last Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, y, last, dir)
        End If
    End Sub
    ''' <summary>
    ''' String-list variant of the same sort; Application.DoEvents runs on every call, recursive
    ''' calls included, so the UI keeps processing messages during long sorts.
    ''' </summary>
    Public Sub quicksort_arrlist_alphanumeric(alist As ArrayList, first As Long, last As Long, dir As Integer)
        'This program is used to sort an ArrayList of strings.
        'It is based off of the Quicksort algorithm for numeric data.
        'dir = 0 for descending sort, 1 for ascending sort.
        Application.DoEvents()
        If alist.Count <= 1 Then Exit Sub
        Dim x, y As Long
        Dim strValue As String
        Dim strTemp As String
        y = first
        x = last
        strValue = alist(CInt(Int((first + last) / 2)))
        If dir = 0 Then
            Do
                While compare_strings(alist(y), strValue, "down")
                    y = y + 1
                End While
                While Not compare_strings(alist(x), strValue, "up")
                    x = x - 1
                End While
                If y <= x Then
                    strTemp = alist(y)

                    alist(y) = alist(x)
                    alist(x) = strTemp
                    y = y + 1
                    x = x - 1
                End If
            Loop Until y > x
            If first < x Then
                quicksort_arrlist_alphanumeric(alist, first, x, dir)
            End If
            If y < last Then quicksort_arrlist_alphanumeric(alist, y, last, dir)
        ElseIf dir = 1 Then
            Do
                While Not compare_strings(alist(y), strValue, "up")
                    y = y + 1
                End While
                While compare_strings(alist(x), strValue, "down")
                    x = x - 1
                End While
                If y <= x Then
                    strTemp = alist(y)
                    alist(y) = alist(x)
                    alist(x) = strTemp
                    y = y + 1
                    x = x - 1
                End If
            Loop Until y > x
            If first < x Then quicksort_arrlist_alphanumeric(alist, first, x, dir)
            If y < last Then quicksort_arrlist_alphanumeric(alist, y, last, dir)
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file into a list of lines and stops when Peek reports the end of the stream;
    ''' an empty file yields an empty list. The Using block closes the reader even if reading
    ''' throws.
    ''' </summary>
    Function read_file(ByVal file As String) As ArrayList
        Dim lines As New ArrayList
        lines.Clear()
        Using sr As New System.IO.StreamReader(file)
            While Not sr.Peek() = -1
                lines.Add(sr.ReadLine())
            End While
        End Using
        Return lines
    End Function

    ''' <summary>
    ''' Makes sure a user layer with this name exists and is empty, then makes it visible in the
    ''' active view.
    ''' </summary>
    Sub CreateUserLayer(ByVal UserLayerName As String, ByVal doc As MGCPCB.Document)
        Dim ulayer As MGCPCB.UserLayer
        ulayer = doc.FindUserLayer(UserLayerName)
        If ulayer Is Nothing Then
            ulayer = doc.SetupParameter.PutUserLayer(UserLayerName)
        Else
            clear_user_layer(UserLayerName, doc)
        End If
        doc.ActiveView.DisplayControl.UserLayer(UserLayerName) = True
    End Sub

    ''' <summary>
    ''' Graphics and texts on the layer are deleted inside one transaction; dimensions whose
    ''' UserLayerName matches are then deleted one by one, outside it.
    ''' </summary>
    Sub clear_user_layer(ByVal userlayername As String, ByVal doc As MGCPCB.Document)
        Dim ulgfxs As MGCPCB.UserLayerGfxs
        Dim ultxts As MGCPCB.UserLayerTexts
        ulgfxs = doc.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectAll, userlayername, True)
        ultxts = doc.UserLayerTexts(MGCPCB.EPcbSelectionType.epcbSelectAll, userlayername, True)
        If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
            ulgfxs.Delete()
            ultxts.Delete()
            doc.TransactionEnd(True)
        End If
        Dim dims As MGCPCB.Dimensions
        Dim dimn As MGCPCB.Dimension
        dims = doc.Dimensions(MGCPCB.EPcbSelectionType.epcbSelectAll)
        For Each dimn In dims
            If dimn.UserLayerName = userlayername Then dimn.Delete()
        Next
    End Sub

    ''' <summary>
    ''' All four corners must be enclosed; AndAlso stops at the first corner that lies outside.
    ''' </summary>
    Function is_rect_inside_board(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Boolean
        If board_geom.IsPointEnclosed(x1, y1) = True AndAlso board_geom.IsPointEnclosed(x2, y1) = True AndAlso board_geom.IsPointEnclosed(x2, y2) = True AndAlso board_geom.IsPointEnclosed(x1, y2) = True Then
            is_rect_inside_board = True
        Else
            is_rect_inside_board = False
        End If
    End Function
    ''' <summary>
    ''' Orders designators. It returns False when s1 sorts below s2 and True otherwise, except that
    ''' equal strings give False for "down". So "down" means s1 &gt; s2 and "up" means s1 &gt;= s2.
    ''' Every "S" is removed before the comparison.
    ''' </summary>
    Function compare_strings(ByVal s1 As String, ByVal s2 As String, ByVal up_down As String) As Boolean
        Dim s1_arr() As String
        Dim s2_arr() As String
        Dim i As Integer
        Dim cnt1 As Integer
        Dim cnt2 As Integer
        Dim minval As Integer

        Dim iReg As New System.Text.RegularExpressions.Regex("(.[^0-9]*)")

        If s1 = s2 Then
            If up_down = "down" Then Return False
        Else
            s1 = s1.Replace("S", "")
            s2 = s2.Replace("S", "")
            ' Splits before each "/" and between a digit or "/" and a following uppercase letter
            ' or "/"; e.g. "10A" becomes "10" and "A", while "R10" stays one piece.
            s1_arr = System.Text.RegularExpressions.Regex.Split(s1, "(?=[0-9/])(?=[A-Z/])|(?<=[0-9/])(?=[A-Z/])")
            s2_arr = System.Text.RegularExpressions.Regex.Split(s2, "(?=[0-9/])(?=[A-Z/])|(?<=[0-9/])(?=[A-Z/])")

            ' Each count is the segment count minus two, so the loop stops before the last segment
            ' the shorter string shares. A string with one segment gives -1, which skips the loop
            ' and returns True.
            cnt1 = UBound(s1_arr) - 1
            cnt2 = UBound(s2_arr) - 1

            If cnt1 < cnt2 Then
                minval = cnt1
            Else
                minval = cnt2
            End If

            For i = 0 To minval

                If s1_arr(i) = s2_arr(i) Then
                    GoTo next_i
                End If

                ' At the first differing segment, numeric segments compare as numbers (so 9 is
                ' below 10) and others compare as strings. If s1 is smaller, the result is False;
                ' otherwise the loop ends and True is returned.
                If IsNumeric(s1_arr(i)) Then
                    If CDbl(s1_arr(i)) < CDbl(s2_arr(i)) Then
                        Return False
                    End If
                    Exit For
                Else
                    If s1_arr(i) < s2_arr(i) Then
                        Return False
                    End If
                    Exit For
                End If
next_i:
            Next
        End If

        Return True

    End Function
    ''' <summary>
    ''' Makes the rectangle landscape by swapping the half-extents when X &lt; Y, e.g. X 20, Y 60
    ''' becomes X 60, Y 20, and records orientation 0.
    ''' </summary>
    Sub rotate_rct_to_0()
        Dim tempstr As Double
        If TextRect.X < TextRect.Y Then
            tempstr = TextRect.X
            TextRect.X = TextRect.Y
            TextRect.Y = tempstr
        End If
        TextRect.Offset = 0
    End Sub
    ''' <summary>
    ''' Makes the rectangle portrait (X &lt;= Y) and records 90 for side 1 or 270 for any other
    ''' side.
    ''' </summary>
    Sub rotate_rct_to_90(ByVal side As Integer)
        Dim tempstr As Double
        If side = 1 Then
            TextRect.Offset = 90
        Else
            TextRect.Offset = 270
        End If
        If TextRect.X > TextRect.Y Then
            tempstr = TextRect.X
            TextRect.X = TextRect.Y
            TextRect.Y = tempstr
        End If
    End Sub

    ''' <summary>
    ''' Builds a half-extent rectangle from the pixel size that TextRenderer measures for the text's
    ''' string. It uses the assembly font for obj_mode 0 and the silk font otherwise, scaled by the
    ''' matching place factors. It also writes RectMinX, RectMaxX, rcty1 and rcty2. The font size is
    ''' two thirds of the text height, truncated; e.g. height 30 gives 20.
    ''' </summary>
    Function get_rekt(ByVal fabtxt_obj As MGCPCB.FabricationLayerText) As txt_rect

        Dim fnt_size As Integer
        Dim ee As Double
        Dim silk_font As Font

        get_rekt = New txt_rect
        ' A height below 5 is rewritten to 30 on the design object itself, not only in the
        ' computed rectangle.
        If fabtxt_obj.Format.Height < 5 Then
            fabtxt_obj.Format.Height = 30
        End If
        fnt_size = Int(CInt(fabtxt_obj.Format.Height) * (2 / 3))

        ' The center is rounded to whole units by CInt.
        get_rekt.CenterX = CInt(fabtxt_obj.X)
        get_rekt.CenterY = CInt(fabtxt_obj.Y)
        get_rekt.Offset = fabtxt_obj.Format.Orientation


        If obj_mode = 0 Then

            ' If the font cannot be created, the code shows a message and calls Application.Exit.
            Try
                silk_font = New Font(assyfont_str, CInt(fnt_size), FontStyle.Regular)
            Catch ex As Exception
                Dim fontfailmsg As String
                fontfailmsg = "Invalid font selection for ASSY type. Selecting a valid font for THICK/CLASSIC assembly labels is required. Now closing program."
                MsgBox(fontfailmsg)
                Application.Exit()
            End Try

        Else

            Try
                silk_font = New Font(silkfont_str, CInt(fnt_size), FontStyle.Regular)

            Catch ex As Exception
                Dim fontfailmsg As String
                fontfailmsg = "Invalid font selection for SILK type. Selecting a valid font for THICK/CLASSIC silk labels is required. Now closing program."
                MsgBox(fontfailmsg)
                Application.Exit()

            End Try

        End If


        Dim siz As Size

        siz = TextRenderer.MeasureText(fabtxt_obj.TextString, silk_font)
        ' The font is only needed for measuring, so it is disposed right away.
        If silk_font IsNot Nothing Then silk_font.Dispose()

        If obj_mode = 0 Then

            ' At 0 or 180 degrees the measured width goes to X; at other orientations width and
            ' height swap axes. ratio is the width-based extent over the height-based one; e.g. 50
            ' by 20 pixels with factors of 1 gives X 50, Y 20 and ratio 2.5.
            If get_rekt.Offset = 0 Or get_rekt.Offset = 180 Then

                get_rekt.X = siz.Width * assyplace_l_factor
                get_rekt.Y = siz.Height * assyplace_h_factor
                get_rekt.ratio = get_rekt.X / get_rekt.Y

            Else

                get_rekt.Y = siz.Width * assyplace_l_factor
                get_rekt.X = siz.Height * assyplace_h_factor
                get_rekt.ratio = get_rekt.Y / get_rekt.X

            End If

        Else

            If get_rekt.Offset = 0 Or get_rekt.Offset = 180 Then

                get_rekt.X = siz.Width * silkplace_l_factor
                get_rekt.Y = siz.Height * silkplace_h_factor
                get_rekt.ratio = get_rekt.X / get_rekt.Y
            Else
                get_rekt.Y = siz.Width * silkplace_l_factor
                get_rekt.X = siz.Height * silkplace_h_factor
                get_rekt.ratio = get_rekt.Y / get_rekt.X
            End If
        End If

        If obj_mode = 0 Then
            RectMinX = get_rekt.CenterX - get_rekt.X
            rcty1 = get_rekt.CenterY - get_rekt.Y
            RectMaxX = get_rekt.CenterX + get_rekt.X
            rcty2 = get_rekt.CenterY + get_rekt.Y
        Else
            RectMinX = get_rekt.CenterX - get_rekt.X
            rcty1 = get_rekt.CenterY - get_rekt.Y
            RectMaxX = get_rekt.CenterX + get_rekt.X
            rcty2 = get_rekt.CenterY + get_rekt.Y
        End If
    End Function
    ''' <summary>
    ''' Rescales TextRect to its Height field while keeping ratio. When X &gt; Y, Y becomes Height /
    ''' 2 times the l factor for obj_mode and X becomes ratio times Y; otherwise the roles swap.
    ''' E.g. Height 30, silklfactor 1.2 and ratio 2.5 on a landscape rectangle give Y 18 and X 45.
    ''' </summary>
    Sub resize_rct()
        If TextRect.X > TextRect.Y Then
            If obj_mode = 0 Then
                TextRect.Y = (TextRect.Height / 2) * assylfactor
                TextRect.X = TextRect.ratio * TextRect.Y
            Else
                TextRect.Y = (TextRect.Height / 2) * silklfactor
                TextRect.X = TextRect.ratio * TextRect.Y
            End If
        Else
            If obj_mode = 0 Then
                TextRect.X = (TextRect.Height / 2) * assylfactor
                TextRect.Y = TextRect.ratio * TextRect.X
            Else
                TextRect.X = (TextRect.Height / 2) * silklfactor
                TextRect.Y = TextRect.ratio * TextRect.X
            End If
        End If
    End Sub
End Module
End Namespace
