' Builds extra rings ("loops") of via locations around a conductive-area outline, and adds plane
' obstructs around selected traces, all through the mask engine. The two loop builders take a
' starting point list and the area shape, and read the loop count and spacing from form text
' boxes. They honour the form's loop_mode flag, which flips the sign of every offset, and its
' nested_loops flag. On unparsable input they show a message and return Nothing. Plain rings come
' from repeatedly oversizing a mask that holds the shape and converting each resulting outline
' through get_via_locs_from_ptary, while nested rows are placed between neighbouring points of the
' previous row. The obstruct routine merges one layer of each selected net into a mask, grows it
' by plane_obstruct_gap and writes every merged shape as a plane obstruct, clearing the form-level
' mask fields when it finishes.
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Returns a new flat list: the original via_locs first, then every generated loop in order.
    ''' The caller's list is not modified.
    ''' </summary>
    Function get_via_loc_loops_new(via_locs As List(Of pt_loc), shp_in As Shape) As List(Of pt_loc)
        Dim newvl As List(Of pt_loc), newvl2 As List(Of pt_loc), msk As Mask, shp As Shape, loop_qty As Integer, ovs As Double, i As Integer, ptary As Object, new_vl_list As List(Of List(Of pt_loc)), last_pt As pt_loc, first_pt As pt_loc, nptloc As pt_loc
        new_vl_list = New List(Of List(Of pt_loc))
        ' Item 0 is the starting row, so nested mode can always read row i-1 to build row i.
        new_vl_list.Add(via_locs)
        'this starts with the var via_locs, and then only outer loops will be added
        'after every added outer window. here we're adding the outermost loops.
        msk = mskeng.Masks.Add
        Try
            ' The loop count includes the starting row. With loop_qty = 3 the For runs i = 1 and
            ' 2, adding two rows. A value of 1 or less adds nothing, so only a copy of via_locs is
            ' returned.
            loop_qty = CInt(txt_loop_qty.Text)
        Catch ex As Exception
            MessageBox.Show(Me, "How many loops? value is not an integer value. Reset it then try again",
            "Bad input", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
        Try
            ovs = CDbl(txt_via_pad_diameter.Text)
        Catch ex As Exception
            MessageBox.Show(Me, "Pad size diamter value is not a valid decimal value. Reset it then try again",
            "Bad input", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
        ' In loop_mode 1 the sign is flipped, so Oversize shrinks the outline instead of growing
        ' it.
        If loop_mode = 1 Then
            ovs = -ovs
        End If
        msk.Shapes.AddByShape(shp_in)  'add the shape of the arx to the mask
        ' In the Else branch msk is oversized in place on every pass, so the offsets add up: after
        ' the second pass the outline sits 2 × ovs from shp_in.
        For i = 1 To loop_qty - 1
            If nested_loops Then
                newvl = new_vl_list.Item(i - 1)
                newvl2 = New List(Of pt_loc)
                last_pt = newvl.Item(newvl.Count - 1)
                first_pt = newvl.Item(0)
                ' The wrap-around pair (last point to first point) is handled first. The pairs
                ' (0,1), (1,2) and so on follow, so a closed row of n points yields a new row of n
                ' points.
                nptloc = get_new_multiloop_point(last_pt, first_pt)
                newvl2.Add(nptloc)
                For z As Integer = 0 To newvl.Count - 2
                    last_pt = newvl.Item(z)
                    first_pt = newvl.Item(z + 1)
                    nptloc = get_new_multiloop_point(last_pt, first_pt)
                    newvl2.Add(nptloc)
                Next
                ' get_new_multiloop_point returns NaN when half a segment is longer than the txt_x
                ' radius. Any such point rejects the whole operation.
                If newvl2.Exists(Function(p) Double.IsNaN(p.x) Or Double.IsNaN(p.y)) Then
                    MessageBox.Show(Me, "Lengthwise Via Separation (x) is too small for the nested loops. Reset it then try again",
                    "Bad input", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If
                new_vl_list.Add(newvl2)
            Else
                ' In this branch the row index is not used. Each shape the oversize produces is
                ' appended as its own row, so one pass can add several rows.
                msk.Oversize(ovs, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                For Each shp In msk.Shapes
                    ptary = shp(EMaskEngineUnit.emeUnitCurrent)  'get the ptary directly from the shape...mask default unit
                    ' The shape's point array is read in the mask's current unit.
                    newvl = get_via_locs_from_ptary(ptary)
                    new_vl_list.Add(newvl)
                Next
            End If
        Next
        Dim p2 As pt_loc, t_via_locs As List(Of pt_loc)
        t_via_locs = New List(Of pt_loc)
        For Each newvl In new_vl_list
            For Each p2 In newvl
                t_via_locs.Add(p2)
            Next
        Next
        Return t_via_locs
    End Function

    ''' <summary>
    ''' Works directly on the caller's list. Each new loop is appended to via_locs, which is also
    ''' the returned value. In nested mode, the nearest-neighbour searches of later loops therefore
    ''' also see points added by earlier loops.
    ''' </summary>
    Function get_via_loc_loops(via_locs As List(Of pt_loc), shp_in As Shape) As List(Of pt_loc)
        'as new shape is atop of prev shape, new via locs are created based on a radius derived from pad size.
        'This func gets passed a list of points from the ptary of the smallest shape in the mask inside the arx
        'as parameter "via_locs".
        'get the outer most loop
        Dim shp As Shape, new_vl_list As List(Of pt_loc)
        Dim newvl As List(Of pt_loc), msk As Mask, loop_qty As Integer, ovs As Double, i As Integer, ptary As Object
        Dim adj_ovs As Double
        Dim p As pt_loc, p3 As pt_loc, op_pt, og_pt, np_pt As pt_loc, p2 As pt_loc, r As Double, s As pt_loc, l As line2, l1 As line2, l3 As line2, l4 As line2
        Dim v1 As vector2, v2 As vector2
        msk = mskeng.Masks.Add
        Try
            loop_qty = CInt(txt_loop_qty.Text)
        Catch ex As Exception
            MessageBox.Show(Me, "How many loops? value is not an integer value. Reset it then try again",
            "Bad input", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
        ' The override path also stores the parsed value in the form's loop_offset field, not just
        ' in ovs.
        If override_loop_offset Then
            Try
                loop_offset = CDbl(txt_loop_offset.Text)
            Catch ex As Exception
                MessageBox.Show(Me, "Loop offset value is not a valid decimal value. Reset it then try again",
                "Bad input", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
            ovs = loop_offset
        Else
            Try
                ovs = CDbl(txt_via_pad_diameter.Text)
            Catch ex As Exception
                MessageBox.Show(Me, "Pad size diamter value is not a valid decimal value. Reset it then try again",
                "Bad input", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End If
        If loop_mode = 1 Then
            ovs = -ovs
        End If
        If nested_loops Then
            ' Nested rows use only 0.866 of the offset, for both the mask oversize and the
            ' perpendicular distance below.
            ovs = ovs * 0.866
        End If
        msk.Shapes.AddByShape(shp_in)  'add the shape of the arx to the mask
        Debug.Print("There are " & msk.Shapes.Count & " shapes in the mask")
        Debug.Print("there are " & loop_qty & " loops to be made.")
        Dim r1 As Double
        Debug.Print("ovs is: " & ovs)
        For i = 1 To loop_qty - 1  'get all the outer shapes
            ' The oversize is applied to the same mask on every pass, so loop k lies k × ovs from
            ' the original shape.
            msk.Oversize(ovs, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            For Each shp In msk.Shapes
                ptary = shp(EMaskEngineUnit.emeUnitCurrent)    'get the ptary directly from the shape...mask default unit
                newvl = get_via_locs_from_ptary(ptary)
                ' Reset for each shape, so only points generated from that outline are added for
                ' it.
                new_vl_list = New List(Of pt_loc)
                Debug.Print("via_locs has " & via_locs.Count & "points in it, and newvl has " & newvl.Count & " points in it. ")
                If nested_loops Then
                    ' Each outline point p is used only to find the two nearest existing vias. The
                    ' new via is then placed relative to that pair, not at p.
                    For z As Integer = 0 To newvl.Count - 1
                        p = newvl.Item(z)
                        r1 = 100000000000.0#
                        Dim dist As Double
                        ' First scan: p3 becomes the existing via closest to p.
                        For Each p2 In via_locs
                            dist = public_items.get_distance_between_points(p, p2)
                            If dist < r1 Then
                                r1 = dist
                                r = dist
                                p3 = p2
                            End If
                        Next
                        r1 = 100000000000.0#
                        ' Second scan skips any point with p3's coordinates, so og_pt is the
                        ' next-closest distinct location. Duplicates of p3 cannot be chosen.
                        For Each p2 In via_locs
                            If p2.x <> p3.x Or p2.y <> p3.y Then
                                dist = public_items.get_distance_between_points(p, p2)
                                If dist < r1 Then
                                    r1 = dist
                                    og_pt = p2
                                End If
                            End If
                        Next
                        ' Builds the vectors p3→og_pt and p3→p, both moved to start at the origin.
                        ' If v2's angle is not greater than v1's, the two endpoints are swapped
                        ' and the test is repeated. This fixes the pair's direction so the
                        ' perpendicular offset below lands on p's side.
                        Do
                            l3 = New line2(p3.x, p3.y, og_pt.x, og_pt.y)
                            l3.set_angle()
                            l3.set_vector()
                            l4 = New line2(p3.x, p3.y, p.x, p.y)
                            l4.set_angle()
                            l4.set_vector()
                            l = New line2(l3.x1, l3.y1, l3.x2, l3.y2)
                            l.set_angle()
                            l.set_vector()
                            l.move(0, 0)
                            l1 = New line2(l4.x1, l4.y1, l4.x2, l4.y2)
                            l1.set_vector()
                            l1.set_angle()
                            l1.move(0, 0)
                            v1 = l.vect
                            v2 = l1.vect
                            If is_v2_angle_greater_than_v1_angle(v1, v2) Then Exit Do
                            s = New pt_loc
                            s.x = p3.x
                            s.y = p3.y
                            p3.x = og_pt.x
                            p3.y = og_pt.y
                            og_pt.x = s.x
                            og_pt.y = s.y
                        Loop
                        np_pt = New pt_loc
                        ' In the segment's own frame the new point sits above the midpoint of
                        ' p3→og_pt at |ovs|. For a 40-unit segment with ovs = 17.32, that is (20,
                        ' 17.32), which is then rotated by l3.ang and shifted to l3's start point.
                        np_pt.x = l.length / 2
                        np_pt.y = Math.Abs(ovs)
                        Dim ca As Double()
                        ca = public_items.get_rotated_coordinate(np_pt.x, np_pt.y, l3.ang)
                        Debug.Print("l1.ang: " & l3.ang)
                        np_pt = New pt_loc
                        np_pt.x = ca(0)
                        np_pt.y = ca(1)
                        np_pt.x += l3.x1
                        np_pt.y += l3.y1
                        new_vl_list.Add(np_pt)
                    Next
                End If
                ' Nested mode adds only the computed staggered points. Normal mode adds the
                ' oversized outline's own points.
                If nested_loops Then
                    For Each p In new_vl_list
                        via_locs.Add(p)
                    Next
                Else
                    'normal loops - just add the loop locations
                    For Each p In newvl
                        via_locs.Add(p)
                    Next
                End If
                Debug.Print("via_locs now has " & via_locs.Count & " points in it")
            Next
        Next
        get_via_loc_loops = via_locs
    End Function

    ''' <summary>
    ''' Finds the apex of an isosceles triangle over segment p1→p2 whose equal sides are the txt_x
    ''' value. In the segment's frame the apex is (ldiv2, d).
    ''' </summary>
    Function get_new_multiloop_point(p1 As pt_loc, p2 As pt_loc) As pt_loc
        Dim d As Double, rad_center As Double, ldiv2 As Double, ang As Double, l1 As line2, np_pt As pt_loc
        l1 = New line2(p1.x, p1.y, p2.x, p2.y)
        l1.set_angle()
        l1.set_vector()
        ldiv2 = l1.length / 2
        rad_center = CDbl(txt_x.Text)
        np_pt = New pt_loc
        np_pt.x = l1.length / 2
        ' Worked case: a segment of length 60 with txt_x = 50 gives ldiv2 = 30, ang = acos(0.6)
        ' and d = 30 × tan(ang) = 40. The point (30, 40) is 50 from both ends. If ldiv2 exceeds
        ' the radius, Acos returns NaN; the caller checks for this.
        ang = Math.Acos(ldiv2 / rad_center)
        d = ldiv2 * Math.Tan(ang)
        Dim ca As Double()
        ' loop_mode 1 puts the apex on the other side of the segment.
        If loop_mode = 1 Then d = -d
        ' The local (ldiv2, d) is rotated by the segment angle and then offset by the segment
        ' start, giving a board coordinate.
        ca = public_items.get_rotated_coordinate(ldiv2, d, l1.ang)
        np_pt = New pt_loc
        np_pt.x = ca(0)
        np_pt.y = ca(1)
        np_pt.x += l1.x1
        np_pt.y += l1.y1
        Return np_pt
    End Function

    ''' <summary>
    ''' For each selected trace's net, merges that net's traces, pads and conductive areas on the
    ''' trace's layer, grows the merged copper by plane_obstruct_gap, and places a plane obstruct
    ''' over each resulting shape.
    ''' </summary>
    Sub add_plane_obstruct_to_trace()
        Dim sh1 As MGCPCB.ConductorLayerGfx
        Dim shp As Shape
        lbl_status.Text = "Adding plane obstruct to traces . . ."
        ' Lets the status label repaint before the long run.
        Application.DoEvents()
        'Delete all the masks
        mskeng.Masks.Delete()
        'Main routine
        mskeng.CurrentUnit = EMaskEngineUnit.emeUnitMils
        Dim ots As MGCPCB.Traces
        ots = doc.Traces(MGCPCB.EPcbSelectionType.epcbSelectSelected)
        If ots.Count = 0 Then
            MsgBox("You need to select at least 1 trace first.")
        Else
            ' Called before plane_obstruct_gap is read.
            do_units_conversion()
            Dim ovs As Double
            ovs = plane_obstruct_gap
            Debug.Print("ovs is " & ovs)
            Dim j As Integer
            Dim p As Object
            Dim net As MGCPCB.Net
            Dim traces As MGCPCB.Traces
            Dim tr As MGCPCB.Trace
            Dim layno As Integer
            Dim pad As MGCPCB.Pad
            Dim pads As MGCPCB.Pads
            Dim pin As MGCPCB.Pin
            Dim pins As MGCPCB.Pins
            Dim ot As MGCPCB.Trace
            Dim geom As MGCPCB.Geometry
            Dim geoms As MGCPCB.Geometries
            Dim arx As MGCPCB.ConductiveAreas
            Dim ar As MGCPCB.ConductiveArea
            Dim userlayer As MGCPCB.UserLayer
            Dim ots1 As New System.Collections.ArrayList
            ots1.Clear()
            For Each ot In ots
                layno = ot.Layer
                net = ot.Net
                ' Nets are handled once, by name. The layer comes from the first selected trace of
                ' that net, so further selected traces of the same net on other layers are
                ' skipped.
                If ots1.Contains(net.Name) = True Then
                Else
                    ots1.Add(net.Name)  'this prevents the multiple obs of traces where the net names appear multiple times in the select traces list
                    'that results in extra GND copper on some DxP pads.
                    'Remove all shapes from the mask
                    msk = Nothing
                    ' msk and shps are form-level fields, so a fresh mask per net keeps shapes
                    ' from earlier nets out of this one.
                    msk = mskeng.Masks.Add
                    shps = msk.Shapes
                    shps.Delete()
                    'Merge the traces of the net on same layer with trace selected
                    traces = net.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)
                    ' Traces are added as paths with their own line width, so the mask holds their
                    ' actual copper outline.
                    For Each tr In traces
                        If tr.Layer <> layno Then GoTo nexttrace
                        geom = tr.Geometry
                        p = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
                        Dim width As Double
                        width = geom.LineWidth(MGCPCB.EPcbUnit.epcbUnitCurrent)
                        ' The point array's second dimension indexes the points, so UBound + 1 is
                        ' the point count.
                        j = UBound(p, 2) + 1
                        shps.AddByPath(j, p, width, True)   'this adds traces to the shape
nexttrace:          Next
                    'Draw the pins
                    pins = net.Pins(MGCPCB.EPcbSelectionType.epcbSelectAll)
                    For Each pin In pins
                        ' InStr returning 1 means the reference designator starts with "ATP". Pins
                        ' of such components add no pads.
                        If InStr(pin.Component.RefDes, "ATP") = 1 Then
                            GoTo nextpin
                        End If
                        pads = pin.Pads
                        For Each pad In pads
                            If pad.Layer <> layno Then
                                GoTo nextpad
                            Else
                                'A pad can have several geometries for one pin; each of them is added to the shapes.
                                geoms = pad.Geometries
                                For Each geom In geoms
                                    p = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
                                    j = UBound(p, 2) + 1
                                    shps.AddByPointsArray(j, p)
                                Next
                            End If
nextpad:                Next
nextpin:            Next
                    'Draw the conductor areas
                    arx = net.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectAll)
                    For Each ar In arx
                        If ar.Layer <> layno Then GoTo nextar
                        geom = ar.Geometry
                        p = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
                        j = UBound(p, 2) + 1
                        shps.AddByPointsArray(j, p)
nextar:             Next
                    ' ORing the mask with itself merges overlapping trace, pad and area shapes
                    ' into single outlines.
                    msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)
                    ' The merged copper is grown by the gap, so each obstruct extends
                    ' plane_obstruct_gap beyond the net's copper.
                    msk.Oversize(ovs, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                    ' The ARX_HOT_NET_DATA user layer, if present, is cleared. This happens inside
                    ' the per-net loop, so it repeats for every net handled.
                    For Each userlayer In doc.UserLayers
                        If userlayer.Name = "ARX_HOT_NET_DATA" Then
                            clear_user_layer(userlayer.Name, doc)
                            Exit For
                        End If
                    Next
                    Dim i1 As Integer
                    For Each shp In msk.Shapes
                        p = shp(EMaskEngineUnit.emeUnitCurrent)
                        j = UBound(p, 2) + 1
                        ' Each grown shape becomes a plane obstruct with zero width, on the net's
                        ' layer.
                        sh1 = doc.PutObstruct(layno, 0#, j, p, MGCPCB.EPcbObstructType.epcbObstructPlane, False, Nothing, MGCPCB.EPcbUnit.epcbUnitCurrent)
                    Next
                End If
            Next
        End If
        lbl_status.Text = "Done adding plane obstruct to traces."
        Application.DoEvents()
        'Clean up the mess
        msk = Nothing
        tmsk = Nothing
        shp = Nothing
        shps = Nothing
        tshps = Nothing
        ' The mask engine unit was forced to mils at the start and is returned to the document's
        ' unit here.
        mskeng.CurrentUnit = doc.CurrentUnit
    End Sub
End Class
