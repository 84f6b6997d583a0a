' Builds shield-wall geometry for one chassis net on the top or bottom layer by collecting shapes
' in a mask engine and handing the results to drawing routines of the form. Wall centre lines come
' from user-layer graphics: open paths become walls of wall_thickness, circles become screw-boss
' discs, and the board outline shrunk by half of wall_thickness_ext gives a perimeter wall. Where
' internal walls reach outside the board outline, crossing segments are added to join them to that
' perimeter. Both footprints are smoothed by growing then shrinking, clearance regions are cut
' away, and optional keepouts around other nets' copper are subtracted. orth_mask is clipped to
' the board outline before the solder-mask call and to the route border before the copper call.
Imports MGCPCB
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports System.Text

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no parameters and reads all inputs from form state: doc and app, the combo and text
    ''' boxes, and fields such as wall_thickness, wall_thickness_ext, shield_side, smoothing_factor,
    ''' soldermask_clearance, mousehole_clearance, trace_removal and via_removal. The mskeng field
    ''' is replaced by a new engine on every run and set to Nothing at the end.
    ''' </summary>
    Public Sub add_walls_without_cutout()

        ' Layer number used for every trace, area, via and clearance-rule lookup; it is set from
        ' shield_side below.
        Dim LayerOrOne As Integer
        Dim ugfx As UserLayerGfx
        Dim ugfxs As UserLayerGfxs
        Dim brd_outline As BoardOutline
        Dim route_border As RouteBorder
        Dim geom As Geometry
        Dim pts As Object
        Dim ugfx_pts As Object
        Dim crossing_line() As Object
        Dim this_geom As Object
        Dim i1 As Integer, i2 As Integer
        Dim j As Integer
        Dim v As Integer
        Dim topl As Double, topla As Double
        Dim bp As Double, topr As Double
        Dim boss_radius As Double
        Dim ugfx_width As Double
        Dim tr_width As Double
        Dim clear_rule As Double
        Dim sh As Shape
        Dim net_of_interest As Net
        Dim seg_is_arc As Integer
        Dim outside_shape_flag As Boolean
        Dim x1 As Double, y1 As Double
        Dim this_seg As ArcSegment, wall_seg As ArcSegment
        Dim cline As LineSegment, wall_line As LineSegment
        Dim inter() As Point2D
        Dim rel_start As Integer
        Dim line_inter As line_intersection
        Dim pt As New Point2D
        Dim drawinglayer As UserLayer
        Dim vias As Vias
        Dim via As Via
        Dim clear As Clearance
        Dim rf_class As Object
        Dim net_class As Object
        Dim via_class As Object
        Dim vclear_rule As Double
        Dim net_num As String
        Dim via_pads As Pads
        Dim v_pad As Pad
        ' Gathers one tab-separated X and Y line for each via pad geometry the mask engine threw
        ' on, offered for saving at the end.
        Dim Record As New StringBuilder

        ' The chassis net is found by the combo box text; a name with no match leaves Nothing, and
        ' then the routine only shows a message and does nothing else.
        net_of_interest = doc.FindNet(cbo_select_chassis_net.Text)

        ' orth_mask gathers the footprint later handed to both placement routines, and
        ' conductive_traces_mask the footprint given to draw_actual_walls. The clear masks hold
        ' regions that must stay free of walls; tracks_mask, appendment_mask and pad_mask hold
        ' keepouts around other nets' copper.
        Dim orth_mask As Mask
        Dim orth_shapes As Shapes
        Dim outside_mask As Mask
        Dim undef_mask As Mask
        Dim outlines_mask As Mask
        Dim cir_mask As Mask
        Dim inside_mask As Mask
        Dim tracks_mask As Mask
        Dim track_mask As Mask
        Dim appendment_mask As Mask
        Dim pad_mask As Mask
        Dim conductive_traces_mask As Mask
        Dim lines_mask As Mask
        Dim clear_mask As Mask
        Dim clear_mask_1 As Mask
        Dim clear_mask_2 As Mask
        Dim clear_copy_mask As Mask
        Dim clear_copy_mask_1 As Mask
        Dim clear_copy_mask_2 As Mask
        Dim brd_extrema As Extrema
        Dim margin As Double
        Dim min_x As Double, min_y As Double
        Dim max_x As Double, max_y As Double
        Dim line_pt As Point2D

        If net_of_interest Is Nothing Then
            MsgBox("the selected net can't be found in this design." & vbCrLf & vbCrLf & "Exiting now.")
        Else
            net_num = net_of_interest.Name

            mskeng = Nothing

            ' A new mask engine is created through its COM ProgID on each call, so no masks carry
            ' over from a previous run.
            mskeng = CreateObject("MGCPCBEngines.MaskEngine")

            mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit1nm

            ' Matching the engine unit to the document means every coordinate read with
            ' epcbUnitCurrent and passed back with emeUnitCurrent is in the same unit.
            mskeng.CurrentUnit = doc.CurrentUnit

            ' topla is half the internal wall thickness and topr half the external one; halves are
            ' used as oversize steps because a round-ended path of width w reaches w / 2 each side
            ' of its centre line. Example: wall_thickness 1.0 gives topla 0.5.
            topl = wall_thickness
            topla = topl / 2
            bp = wall_thickness_ext
            topr = bp / 2

            orth_mask = mskeng.Masks.Add
            orth_shapes = orth_mask.Shapes
            outside_mask = mskeng.Masks.Add
            undef_mask = mskeng.Masks.Add
            outlines_mask = mskeng.Masks.Add
            cir_mask = mskeng.Masks.Add
            inside_mask = mskeng.Masks.Add
            tracks_mask = mskeng.Masks.Add
            track_mask = mskeng.Masks.Add
            appendment_mask = mskeng.Masks.Add
            pad_mask = mskeng.Masks.Add
            conductive_traces_mask = mskeng.Masks.Add
            lines_mask = mskeng.Masks.Add
            clear_mask = mskeng.Masks.Add
            clear_mask_1 = mskeng.Masks.Add
            clear_mask_2 = mskeng.Masks.Add
            clear_copy_mask = mskeng.Masks.Add
            clear_copy_mask_1 = mskeng.Masks.Add
            clear_copy_mask_2 = mskeng.Masks.Add

            ' shield_side 0 selects layer 1 and 1 selects the last layer from LayerCount; any
            ' other value leaves LayerOrOne at zero.
            Select Case shield_side
                Case 0
                    LayerOrOne = 1
                Case 1
                    LayerOrOne = doc.LayerCount
            End Select

            brd_outline = doc.BoardOutline
            geom = brd_outline.Geometry
            ' Points come back as a 2-D array whose first index is the row (0 is X, 1 is Y, 2 is
            ' non-zero on the middle vertex of an arc and holds its radius) and whose second index
            ' is the vertex, so UBound(pts, 2) + 1 is the vertex count.
            pts = geom(EPcbUnit.epcbUnitCurrent)

            ' The board outline goes into outside_mask, later inverted into the region outside the
            ' board, and into lines_mask, which becomes the perimeter wall.
            outside_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)
            lines_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)

            route_border = doc.RouteBorder
            geom = route_border.Geometry
            pts = geom(EPcbUnit.epcbUnitCurrent)
            ' The route border is kept in undef_mask and inverted near the end to trim the
            ' footprint before copper placement.
            undef_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)

            drawinglayer = Nothing
            ' Each clearance layer is optional: when the named user layer is not found its mask
            ' stays empty and the later subtraction removes nothing. Closed graphics become filled
            ' polygons and open ones round-ended paths of their own line width, so a drawn line
            ' clears a band as wide as it was drawn.
            rf_walls_clear_userlayer = cbo_rf_walls_clear_userlayer.Text
            drawinglayer = doc.FindUserLayer(rf_walls_clear_userlayer)
            If Not drawinglayer Is Nothing Then
                ugfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_rf_walls_clear_userlayer.Text, True)
                For Each ugfx In ugfxs
                    geom = ugfx.Geometry
                    pts = geom(EPcbUnit.epcbUnitCurrent)
                    If geom.IsClosed Then
                        clear_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)
                    Else
                        ugfx_width = geom.LineWidth(EPcbUnit.epcbUnitCurrent)
                        clear_mask.Shapes.AddByPath(UBound(pts, 2) + 1, pts, ugfx_width, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                    End If
                Next
                Debug.Print("there are " & clear_mask.Shapes.Count & " shapes in clear_mask")
            End If

            drawinglayer = Nothing
            ' clear_mask_1 and clear_mask_2 are filled the same way; later only clear_mask_1 is
            ' subtracted for shield_side 0 and only clear_mask_2 for shield_side 1.
            drawinglayer = doc.FindUserLayer(rf_walls_clear_userlayer_1)
            If Not drawinglayer Is Nothing Then
                ugfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_rf_walls_clear_userlayer_1.Text, True)
                For Each ugfx In ugfxs
                    geom = ugfx.Geometry
                    pts = geom(EPcbUnit.epcbUnitCurrent)
                    If geom.IsClosed Then
                        clear_mask_1.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)
                    Else
                        ugfx_width = geom.LineWidth(EPcbUnit.epcbUnitCurrent)
                        clear_mask_1.Shapes.AddByPath(UBound(pts, 2) + 1, pts, ugfx_width, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                    End If
                Next
                Debug.Print("there are " & clear_mask_1.Shapes.Count & " shapes in clear_mask_1")
            End If

            drawinglayer = Nothing
            drawinglayer = doc.FindUserLayer(rf_walls_clear_userlayer_2)
            If Not drawinglayer Is Nothing Then
                ugfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_rf_walls_clear_userlayer_2.Text, True)
                For Each ugfx In ugfxs
                    geom = ugfx.Geometry
                    pts = geom(EPcbUnit.epcbUnitCurrent)
                    If geom.IsClosed Then
                        clear_mask_2.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)
                    Else
                        ugfx_width = geom.LineWidth(EPcbUnit.epcbUnitCurrent)
                        clear_mask_2.Shapes.AddByPath(UBound(pts, 2) + 1, pts, ugfx_width, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                    End If
                Next
                Debug.Print("there are " & clear_mask_2.Shapes.Count & " shapes in clear_mask_2")
            End If

            ' Internal wall centre lines come from the chosen user layer or, when it is not found,
            ' from whatever user-layer graphics are currently selected. This collection is reused
            ' for the outline-crossing search and the boss discs below.
            drawinglayer = doc.FindUserLayer(cbo_internal_walls_source.Text)
            If Not drawinglayer Is Nothing Then
                ugfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_internal_walls_source.Text, True)
            Else
                ugfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*", True)
            End If

            For Each ugfx In ugfxs

                geom = ugfx.Geometry
                pts = geom(EPcbUnit.epcbUnitCurrent)
                ' Each open graphic becomes a round-ended wall of width wall_thickness in both
                ' orth_mask and the conductive footprint.
                If geom.IsClosed = False Then
                    orth_shapes.AddByPath(UBound(pts, 2) + 1, pts, wall_thickness, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                    conductive_traces_mask.Shapes.AddByPath(UBound(pts, 2) + 1, pts, wall_thickness, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                Else
                    ' A circle is redrawn at the boss radius from the text box rather than at its
                    ' drawn size, centred on the circle geometry's second vertex; the text is
                    ' converted to a number implicitly, so non-numeric text raises an exception.
                    ' Other closed graphics go into the conductive footprint only.
                    If geom.IsCircle Then
                        'draw a circle
                        boss_radius = txt_screw_mount_boss_diameter.Text / 2
                        Dim circle(2, 2) As Object
                        circle = app.Utility.CreateCircleXYR(pts(0, 1), pts(1, 1), boss_radius)
                        conductive_traces_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, circle)
                    Else
                        conductive_traces_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts, True)
                    End If
                End If
            Next
            ' Shrinking the outline by half the external wall thickness places the perimeter
            ' wall's centre line inside the board, so a path of width bp along it has its outer
            ' edge on the original outline. Example: bp 2 shrinks by 1, and the path then spans
            ' from 2 inside up to the outline.
            lines_mask.Oversize(-topr, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

            ' After this loop pts holds the points of the last shape in lines_mask, and only that
            ' shape is swept into the perimeter wall.
            For Each sh In lines_mask.Shapes
                pts = sh(EMaskEngineUnit.emeUnitCurrent)
            Next
            ' The perimeter wall is added to the conductive footprint only; orth_mask does not
            ' receive it.
            conductive_traces_mask.Shapes.AddByPath(UBound(pts, 2) + 1, pts, bp, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

            ' The flag is raised when any vertex of any orth_mask shape lies outside the board
            ' outline; it then triggers the search for crossing lines that join internal walls to
            ' the perimeter.
            outside_shape_flag = False
            brd_outline = doc.BoardOutline
            geom = brd_outline.Geometry

            For Each sh In orth_mask.Shapes
                pts = sh(EMaskEngineUnit.emeUnitCurrent)
                For i1 = 0 To UBound(pts, 2)
                    x1 = pts(0, i1)
                    y1 = pts(1, i1)
                    If geom.IsPointEnclosed(x1, y1, EPcbUnit.epcbUnitCurrent) = False Then
                        outside_shape_flag = True '-- if ANY of the vertices in this shape are outside of the board outline, then the outside_shape_flag is set to true
                    End If
                Next
            Next

            If outside_shape_flag = True Then
                outlines_mask.Shapes.AddByMask(outside_mask, True)
                ' Shrinking the outline by topr again makes intersections fall on the perimeter
                ' wall's centre line rather than on the board edge.
                outlines_mask.Oversize(-topr, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

                ' Each wall graphic is tested against each segment of the shrunk outline. For a
                ' given outline shape, the first crossing the helper turns into lines is added as
                ' wall_thickness_ext paths, and GoTo skip_1 then drops the rest of that outline
                ' shape and moves on to the next one; an intersection whose helper result is
                ' Nothing lets the search continue.
                For Each ugfx In ugfxs
                    geom = ugfx.Geometry
                    ugfx_pts = geom(EPcbUnit.epcbUnitCurrent)
                    For Each sh In outlines_mask.Shapes
                        pts = sh(EMaskEngineUnit.emeUnitCurrent)
                        For i1 = 0 To UBound(pts, 2) - 1

                            ' An arc uses three consecutive vertices (start, centre with radius in
                            ' row 2, end), so the test looks one vertex ahead and the segment
                            ' reads up to i1 + 2.
                            If Not pts(2, i1 + 1) = 0 Then 'AM I AN ARC???????????
                                seg_is_arc = 1
                                this_seg = New ArcSegment
                                this_seg.x1 = pts(0, i1)
                                this_seg.y1 = pts(1, i1)
                                this_seg.cx = pts(0, i1 + 1)
                                this_seg.cy = pts(1, i1 + 1)
                                this_seg.r = pts(2, i1 + 1)
                                this_seg.x2 = pts(0, i1 + 2)
                                this_seg.y2 = pts(1, i1 + 2)
                                ' rel_start tells the helper where in the outline point list the
                                ' segment begins; the last argument, 1 here and 0 for lines, tells
                                ' it whether that outline segment is an arc or a line.
                                rel_start = i1
                                For j = 0 To UBound(ugfx_pts, 2) - 1
                                    If Not ugfx_pts(2, j + 1) = 0 Then 'AM I AN ARC???????????
                                        wall_seg = New ArcSegment
                                        wall_seg.x1 = ugfx_pts(0, j)
                                        wall_seg.y1 = ugfx_pts(1, j)
                                        wall_seg.cx = ugfx_pts(0, j + 1)
                                        wall_seg.cy = ugfx_pts(1, j + 1)
                                        wall_seg.r = ugfx_pts(2, j + 1)
                                        wall_seg.x2 = ugfx_pts(0, j + 2)
                                        wall_seg.y2 = ugfx_pts(1, j + 2)

                                        inter = Nothing
                                        ' The helper returns Nothing when the arcs do not meet;
                                        ' only the first point is kept in pt, but the whole array
                                        ' is passed on.
                                        inter = arc_intersection_with_arc(this_seg, wall_seg)
                                        If Not inter Is Nothing Then
                                            pt = inter(0)
                                            crossing_line = get_crossing_line_for_wall_to_board_outline(pts, rel_start, inter, 1)
                                            If Not crossing_line Is Nothing Then
                                                ' Each element of crossing_line is its own point
                                                ' array and is added as one path.
                                                For Each this_geom In crossing_line
                                                    i2 = UBound(this_geom, 2) + 1
                                                    orth_shapes.AddByPath(i2, this_geom, wall_thickness_ext, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                                                Next
                                                GoTo skip_1
                                            End If
                                        End If
                                        ' After a wall arc j is advanced once, so with the loop
                                        ' step the next wall segment starts at the arc's end
                                        ' vertex; the bound check keeps j + 1 inside the array.
                                        If j + 1 < UBound(ugfx_pts, 2) Then j = j + 1
                                    Else
                                        wall_line = New LineSegment(ugfx_pts(0, j), ugfx_pts(1, j), ugfx_pts(0, j + 1), ugfx_pts(1, j + 1))
                                        wall_line.set_vector()
                                        inter = Nothing
                                        inter = line_intersection_with_arc(this_seg, wall_line)
                                        If Not inter Is Nothing Then
                                            Debug.Print("arc/line intersection")
                                            pt = inter(0)
                                            crossing_line = get_crossing_line_for_wall_to_board_outline(pts, rel_start, inter, 1)
                                            If Not crossing_line Is Nothing Then
                                                For Each this_geom In crossing_line
                                                    i2 = UBound(this_geom, 2) + 1
                                                    orth_shapes.AddByPath(i2, this_geom, wall_thickness_ext, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                                                Next
                                                GoTo skip_1
                                            End If
                                        End If
                                    End If
                                Next
                            Else
                                seg_is_arc = 0
                                'the following section draws a line between the endpoints of each line
                                cline = New LineSegment(pts(0, i1), pts(1, i1), pts(0, i1 + 1), pts(1, i1 + 1))
                                cline.set_vector()
                                rel_start = i1
                                For j = 0 To UBound(ugfx_pts, 2) - 1
                                    If Not ugfx_pts(2, j + 1) = 0 Then 'AM I AN ARC???????????
                                        wall_seg = New ArcSegment
                                        wall_seg.x1 = ugfx_pts(0, j)
                                        wall_seg.y1 = ugfx_pts(1, j)
                                        wall_seg.cx = ugfx_pts(0, j + 1)
                                        wall_seg.cy = ugfx_pts(1, j + 1)
                                        wall_seg.r = ugfx_pts(2, j + 1)
                                        wall_seg.x2 = ugfx_pts(0, j + 2)
                                        wall_seg.y2 = ugfx_pts(1, j + 2)

                                        inter = Nothing
                                        ' Here the wall arc is tested against the outline line,
                                        ' but the 0 passed to the helper still describes the
                                        ' outline segment.
                                        inter = line_intersection_with_arc(wall_seg, cline)
                                        If Not inter Is Nothing Then
                                            pt = inter(0)
                                            crossing_line = get_crossing_line_for_wall_to_board_outline(pts, rel_start, inter, 0)
                                            If Not crossing_line Is Nothing Then
                                                For Each this_geom In crossing_line
                                                    i2 = UBound(this_geom, 2) + 1
                                                    orth_shapes.AddByPath(i2, this_geom, wall_thickness_ext, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                                                Next
                                                GoTo skip_1
                                            End If
                                        End If
                                        If j + 1 < UBound(ugfx_pts, 2) Then j = j + 1
                                    Else
                                        wall_line = New LineSegment(ugfx_pts(0, j), ugfx_pts(1, j), ugfx_pts(0, j + 1), ugfx_pts(1, j + 1))
                                        wall_line.set_vector()
                                        line_inter = line_intersection_with_line(cline, wall_line)
                                        line_pt = line_inter.pt
                                        If Not line_pt Is Nothing Then
                                            ' The single line/line point is wrapped in a
                                            ' one-element array so the same helper can take it; no
                                            ' intersection shows up as a Nothing point.
                                            inter = New Point2D(0) {}
                                            inter(0) = line_pt
                                            crossing_line = get_crossing_line_for_wall_to_board_outline(pts, rel_start, inter, 0)
                                            If Not crossing_line Is Nothing Then
                                                For Each this_geom In crossing_line
                                                    i2 = UBound(this_geom, 2) + 1
                                                    orth_shapes.AddByPath(i2, this_geom, wall_thickness_ext, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                                                Next
                                                GoTo skip_1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            ' One extra step after an arc makes the next outline segment start at
                            ' the arc's end point instead of its centre.
                            If seg_is_arc = 1 Then i1 = i1 + 1
                        Next
skip_1:
                    Next
                Next

            End If
            orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, orth_mask)

            orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, orth_mask)

            ' The footprint grows by soldermask_clearance on every side before the boss discs are
            ' added and before smoothing.
            orth_mask.Oversize(soldermask_clearance, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

            ' For each circle among the internal wall graphics, orth_mask gets a disc widened by
            ' the cutout-to-solder-mask clearance and the conductive footprint a disc of the plain
            ' boss radius. Example: boss diameter 6 and clearance 0.5 give radii 3.5 and 3. These
            ' discs come after the soldermask_clearance growth, so they are not grown by it.
            For Each ugfx In ugfxs

                geom = ugfx.Geometry
                pts = geom(EPcbUnit.epcbUnitCurrent)

                If geom.IsCircle Then
                    'draw a circle
                    boss_radius = txt_screw_mount_boss_diameter.Text / 2 + txt_cutout_to_sm_clearance.Text
                    Dim cir(2, 2) As Object
                    cir = app.Utility.CreateCircleXYR(pts(0, 1), pts(1, 1), boss_radius)
                    orth_shapes.AddByPointsArray(UBound(pts, 2) + 1, cir)

                    boss_radius = txt_screw_mount_boss_diameter.Text / 2
                    cir = app.Utility.CreateCircleXYR(pts(0, 1), pts(1, 1), boss_radius)
                    conductive_traces_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, cir)
                End If

            Next

            drawinglayer = Nothing
            ' External boss positions come from a second user layer, or from the current selection
            ' when it is missing; each closed or circular graphic there becomes a conductive disc
            ' of the boss radius centred on its second vertex, with nothing added to orth_mask.
            drawinglayer = doc.FindUserLayer(cbo_external_walls_boss_source.Text)
            If Not drawinglayer Is Nothing Then
                ugfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_external_walls_boss_source.Text, True)
            Else
                ugfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*", True)
            End If

            For Each ugfx In ugfxs

                geom = ugfx.Geometry
                pts = geom(EPcbUnit.epcbUnitCurrent)

                If geom.IsCircle Or geom.IsClosed Then

                    Dim cir(2, 2) As Object
                    boss_radius = txt_screw_mount_boss_diameter.Text / 2
                    cir = app.Utility.CreateCircleXYR(pts(0, 1), pts(1, 1), boss_radius)
                    conductive_traces_mask.Shapes.AddByPointsArray(UBound(cir, 2) + 1, cir)
                End If

            Next

            ' Smoothing grows by topla smoothing_factor times, then shrinks by topla / 2 a total
            ' of 2 * smoothing_factor times (this loop plus the single shrink after it), returning
            ' edges to their place while filling notches and gaps narrower than about twice the
            ' total growth. Example: smoothing_factor 2 and topla 0.5 grow by 1.0 and shrink by 3
            ' x 0.25 + 0.25 = 1.0. With smoothing_factor 0 both loops are skipped and only the
            ' final shrink of topla / 2 remains.
            For v = 1 To smoothing_factor
                orth_mask.Oversize(topla, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, orth_mask)

            Next v

            For v = 1 To 2 * smoothing_factor - 1
                orth_mask.Oversize(-topla / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, orth_mask)

            Next v

            orth_mask.Oversize(-topla / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

            ' Only the side-specific clearance for the shielded layer is cut, then the general
            ' clearance; any other shield_side value skips the side-specific cut.
            Select Case shield_side
                Case 0
                    orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_mask_1)
                Case 1
                    orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_mask_2)
            End Select

            orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_mask)

            ' The conductive footprint is smoothed with the same steps and the same net-zero size
            ' change as orth_mask above.
            For v = 1 To smoothing_factor
                conductive_traces_mask.Oversize(topla, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                conductive_traces_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, conductive_traces_mask)

            Next v

            For v = 1 To 2 * smoothing_factor - 1
                conductive_traces_mask.Oversize(-topla / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                conductive_traces_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, conductive_traces_mask)

            Next v

            conductive_traces_mask.Oversize(-topla / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

            ' The conductive footprint loses the same clearance regions, using masks copied shape
            ' by shape from the clearance masks.
            For Each sh In clear_mask.Shapes
                clear_copy_mask.Shapes.AddByShape(sh, True)
            Next
            conductive_traces_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_copy_mask)

            Select Case shield_side
                Case 0
                    For Each sh In clear_mask_1.Shapes
                        clear_copy_mask_1.Shapes.AddByShape(sh, True)
                    Next
                    conductive_traces_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_copy_mask_1)

                Case 1
                    For Each sh In clear_mask_2.Shapes
                        clear_copy_mask_2.Shapes.AddByShape(sh, True)
                    Next
                    conductive_traces_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_copy_mask_2)

            End Select

            'end of first step

            If trace_removal = True Then
                ' Keepouts are collected only when trace removal is on, and are subtracted from
                ' orth_mask only; the conductive footprint is not trimmed by them. DoEvents lets
                ' the label and progress bar repaint during the long loops.
                lbl_status.Text = "Collecting traces for removal from shield wall areas."
                System.Windows.Forms.Application.DoEvents()

                'now remove characteristic impedance traces from both RF walls
                tracks_mask.Clear()
                appendment_mask.Clear()

                clear = doc.Clearance
                rf_class = net_of_interest.NetClass

                Dim primitives As Traces = doc.Traces(EPcbSelectionType.epcbSelectAll, LayerOrOne)
                Dim prim As Trace
                Dim primPoly As ConductiveAreas = doc.ConductiveAreas(EPcbSelectionType.epcbSelectAll, LayerOrOne)

                ' The progress bar is resized for each phase and reset to 0 when the phase ends.
                pb_status.Maximum = primitives.Count
                pb_status.Minimum = 0
                pb_status.Step = 1

                For Each prim In primitives
                    ' Traces of the chassis net itself are skipped so its own copper is not cut
                    ' out of the shield.
                    If prim.Net.Name = net_of_interest.Name Then Continue For

                    geom = prim.Geometry
                    pts = geom(EPcbUnit.epcbUnitCurrent)
                    i2 = UBound(pts, 2) + 1 'number of vertices

                    tr_width = geom.LineWidth(EPcbUnit.epcbUnitCurrent)
                    net_class = prim.Net.NetClass
                    ' Rules are looked up between the other net's class as a trace and the chassis
                    ' net's class as a plane, both on LayerOrOne, from the (Master) rule set.
                    clear_rule = clear.GetNetClearanceRuleByType(EPcbClearanceObject.epcbClearanceTrace, net_class, _
                                                                 LayerOrOne, EPcbClearanceObject.epcbClearancePlane, rf_class, LayerOrOne, "(Master)", EPcbUnit.epcbUnitCurrent)
                    ' A non-zero mousehole_clearance replaces the rule for traces only; areas and
                    ' vias below keep their looked-up rules.
                    If mousehole_clearance <> 0 Then
                        clear_rule = mousehole_clearance
                    End If

                    ' Each trace becomes a round-ended band wider than the trace by the clearance
                    ' on both sides. Example: width 0.2 with clearance 0.15 gives a band 0.5 wide.
                    tracks_mask.Shapes.AddByPath(i2, pts, tr_width + clear_rule * 2, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

                    pb_status.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                Next
                pb_status.Value = 0

                lbl_status.Text = "Collecting conductive shapes for removal from shield wall areas."
                System.Windows.Forms.Application.DoEvents()

                pb_status.Maximum = primPoly.Count

                ' Each conductive area of another net is placed alone in track_mask, grown by its
                ' own clearance and appended to appendment_mask, so growing one area does not
                ' touch those already collected.
                For Each area As ConductiveArea In primPoly
                    If area.Net.Name <> net_of_interest.Name Then
                        net_class = area.Net.NetClass
                        clear_rule = clear.GetNetClearanceRuleByType(EPcbClearanceObject.epcbClearanceTrace, net_class, _
                                                                     LayerOrOne, EPcbClearanceObject.epcbClearancePlane, rf_class, LayerOrOne, "(Master)", EPcbUnit.epcbUnitCurrent)
                        track_mask.Clear()
                        geom = area.Geometry
                        pts = geom(EPcbUnit.epcbUnitCurrent)
                        i2 = UBound(pts, 2) + 1 'number of vertices
                        track_mask.Shapes.AddByPointsArray(i2, pts, True)
                        track_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, track_mask)
                        track_mask.Oversize(clear_rule, EMaskEngineOversizeType.emeOversizeTypeRound, CInt(doc.CurrentUnit))
                        appendment_mask.Shapes.AddByMask(track_mask, True)
                    End If
                    pb_status.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                Next
                pb_status.Value = 0

                lbl_status.Text = "Collecting vias for removal from wall shield areas . . ."
                System.Windows.Forms.Application.DoEvents()

                If via_removal = True Then

                    ' Via keepouts are built from each pad geometry on LayerOrOne, grown by the
                    ' via-to-plane clearance and added to tracks_mask; this runs only when
                    ' via_removal is on.
                    vias = doc.Vias(EPcbSelectionType.epcbSelectAll)
                    Dim total_vias As Integer = vias.Count
                    Dim vias_done As Integer = 0

                    pb_status.Maximum = vias.Count
                    For Each via In vias
                        If via.Net.Name <> net_of_interest.Name Then
                            via_pads = via.Pads
                            via_class = via.Net.NetClass
                            vclear_rule = clear.GetNetClearanceRuleByType(EPcbClearanceObject.epcbClearanceVia, via_class, _
                                                                          LayerOrOne, EPcbClearanceObject.epcbClearancePlane, rf_class, LayerOrOne, "(Master)", EPcbUnit.epcbUnitCurrent)

                            For Each v_pad In via_pads
                                If v_pad.Layer = LayerOrOne Then
                                    Dim geoms As Geometries = v_pad.Geometries
                                    For Each geom In geoms
                                        pts = geom(EPcbUnit.epcbUnitCurrent)
                                        i2 = UBound(pts, 2) + 1 'number of vertices
                                        pad_mask.Clear()

                                        ' code block to handle bug in Pad/Geometry property of a Via.
                                        Try
                                            ' Circular pad geometries are added as filled polygons
                                            ' and others as an open path with width -1; if the
                                            ' engine throws, the via position is logged to Record
                                            ' and processing goes on with whatever pad_mask then
                                            ' holds.
                                            If geom.IsCircle Then
                                                pad_mask.Shapes.AddByPointsArray(i2, pts, True)
                                            Else
                                                pad_mask.Shapes.AddByPath(i2, pts, -1, False, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                                            End If

                                        Catch ex As Exception
                                            Record.AppendLine(via.PositionX(EPcbUnit.epcbUnitCurrent) & vbTab & via.PositionY(EPcbUnit.epcbUnitCurrent))
                                        End Try

                                        pad_mask.Oversize(vclear_rule, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                                        tracks_mask.Shapes.AddByMask(pad_mask, True)
                                    Next
                                End If
                            Next
                        End If
                        pb_status.PerformStep()
                        vias_done += 1
                        ' The label shows a running count such as 120 / 800 vias.
                        lbl_status.Text = vias_done & " / " & total_vias & " vias"
                        System.Windows.Forms.Application.DoEvents()

                    Next
                    pb_status.Value = 0

                End If

                ' appendment_mask is merged with itself before it is ORed into tracks_mask;
                ' pad_mask, which still holds the last pad processed, is added only when it has
                ' shapes.
                appendment_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, appendment_mask)
                tracks_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, appendment_mask) 'to add all of the conductive shapes to the tracks mask in preparation for removal of all of this geometry from the shield wall features as they represent net clearance that must not be overwritten.

                If pad_mask.Shapes.Count > 0 Then tracks_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, pad_mask)
                tracks_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, tracks_mask)
                tracks_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, tracks_mask)

                ' Subtracting the combined keepouts leaves only footprint that keeps its clearance
                ' from the other nets' traces, areas and vias on the layer.
                orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, tracks_mask)
                lbl_status.Text = "Done collecting traces. Now we will create the board features that make up the shield area."

            End If

            ' outlines_mask drops the shrunk outline used by the crossing search and is reused as
            ' a bounding rectangle.
            outlines_mask.Clear()

            brd_outline = doc.BoardOutline
            brd_extrema = brd_outline.Extrema
            ' The margin is half the board's X extent and is added on all four sides. Example: a
            ' board spanning X 0 to 100 and Y 0 to 60 gives margin 50 and a rectangle from (-50,
            ' -50) to (150, 110).
            margin = (brd_extrema.MaxX(EPcbUnit.epcbUnitCurrent) - brd_extrema.MinX(EPcbUnit.epcbUnitCurrent)) / 2
            min_x = brd_extrema.MinX(EPcbUnit.epcbUnitCurrent) - margin
            min_y = brd_extrema.MinY(EPcbUnit.epcbUnitCurrent) - margin
            max_x = brd_extrema.MaxX(EPcbUnit.epcbUnitCurrent) + margin
            max_y = brd_extrema.MaxY(EPcbUnit.epcbUnitCurrent) + margin

            pts = app.Utility.CreateRectXYR(min_x, min_y, max_x, max_y)

            outlines_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)
            outlines_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)
            outlines_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)
            outlines_mask.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts)

            lbl_status.Text = "Placing the Solder Mask Shapes"
            ' Subtracting the board outline from the rectangle inverts it, so outside_mask now
            ' holds the ring around the board, and removing that ring clips the footprints to the
            ' board outline.
            outside_mask = mskeng.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, outlines_mask, outside_mask)
            orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, outside_mask)
            orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_mask)
            conductive_traces_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, clear_mask)

            ' orth_mask is placed here while clipped only to the board outline; it is clipped to
            ' the route border only afterwards, so these shapes may reach between the route border
            ' and the board outline while the copper shapes placed later cannot.
            place_sm_shapes_for_touch_shields(orth_mask, net_of_interest)

            conductive_traces_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, outside_mask)
            ' The conductive footprint is clipped to the board outline, but not to the route
            ' border, before draw_actual_walls uses it.
            draw_actual_walls(conductive_traces_mask)

            'for the copper shapes

            lbl_status.Text = "Placing the Copper Shapes"

            undef_mask = mskeng.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, outlines_mask, undef_mask) 'subtract the area between the route border and the board outline boundaries

            ' undef_mask now holds everything outside the route border within the rectangle, so
            ' this cut keeps the copper shapes inside the route border.
            orth_mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, undef_mask)
            place_shapes_for_touch_shields(orth_mask, net_of_interest)
            lbl_status.Text = "Done placing the Solder Mask and Copper Shapes"

            ' The engine, the module-level mask fields and the local masks are set to Nothing so
            ' no references to the COM objects are kept after the run.
            mskeng = Nothing

            mod_public_items.Mask = Nothing

            mod_public_items.TempMask = Nothing

            sh = Nothing

            mod_public_items.Shapes = Nothing

            mod_public_items.TempShapes = Nothing

            orth_mask = Nothing
            orth_shapes = Nothing
            outside_mask = Nothing
            outlines_mask = Nothing
            cir_mask = Nothing

            ' The question is asked after every run, whether or not any via geometry was logged to
            ' Record.
            If MessageBox.Show(Me, "Do you want to save the report with via locaitons that were not able to be added to the trace removal mask?", "Save via list?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                save_file(Record.ToString, "Save the Via Locations file", "")
            End If
        End If
    End Sub

End Class
