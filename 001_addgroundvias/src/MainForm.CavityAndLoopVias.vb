' Places ground stitching vias at a fixed spacing along closed outlines in a PCB document. The
' route-border routine shrinks the border with the mask engine, walks each resulting outline, and
' places a via at each computed point on the chosen ground net. The cavity routines take a clicked
' point, find the conductive-area cutout that contains it, store its point array in ptarys and run
' process_ptarys inside a transaction. get_via_locs_from_ptary applies the same spacing walk to
' any point array and removes near-duplicate locations. The form-level masks msk and mskout are
' deleted and rebuilt at the start of each routine, so only one routine may use them at a time.
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports System.Math

Imports MGCPCB

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks the shrunk route border, collecting via points into ptx, then places them. Points are
    ''' spaced by public_items.via_spacing_long measured along the outline, and the spacing carries
    ''' over from one segment or arc to the next.
    ''' </summary>
    Sub add_vias_to_route_border_old()
        Dim pt0 As New pt_loc
        Dim pt1 As New pt_loc
        Dim lyrary(,) As Object

        'Add stitching vias to the route border
        lbl_status.Text = "Adding stitching vias to route border . . ."
        System.Windows.Forms.Application.DoEvents()

        Dim ary As Object
        Dim gfx As UserLayerGfx
        Dim gfxs As UserLayerGfxs
        Dim ul As UserLayer
        Dim ary_cutouts As Geometries
        Dim ary_cutout As Geometry
        Dim ary_pts(,) As Object
        Dim pt As Object
        Dim ptary(,) As Object

        Dim psd As PadstackDef
        Dim pnew_i As Integer
        Dim pnew_flag As Boolean
        Dim i As Double
        Dim j As Integer
        Dim k As Integer
        Dim u_u As String
        Dim b As Object
        Dim a As Double = 0.0#
        Dim angle_deg As Double
        Dim angle_deg2 As Double
        Dim angle_deg_arc As Double
        Dim tt As Double
        Dim angle_start_deg As Double
        Dim angle_end_deg As Double
        Dim d_total As Double
        Dim d_left As Double
        Dim d_used_previously As Double
        Dim d_in As Double
        Dim ar As Double
        Dim al As Double
        Dim ptary2(0 To 1) As Double
        Dim dx As Double, dy As Double
        Dim x As Double, y As Double, r As Double
        Dim cy As Double, cx As Double, end_angle As Double
        Dim delta_x As Double, delta_y As Double
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
        Dim pt2 As pt_loc
        Dim pt_count As Integer
        Dim cnt As Integer
        Dim ptx As New ArrayList

        Dim val
        Dim newval
        Dim user_keepout As Double
        Dim i_int As Integer

        Dim vianame As String
        Dim v1 As Via
        Dim v2 As Via
        Dim v3 As Via
        Dim i_x As Integer
        Dim vianame2 As String
        Dim pd As PadstackDef 'found padstack
        Dim pstacks As Padstacks

        vianame = cbo_select_via.Text

        Dim rb As RouteBorder 'route border object
        Dim rb_geom As Geometry
        Dim pc As Padstacks
        Dim p As Padstack
        Dim found As Boolean


        Dim sp As span

        sp = public_items.spans(cbo_via_span.Text)
        public_items.span_start = sp.start_layer
        public_items.span_end = sp.end_layer

        Dim pd_new As Padstack
        Dim path_length As Double
        Dim v_x As Vias
        pd_new = doc.PutPadstack(public_items.span_start, public_items.span_end, vianame, False, False)

        do_units_conversion()

        mskeng.CurrentUnit = MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitMils

        doc.CurrentUnit = MGCPCB.EPcbUnit.epcbUnitMils


        mskeng.Masks.Delete()
        mskout = mskeng.Masks.Add()
        shpsout = mskout.Shapes
        msk = mskeng.Masks.Add()
        shps = msk.Shapes

        ' Shrink distance is 110% of the via pad radius, so via centres sit inside the border. For
        ' example, a pad diameter of 20 gives i = 20 / 2 * 1.1 = 11.
        i = public_items.via_pad_diameter / 2.0 * 1.1

        shpsout.Delete()

        ' Reads the border points in the current unit, which has just been set to mils on both the
        ' document and the mask engine, so the array and the mask use the same unit.
        rb = doc.RouteBorder
        rb_geom = rb.Geometry
        lyrary = rb_geom(EPcbUnit.epcbUnitCurrent)
        cnt = UBound(lyrary, 2) + 1
        shpsout.AddByPointsArray(cnt, lyrary, True, EMaskEngineUnit.emeUnitCurrent)

        mskout.BooleanOp(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineBooleanOp.emeBooleanOpOR, mskout)
        Debug.Print("ovs is " & i)
        ' A negative oversize shrinks the outline inward by i, with round corners.
        mskout.Oversize(-i, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        ' If the shrunk border splits into more than one shape, each shape's points are loaded
        ' into lyrary and walked in turn.
        ptx.Clear()
        ' Each shape keeps its own path_length, reset below, so the spacing starts over on every
        ' separate outline.
        For Each shp In mskout.Shapes
            lyrary = shp(EMaskEngineUnit.emeUnitCurrent)

        path_length = 0

        ' Each column of lyrary holds x in row 0, y in row 1 and a flag or arc value in row 2.
        ' When that value is nonzero at j+1, point j+1 is an arc centre and point j+2 is the arc's
        ' end.
        For j = 0 To UBound(lyrary, 2)


            ' The last point has no following point to form a segment with, so the walk stops
            ' there.
            If j = UBound(lyrary, 2) Then
                Exit For
            End If

            ' Both ends have zero in row 2, so this is a straight segment from point j to point
            ' j+1.
            If lyrary(2, j) = 0 And lyrary(2, j + 1) = 0 Then

                pt0 = New pt_loc
                pt0.x = lyrary(0, j)
                pt0.y = lyrary(1, j)

                pt1 = New pt_loc
                pt1.x = lyrary(0, j + 1)
                pt1.y = lyrary(1, j + 1)

                x1 = pt0.x
                y1 = pt0.y
                x2 = pt1.x
                y2 = pt1.y

                r = get_distance_between_points(pt0, pt1)

                angle_deg = get_angle(pt0.x, pt0.y, pt1.x, pt1.y)

                ' path_length holds the distance walked since the last via. A segment too short to
                ' reach the next via only adds to it.
                If path_length + r < public_items.via_spacing_long Then
                    path_length = path_length + r
                Else

                    ' d_used_previously is how far into this segment the next via falls, and
                    ' d_left is what remains after it. For example, with spacing 100, path_length
                    ' 30 and r 250: d_used_previously is 70, d_left is 180 and cnt is 1. Vias land
                    ' at 70 and 170 along the segment, and 80 is carried over.
                    If path_length <> 0 Then
                        d_used_previously = via_spacing_long - path_length
                        d_left = r - d_used_previously
                    Else
                        d_used_previously = 0.0
                        d_left = r
                    End If

                    ' Int truncates, so cnt counts only the whole spacings that fit in d_left
                    ' after the first via.
                    cnt = Int(d_left / public_items.via_spacing_long)

                    ' With no carried-over distance, the first via sits on the segment's start
                    ' point itself.
                    If path_length <> 0 Then

                        delta_x = d_used_previously
                        ptary2 = get_rotated_coordinate(delta_x, 0.0, angle_deg)
                        delta_x = ptary2(0)
                        delta_y = ptary2(1)

                        pt0.x = pt0.x + delta_x
                        pt0.y = pt0.y + delta_y

                    Else
                    End If

                    ' The first via of this segment is added before the loop steps forward from
                    ' it.
                    ptx.Add(pt0)
                    ' The remainder past the last via carries into the next segment or arc.
                    path_length = d_left - public_items.via_spacing_long * cnt


                    ' Each step moves one spacing from the previous via in the segment's
                    ' direction. pt0 is replaced with a new object each time, so points already
                    ' stored in ptx are not changed.
                    For i_x = 1 To cnt
                        delta_x = public_items.via_spacing_long
                        delta_y = 0.0

                        ptary2 = get_rotated_coordinate(delta_x, delta_y, angle_deg)
                        pt1 = New pt_loc
                        pt1.x = ptary2(0)
                        pt1.y = ptary2(1)
                        pt1.x = pt1.x + pt0.x
                        pt1.y = pt1.y + pt0.y
                        ptx.Add(pt1)
                        pt0 = New pt_loc
                        pt0.x = pt1.x
                        pt0.y = pt1.y

                    Next

                End If

            Else

                ' Arc case: point j is the arc start, point j+1 the centre, and row 2 of j+1 holds
                ' ar.
                pt0 = New pt_loc
                pt0.x = lyrary(0, j)
                pt0.y = lyrary(1, j)

                ar = lyrary(2, j + 1)

                ' Both angles are measured from the centre, one to the start point and one to the
                ' end point. Together with ar, they give the arc length r.
                angle_deg = get_angle(lyrary(0, j + 1), lyrary(1, j + 1), lyrary(0, j), lyrary(1, j))
                angle_deg2 = get_angle(lyrary(0, j + 1), lyrary(1, j + 1), lyrary(0, j + 2), lyrary(1, j + 2))

                r = get_arc_length(angle_deg, angle_deg2, ar)

                ' A short arc only adds to path_length. The extra increment of j skips the centre
                ' column, and the loop's own step then moves on to the arc's end point.
                If path_length + r < public_items.via_spacing_long Then
                    path_length = path_length + r
                    j = j + 1
                Else

                    If path_length <> 0 Then
                        d_used_previously = via_spacing_long - path_length
                        d_left = r - d_used_previously
                    Else
                        d_used_previously = 0.0
                        d_left = r
                    End If

                    cnt = Int(d_left / public_items.via_spacing_long)


                    ' Arc positions are found by rotating the offset from the centre by the angle
                    ' that matches a given arc length, then adding the centre back.
                    cx = lyrary(0, j + 1)
                    cy = lyrary(1, j + 1)
                    end_angle = 2 * Abs(ar) * Math.PI

                    ' Moves the arc start along the arc by d_used_previously to reach the first
                    ' via, in the same way the straight case moves along the segment.
                    If path_length <> 0 Then
                        angle_deg_arc = get_angle_of_rotation_for_arclength(d_used_previously, ar)
                        dx = pt0.x - cx
                        dy = pt0.y - cy

                        ptary2 = get_rotated_coordinate(dx, dy, angle_deg_arc)
                        dx = ptary2(0)
                        dy = ptary2(1)
                        dx = dx + cx
                        dy = dy + cy

                        pt0 = New pt_loc
                        pt0.x = dx
                        pt0.y = dy
                    End If

                    ' The spacing bookkeeping matches the straight case, with distances measured
                    ' along the arc.
                    ptx.Add(pt0)
                    path_length = d_left - public_items.via_spacing_long * cnt

                    For i_x = 1 To cnt
                        angle_deg_arc = get_angle_of_rotation_for_arclength(public_items.via_spacing_long, ar)
                        dx = pt0.x - cx
                        dy = pt0.y - cy

                        ptary2 = get_rotated_coordinate(dx, dy, angle_deg_arc)
                        dx = ptary2(0)
                        dy = ptary2(1)
                        dx = dx + cx
                        dy = dy + cy

                        pt1 = New pt_loc
                        pt1.x = dx
                        pt1.y = dy

                        ptx.Add(pt1)
                        pt0 = New pt_loc
                        pt0.x = pt1.x
                        pt0.y = pt1.y

                    Next


                    ' Skips the centre column so the next pass starts from the arc's end point.
                    j = j + 1
                End If
            End If

        Next

        Next

        ' Every via is placed on the net named in the ground plane combo box, using the padstack
        ' created above for the chosen span.
        net = doc.FindNet(cbo_ground_plane_net.Text)
        Debug.Print("about to place the vias")
        For j = 0 To ptx.Count - 1
            pt0 = ptx.Item(j)
            x = pt0.x
            y = pt0.y


            ' In DRC mode each via gets its own DRC transaction. Any exception ends that
            ' transaction with False and moves on to the next point, so one failed via does not
            ' stop the rest.
            If public_items.drc_mode = True Then

                Try
                    doc.TransactionStart(EPcbDRCMode.epcbDRCModeDRC)

                    v1 = doc.PutVia(x, y, pd_new, net, Nothing, EPcbAnchorType.epcbAnchorNone, MGCPCB.EPcbUnit.epcbUnitCurrent)

                    If public_items.add_property_to_vias = True Then
                        add_property_to_via(v1)
                    End If
                    doc.TransactionEnd(True)
                Catch ex As Exception
                    ' Passing False ends the transaction without keeping its changes, such as a
                    ' via already placed before the property call failed.
                    doc.TransactionEnd(False)
                    Continue For
                End Try

            Else

                ' Without DRC, a point is placed only when TransactionStart returns True.
                ' Otherwise that point is skipped silently.
                If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                    Try

                        v1 = doc.PutVia(x, y, pd_new, net, Nothing, EPcbAnchorType.epcbAnchorNone, MGCPCB.EPcbUnit.epcbUnitCurrent)

                        If public_items.add_property_to_vias = True Then
                            add_property_to_via(v1)
                        End If

                    Catch ex As Exception
                        doc.TransactionEnd(False)
                        Continue For
                    End Try

                    doc.TransactionEnd(True)
                End If

            End If

        Next
        Debug.Print("done placing vias")


        lbl_status.Text = "Done adding stitching vias to route border."
        System.Windows.Forms.Application.DoEvents()
        ' Puts the mask engine back on the document's unit after both were forced to mils.
        mskeng.CurrentUnit = doc.CurrentUnit

    End Sub
    ''' <summary>
    ''' Passes the clicked coordinates on to fill_cavity_with_vias. The function never assigns a
    ''' return value, so it returns False.
    ''' </summary>
    Function add_vias_to_cavity_loop_starter(ByVal button As EPcbMouseButton, ByVal flags As EPcbKeyboardFlags, ByVal x As Double, ByVal y As Double) As Boolean
        fill_cavity_with_vias(x, y)
    End Function
    ''' <summary>
    ''' Finds the cutout (cavity) that contains the point (x, y) in any conductive area on the
    ''' active route layer, then processes it with process_ptarys.
    ''' </summary>
    Sub fill_cavity_with_vias(ByVal x As Double, ByVal y As Double)

        Dim geom As MGCPCB.Geometries
        Dim geom_geom As MGCPCB.Geometry
        Dim cutgeoms As MGCPCB.Geometries
        Dim cutgeom As MGCPCB.Geometry
        Dim cas As MGCPCB.ConductiveAreas
        Dim ca As MGCPCB.ConductiveArea
        Dim ptary_out As Object
        Dim ptcnt_out As Integer

        mskeng.Masks.Delete()

        mskout = mskeng.Masks.Add()
        shpsout = mskout.Shapes

        msk = mskeng.Masks.Add()
        shps = msk.Shapes

        Dim ul22 As UserLayer
        Dim gfx As UserLayerGfx
        Dim gfxs As UserLayerGfxs

        ' Does nothing at all unless a user layer named "a22" exists in the document.
        ul22 = doc.FindUserLayer("a22")

        If ul22 Is Nothing Then
            Exit Sub
        End If

        ptarys.Clear()

        ' Only conductive areas on the layer currently active for routing in the GUI are searched.
        cas = doc.ConductiveAreas(EPcbSelectionType.epcbSelectAll, app.Gui.ActiveRouteLayer)

        For Each ca In cas
            geom_geom = ca.Geometry
            cutgeoms = geom_geom.Cutouts

            If cutgeoms.Count > 0 Then
                For Each cutgeom In cutgeoms
                    ptary_out = cutgeom(EPcbUnit.epcbUnitCurrent)
                    ptcnt_out = UBound(ptary_out, 2) + 1
                    ' msk is cleared before each cutout is loaded, so ContainsPoint tests one
                    ' cutout at a time.
                    msk.Clear()
                    msk.Shapes.AddByPointsArray(ptcnt_out, ptary_out, True, doc.CurrentUnit)

                    If msk.ContainsPoint(x, y, doc.CurrentUnit) = True Then
                        Debug.Print("found the cavity")
                        ptarys.Add(ptary_out)
                        ' Only the first cutout that contains the point is used. The GoTo leaves
                        ' both loops at once.
                        GoTo cavity_added
                    End If
                Next
            End If
cavity_loop_end:
        Next

cavity_added:
        ' If no cutout contains the point, ptarys stays empty, but process_ptarys still runs
        ' inside the transaction. Any exception ends the transaction with False.
        Try
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                process_ptarys()
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(False)
        End Try

        ' Drops the form's mask references once the work is done.
        msk = Nothing
        mskout = Nothing
        ' Ends the active GUI command after the cavity is handled, whether or not a cavity was
        ' found.
        doc.Application.Gui.TerminateCommand()
        Debug.Print("done")
    End Sub
    ''' <summary>
    ''' Follows the same steps as fill_cavity_with_vias: it requires user layer "a22", finds the
    ''' cutout under (x, y) on the active route layer, stores it in ptarys and runs process_ptarys
    ''' in a no-DRC transaction.
    ''' </summary>
    Sub add_vias_to_cavity_loop(ByVal x As Double, ByVal y As Double)
        Dim ary, lyrary As Object
        Dim ary_out As Object
        Dim hd_out As Object
        Dim gfx As UserLayerGfx
        Dim gfxs As UserLayerGfxs
        Dim ul As UserLayer
        Dim ary_cutouts As Geometries
        Dim ary_cutout As Geometry
        Dim ary_pts(,) As Object
        Dim pt As Object
        Dim ptary(,) As Object

        Dim hd As RouteBorder
        Dim hd_geom As Geometry
        Dim hd_geom_out As Object
        Dim geom As MGCPCB.Geometries
        Dim geom_geom As MGCPCB.Geometry
        Dim cutgeoms As MGCPCB.Geometries
        Dim cutgeom As MGCPCB.Geometry
        Dim misk(,) As Object
        Dim cas As MGCPCB.ConductiveAreas
        Dim ca As MGCPCB.ConductiveArea
        Dim ptary_out As Object
        Dim ptcnt_out As Integer

        mskeng.Masks.Delete()

        mskout = mskeng.Masks.Add()
        shpsout = mskout.Shapes

        msk = mskeng.Masks.Add()
        shps = msk.Shapes

        Dim ul22 As UserLayer
        ul22 = doc.FindUserLayer("a22")

        If ul22 Is Nothing Then
            Exit Sub
        End If

        ptarys.Clear()

        cas = doc.ConductiveAreas(EPcbSelectionType.epcbSelectAll, app.Gui.ActiveRouteLayer)

        For Each ca In cas
            geom_geom = ca.Geometry
            cutgeoms = geom_geom.Cutouts

            If cutgeoms.Count > 0 Then
                For Each cutgeom In cutgeoms
                    ptary_out = cutgeom(EPcbUnit.epcbUnitCurrent)
                    ptcnt_out = UBound(ptary_out, 2) + 1
                    msk.Clear()
                    msk.Shapes.AddByPointsArray(ptcnt_out, ptary_out, True, doc.CurrentUnit)

                    If msk.ContainsPoint(x, y, doc.CurrentUnit) = True Then
                        Debug.Print("found the cavity")
                        ptarys.Add(ptary_out)
                        GoTo cavity_added
                    End If
                Next
            End If
cavity_loop_end:
        Next

cavity_added:
        Try
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                process_ptarys()
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(False)
        End Try

        msk = Nothing
        mskout = Nothing
        doc.Application.Gui.TerminateCommand()
        Debug.Print("done")
    End Sub
    ''' <summary>
    ''' Keeps the loop options in step with the checkboxes. The inside/outside choice is enabled
    ''' only when either loop checkbox is checked.
    ''' </summary>
    Sub setup_via_loop()
        ' loop_mode is 1 for inside and 0 for outside. When both boxes are unchecked, loop_mode
        ' keeps its previous value and only do_shape_loop is cleared.
        If chk_via_loop.Checked = True Or chk_cavity_loop.Checked = True Then
            rb_inside_loop.Enabled = True
            rb_outside_loop.Enabled = True
            public_items.do_shape_loop = True
            If rb_inside_loop.Checked = True Then
                public_items.loop_mode = 1
            Else
                public_items.loop_mode = 0
            End If
        Else
            rb_inside_loop.Enabled = False
            rb_outside_loop.Enabled = False
            public_items.do_shape_loop = False
        End If

        ' Checking cavity loop clears via loop, so the two never stay checked together.
        If chk_cavity_loop.Checked = True Then
            chk_via_loop.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Returns spaced via locations along one outline point array, using the same straight and arc
    ''' walk as the route-border routine. Exact repeats are skipped while walking, and points closer
    ''' than half the txt_x value are removed afterwards.
    ''' </summary>
    Public Function get_via_locs_from_ptary(ByVal ptary As Object) As List(Of pt_loc)

        Dim pt0 As pt_loc
        Dim pt1 As pt_loc
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim ptx As New List(Of pt_loc)


        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim cnt As Integer
        Dim intcount(,) As Object
        Dim u_u As String
        Dim b As Object
        Dim path_length As Double
        Dim angle_deg As Double
        Dim angle_deg2 As Double
        Dim angle_deg_arc As Double
        Dim tt As Double
        Dim angle_start_deg As Double
        Dim angle_end_deg As Double
        Dim d_total As Double
        Dim d_left As Double
        Dim d_used_previously As Double
        Dim d_in As Double
        Dim ar As Double
        Dim al As Double
        Dim ptary2(0 To 1) As Double
        Dim dx As Double, dy As Double
        Dim x As Double, y As Double, r As Double
        Dim cy As Double, cx As Double, end_angle As Double
        Dim delta_x As Double, delta_y As Double
        Dim pt2 As pt_loc
        Dim pt_count As Integer
        Dim dupe_locs_indicies As New List(Of Integer)
        Dim ptx_search_entries As New List(Of String)
        Dim search_entry As String
        Dim via_loc_tolerance As Double
        ' ptx is still empty here, so this loop adds no keys. Keys are added as points are
        ' accepted below.
        For Each pt0 In ptx
            ptx_search_entries.Add(pt0.x.ToString & vbTab & pt0.y.ToString)
        Next

        path_length = 0.0#


        ' The columns follow the same layout as the route border: x, y, and a row-2 value that
        ' marks the next column as an arc centre.
        For i = 0 To UBound(ptary, 2)

            If i = UBound(ptary, 2) Then
                Exit For
            End If

            ' Straight segment, spaced exactly as in the route-border walk.
            If ptary(2, i) = 0 And ptary(2, i + 1) = 0 Then

                pt0 = New pt_loc
                pt0.x = ptary(0, i)
                pt0.y = ptary(1, i)

                pt1 = New pt_loc
                pt1.x = ptary(0, i + 1)
                pt1.y = ptary(1, i + 1)

                x1 = pt0.x
                y1 = pt0.y
                x2 = pt1.x
                y2 = pt1.y

                r = get_distance_between_points(pt0, pt1)

                angle_deg = get_angle(pt0.x, pt0.y, pt1.x, pt1.y)

                ' Distance left over from earlier segments carries forward until it reaches one
                ' spacing.
                If path_length + r < public_items.via_spacing_long Then
                    path_length = path_length + r
                Else

                    If path_length <> 0 Then
                        d_used_previously = via_spacing_long - path_length
                        d_left = r - d_used_previously
                    Else
                        d_used_previously = 0.0
                        d_left = r
                    End If

                    cnt = Int(d_left / public_items.via_spacing_long)

                    If path_length <> 0 Then

                        delta_x = d_used_previously
                        ptary2 = get_rotated_coordinate(delta_x, 0.0, angle_deg)
                        delta_x = ptary2(0)
                        delta_y = ptary2(1)

                        pt0.x = pt0.x + delta_x
                        pt0.y = pt0.y + delta_y
                    End If

                    ' The exact-match key is x and y as text joined by a tab. It catches points
                    ' repeated exactly, such as where one segment ends and the next begins.
                    search_entry = pt0.x.ToString & vbTab & pt0.y.ToString

                    ' A repeated point is not added again, but the walk still steps on from it.
                    If ptx_search_entries.Contains(search_entry) = False Then
                        ptx.Add(pt0)
                        ptx_search_entries.Add(pt0.x.ToString & vbTab & pt0.y.ToString)
                    End If

                    path_length = d_left - public_items.via_spacing_long * cnt


                    For j = 1 To cnt
                        delta_x = public_items.via_spacing_long
                        delta_y = 0.0

                        ptary2 = get_rotated_coordinate(delta_x, delta_y, angle_deg)
                        pt1 = New pt_loc
                        pt1.x = ptary2(0)
                        pt1.y = ptary2(1)
                        pt1.x = pt1.x + pt0.x
                        pt1.y = pt1.y + pt0.y

                        search_entry = pt1.x.ToString & vbTab & pt1.y.ToString
                        If ptx_search_entries.Contains(search_entry) = False Then
                            ptx.Add(pt1)
                            ptx_search_entries.Add(pt1.x.ToString & vbTab & pt1.y.ToString)
                        End If
                        pt0 = New pt_loc
                        pt0.x = pt1.x
                        pt0.y = pt1.y

                    Next


                End If


            Else


                pt0 = New pt_loc
                pt0.x = ptary(0, i)
                pt0.y = ptary(1, i)

                ar = ptary(2, i + 1)

                ' Arc case: column i+1 is the centre and column i+2 is the arc's end, as in the
                ' route-border walk.
                angle_deg = get_angle(ptary(0, i + 1), ptary(1, i + 1), ptary(0, i), ptary(1, i))
                angle_deg2 = get_angle(ptary(0, i + 1), ptary(1, i + 1), ptary(0, i + 2), ptary(1, i + 2))

                r = get_arc_length(angle_deg, angle_deg2, ar)

                If path_length + r < public_items.via_spacing_long Then
                    path_length = path_length + r
                    ' Skips the centre column, so the loop's own increment then lands on the arc's
                    ' end point.
                    i = i + 1
                Else

                    If path_length <> 0 Then
                        d_used_previously = via_spacing_long - path_length
                        d_left = r - d_used_previously
                    Else
                        d_used_previously = 0.0
                        d_left = r
                    End If

                    cnt = Int(d_left / public_items.via_spacing_long)


                    cx = ptary(0, i + 1)
                    cy = ptary(1, i + 1)
                    end_angle = 2 * Abs(ar) * Math.PI

                    If path_length <> 0 Then
                        angle_deg_arc = get_angle_of_rotation_for_arclength(d_used_previously, ar)
                        dx = pt0.x - cx
                        dy = pt0.y - cy

                        ptary2 = get_rotated_coordinate(dx, dy, angle_deg_arc)
                        dx = ptary2(0)
                        dy = ptary2(1)
                        dx = dx + cx
                        dy = dy + cy

                        pt0 = New pt_loc
                        pt0.x = dx
                        pt0.y = dy
                    End If

                    search_entry = pt0.x.ToString & vbTab & pt0.y.ToString
                    If ptx_search_entries.Contains(search_entry) = False Then
                        ptx.Add(pt0)
                        ptx_search_entries.Add(pt0.x.ToString & vbTab & pt0.y.ToString)
                    End If

                    path_length = d_left - public_items.via_spacing_long * cnt

                    For j = 1 To cnt
                        angle_deg_arc = get_angle_of_rotation_for_arclength(public_items.via_spacing_long, ar)
                        dx = pt0.x - cx
                        dy = pt0.y - cy

                        ptary2 = get_rotated_coordinate(dx, dy, angle_deg_arc)
                        dx = ptary2(0)
                        dy = ptary2(1)
                        dx = dx + cx
                        dy = dy + cy

                        pt1 = New pt_loc
                        pt1.x = dx
                        pt1.y = dy

                        search_entry = pt1.x.ToString & vbTab & pt1.y.ToString
                        If ptx_search_entries.Contains(search_entry) = False Then
                            ptx.Add(pt1)
                            ptx_search_entries.Add(pt1.x.ToString & vbTab & pt1.y.ToString)
                        End If

                        pt0 = New pt_loc
                        pt0.x = pt1.x
                        pt0.y = pt1.y

                    Next


                    i = i + 1
                End If
            End If

        Next

        dupe_locs_indicies.Clear()

        ' The tolerance is half the number typed in txt_x. For example, 20 gives 10. Text that is
        ' not a number makes CDbl throw.
        via_loc_tolerance = CDbl(txt_x.Text) / 2.0

        Debug.Print(vbCrLf & vbCrLf & "About to remove duplicate via locations:")
        ' Compares each pair with i < j and marks the later index whenever the two points are
        ' closer than the tolerance. For example, with tolerance 10, points (0,0), (5,0), (30,0)
        ' mark index 1 only. A point close to any earlier point is marked, even if that earlier
        ' point is itself marked.
        For i = 0 To ptx.Count - 1
            pt0 = ptx(i)

            For j = 0 To ptx.Count - 1
                If j <= i Then
                    Continue For
                End If
                pt1 = ptx(j)
                d_total = Abs(get_distance_between_points(pt0, pt1))

                ' Contains keeps each index in the list only once, even when several earlier
                ' points are close to it.
                If d_total < via_loc_tolerance Then
                    If dupe_locs_indicies.Contains(j) = False Then
                        dupe_locs_indicies.Add(j)
                    End If
                End If

            Next

        Next

        ' Sorting and then reversing puts the highest index first, so each RemoveAt leaves the
        ' positions of the remaining marked indices unchanged.
        dupe_locs_indicies.Sort()
        dupe_locs_indicies.Reverse()

        Debug.Print(vbCrLf & "3. *****************    There are " & ptx.Count & " items in via_locs" & vbCrLf)
        Debug.Print("the following indicies will be removed from via_locs:")

        For i = 0 To dupe_locs_indicies.Count - 1
            search_entry = search_entry & dupe_locs_indicies(i) & vbCrLf
        Next

        Debug.Print(search_entry)

        ' Removes all marked points, keeping the earliest point of each close group.
        For i = 0 To dupe_locs_indicies.Count - 1
            ptx.RemoveAt(dupe_locs_indicies(i))
        Next

        Debug.Print("There are now " & ptx.Count & " via locations in via_locs")


        ' The returned list may be empty when the outline is shorter than one spacing and contains
        ' no straight segment or arc that reaches it.
        Return ptx

    End Function
End Class
