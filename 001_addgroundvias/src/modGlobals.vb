Imports System.Threading
Imports System.Text
Imports System.Timers
Imports Timer = System.Timers.Timer
Imports MGCPCB
Imports MASKENGINEAUTOMATIONCONTROLLERLib


Module public_items
    Public go_ctr As Integer
    Public trd As Threading.Thread
    Public resize As Integer
    Public clear As Integer
    Public populate As Integer
    Public old_diff As Double
    Public spans As New Dictionary(Of String, span)
    Public span_start As Integer
    Public span_end As Integer
    Public active_layer As Integer
    Public quit As Boolean
    Public sort_by As Integer
    Public maxl As Double
    Public minl As Double
    Public via_padstacks As New Dictionary(Of String, Padstack)
    Public long_net As MGCPCB.Net
    Public short_net As MGCPCB.Net
    Public pg As Integer
    Public vals As New ArrayList
    Public rsz As Integer
    Public nets_list As New ArrayList
    Public ex_pos_y As Double
    Public mouse_down As Boolean

    Public kill_loop As Boolean
    Public load_complete As Boolean
    Public status_value As String
    Public run_mode As Integer
    Public drc_mode As Boolean
    Public mode As Integer
    ''' <summary>
    ''' The layout is three rows (x, y and a third per-point value) by one column per trace point.
    ''' </summary>
    Public trace_ptary(,) As Object
    Public trace_to_modify As MGCPCB.Trace
    Public st As pt_loc
    Public sd As pt_loc
    Public seg_angle As Double
    ''' <summary>
    ''' This holds just the two end points of the selected segment, laid out like trace_ptary.
    ''' </summary>
    Public seg_ptary(,) As Object
    Public layer As Integer
    Public net As MGCPCB.Net
    ''' <summary>
    ''' The value is 1 or -1 and multiplies the peak heights.
    ''' </summary>
    Public offset_dir As Integer
    Public offset As Double
    Public plateau_dist As Double
    Public diff As Double
    Public setup As SetupParameter
    Public unit_name As String
    Public via_drill_diameter As Double
    Public via_pad_diameter As Double
    Public gap As Double
    Public trace_width As Double
    Public trace_length As Double
    Public fifth_wavelength As Double
    Public plane_obstruct_gap As Double
    Public via_spacing_long As Double
    Public via_spacing_wide As Double
    Public do_shape_loop As Boolean
    Public fill_shape_with_vias As Boolean
    Public stagger_vias As Boolean
    Public loop_mode As Integer
    Public diff_pair_nets As Boolean
    Public add_property_to_vias As Boolean
    Public current_via_property As String
    Public via_properties As List(Of String)
    Public design_path As String
    Public config_path As String
    Public via_props_path As String
    Public try_all_spans As Boolean
    Public max_density As Boolean
    Public multiple_loops As Boolean
    Public nested_loops As Boolean
    Public override_loop_offset As Boolean
    Public loop_qty As Integer
    Public loop_qty_old As Integer
    Public loop_offset As Double
    Public loop_offset_old As Double
    Public include_pads As Boolean

    Function get_angle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim dx, dy As Double
        Dim quadrant As Integer
        Dim angle As Double


        dx = x2 - x1
        dy = y2 - y1

        ' Axis-aligned directions are handled exactly, so Atan is never divided by a zero dx.
        If dx = 0 And dy > 0 Then
            angle = 90
        ElseIf dx = 0 And dy < 0 Then
            angle = 270
        ElseIf dx > 0 And dy = 0 Then
            angle = 0
        ElseIf dx < 0 And dy = 0 Then
            angle = 180
        Else

            quadrant = 0
            If dx > 0 And dy > 0 Then
                quadrant = 1
            ElseIf dx < 0 And dy > 0 Then
                quadrant = 2
            ElseIf dx < 0 And dy < 0 Then
                quadrant = 3
            ElseIf dx > 0 And dy < 0 Then
                quadrant = 4
            End If
            ' Identical points land here, and after the message the angle stays 0.
            If quadrant = 0 Then
                MsgBox("something is wrong")
            End If

            ' The result is in degrees, counterclockwise from +x, in the range 0 to 360. From
            ' (0,0) to (-1,1) is quadrant 2, giving 180 - 45 = 135.
            Select Case quadrant
                Case 1
                    angle = Math.Atan((y2 - y1) / (x2 - x1)) * (180 / Math.PI)
                Case 2
                    angle = 180 - (Math.Atan((y2 - y1) / (x1 - x2)) * (180 / Math.PI))
                Case 3
                    angle = 180 + (Math.Atan((y1 - y2) / (x1 - x2)) * (180 / Math.PI))
                Case 4
                    angle = 360 - (Math.Atan((y1 - y2) / (x2 - x1)) * (180 / Math.PI))
            End Select
        End If

        Return angle

    End Function
    Function get_segment_angle() As Double
        'get angle of the trace segment
        Dim tx1, tx2, ty1, ty2 As Double
        Dim s_angle As Double
        Dim v(,) As Object

        v = seg_ptary

        tx1 = v(0, 0)
        ty1 = v(1, 0)
        tx2 = v(0, 1)
        ty2 = v(1, 1)

        ' Rounding to 5 places keeps equal directions comparing equal when offset_dir is worked
        ' out.
        s_angle = Math.Round(get_angle(tx1, ty1, tx2, ty2), 5)

        Return s_angle
    End Function


    Sub order_trace_ptary()

        Dim v2(,) As Object, v As Object(,)
        Dim p1 As New pt_loc, p2 As New pt_loc, p_temp As New pt_loc

        p1.x = (seg_ptary(0, 0))
        p1.y = (seg_ptary(1, 0))
        p2.x = (seg_ptary(0, 1))
        p2.y = (seg_ptary(1, 1))

        Dim d1, d2 As Double
        d1 = get_distance_between_points(p1, st)
        d2 = get_distance_between_points(p2, st)

        ' The segment's first point must be the end nearer the clicked point st. The rebuilt array
        ' sets the third row to 0.
        If d2 < d1 Then
            p_temp = p1
            p1 = p2
            p2 = p_temp
            ReDim v2(2, 1)
            v2(0, 0) = p1.x
            v2(1, 0) = p1.y
            v2(2, 0) = 0
            v2(0, 1) = p2.x
            v2(1, 1) = p2.y
            v2(2, 1) = 0
            seg_ptary = v2
        End If

        p1.x = seg_ptary(0, 0)
        p1.y = seg_ptary(1, 0)
        p2.x = seg_ptary(0, 1)
        p2.y = seg_ptary(1, 1)


        'confirm the orientation of the trace (i.e. did the user draw it from start to stop or stop to start)
        Dim ordered As Integer
        Debug.Print("there are " & UBound(trace_ptary, 2) + 1 & " points in trace_ptary")
        ReDim v(2, UBound(trace_ptary, 2))
        For idx = 0 To UBound(trace_ptary, 2)
            v(0, idx) = trace_ptary(0, idx)
            v(1, idx) = trace_ptary(1, idx)
            v(2, idx) = trace_ptary(2, idx)
        Next
        ' The trace runs in the segment's direction when the point after p1 is p2, and in the
        ' opposite direction when the point before p1 is p2.
        For idx = 0 To UBound(v, 2) - 1
            If v(0, idx) = p1.x And v(1, idx) = p1.y Then
                If idx = 0 Then
                    ordered = 1
                    Continue For
                ElseIf UBound(v, 2) = 1 Then
                    ordered = 0
                    Exit For
                ElseIf v(0, idx + 1) = p2.x And v(1, idx + 1) = p2.y Then
                    ordered = 1
                ElseIf v(0, idx - 1) = p2.x And v(1, idx - 1) = p2.y Then
                    ordered = 0
                End If
            End If
        Next

        ' ordered starts at 0, so a trace in which the segment's first point is never found is
        ' also reversed. The third row is negated along with the reversal, so a value tied to
        ' travel direction keeps its meaning.
        If ordered = 0 Then
            Debug.Print("swapping the trace coordinate order")
            Dim idx2 = 0
            For idx = UBound(v, 2) To 0 Step -1
                trace_ptary(0, idx2) = v(0, idx)
                trace_ptary(1, idx2) = v(1, idx)
                trace_ptary(2, idx2) = v(2, idx) * -1
                idx2 += 1
            Next
        End If

    End Sub


    Function get_distance_between_points(ByVal p1 As pt_loc, ByVal p2 As pt_loc) As Double
        Dim dx = Math.Abs(p2.x - p1.x)
        Dim dy = Math.Abs(p2.y - p1.y)
        Dim dist = (dx ^ 2 + dy ^ 2) ^ 0.5
        Return dist
    End Function


    Function get_start_point_on_segment() As pt_loc
        'first, create a new coordinate system that has the origin located at 
        'the start of the segment with the x axis parallel to the segment.
        'Then, compute the coordinate on the segment of the selected starting point
        'in the new coordinate system.
        'Then translate the new point back into the original xy coordinate system


        'so, x and y are the coordinates of the starting point in the new xy coordinate
        'system where the origin is at the start of the segment and the x axis is 
        'parallel to the segment
        Dim xy As New pt_loc
        Dim p0 As New pt_loc

        p0.x = (seg_ptary(0, 0))
        p0.y = (seg_ptary(1, 0))


        Dim f As Double = get_angle(p0.x, p0.y, st.x, st.y)

        'a is the angle formed by 1)the segment and 2) the line going from the start of the segment to the clicked point
        Dim a As Double = Math.Abs(f - seg_angle)
        If a > 180 Then
            a = 360 - a
        End If

        Dim h2 As Double = get_distance_between_points(p0, st)

        a = a * Math.PI / 180
        'x is the x coordinate of the clicked point relative to the start of the segment
        Dim x = h2 * Math.Cos(a)

        Dim newpoint_array() As Double

        newpoint_array = get_rotated_coordinate(x, 0, seg_angle)

        'get the x and y location of the points being inserted
        xy = New pt_loc
        xy.x = newpoint_array(0) + p0.x
        xy.y = newpoint_array(1) + p0.y

        get_start_point_on_segment = xy

    End Function

    Sub get_offset_direction()
        'version 1.1.3 12/09/2021
        'this sub is supposed to get the offset direction relative to the segment.
        'if the mouse is moved from the original start of drag location on the segment,
        'the actual offset start location of GalvaRa will change.  The direction of
        'the offset is not guaranteed to be correct if GalvaRa offsets the opposite
        'direction than what the user expects.

        Dim xy As New pt_loc
        Dim p0 As New pt_loc

        'for a close up image of the area described by the code in the sub below,
        'go to this web site https://www.geogebra.org/graphing
        'click on 3D Graphing and on the view menu, click on Description and Algebra
        'also cick on Grid and Axes.
        p0.x = (seg_ptary(0, 0))
        p0.y = (seg_ptary(1, 0))

        Dim f As Double = get_angle(p0.x, p0.y, sd.x, sd.y)

        ' a falls between -180 and 360. Negative or above 180 puts sd on the clockwise side (-1),
        ' anything else on the counterclockwise side (1). Exactly 0 or 180 leaves offset_dir at
        ' its previous value.
        Dim a As Double = f - seg_angle
        If a < -180 Then
            a += 360
        End If

        Select Case a
            Case Is < 0
                offset_dir = -1
            Case Is > 180
                offset_dir = -1
            Case 180 'same direction but should never happen
                Exit Sub
            Case 0
                Exit Sub
            Case Else
                offset_dir = 1
        End Select

    End Sub

    Sub compute_new_segment_pointsarray()
        'version 1.1.3.  12/12/2021

        'computes the points of a new trace that has the ground via loop added

        'determine what the peak goin to look like with respect to the peak_xy_plane.
        'The origin of the peak_xy_plane will be located at the midway point between
        'the two points that form the base of the peak.
        'the y axis will be located 90 degrees and pass thru the apex of the peak.

        Dim xtra As Double
        Dim pks As Integer
        Dim remnant As Double
        Dim vertex_ary As New ArrayList
        Dim vertex_ary_y As New ArrayList
        Dim final_vertex_ary As New ArrayList

        Dim vy, vx As Double 'these are the x and y coordinates of the new segment relative to the old segment
        Dim new_seg_pt0 As New pt_loc
        Dim new_seg_pt1 As New pt_loc

        ' Each peak rises and falls at 45 degrees, each leg advancing offset along the segment, so
        ' one peak adds 2*offset*(sqrt2 - 1) of length. With offset 10 that is 28.284 - 20 =
        ' 8.284.
        xtra = (((offset * 2) / 0.7071067811865476) - offset * 2)
        Debug.Print("length_diff is: " & xtra)
        Debug.Print("diff is: " & diff)

        ' pks counts the whole peaks needed to add diff, and remnant is the leftover fraction of a
        ' peak. With diff 30 and xtra 8.284, pks is 3 and remnant is about 0.621.
        pks = Int(diff / xtra)
        remnant = diff / xtra - Int(diff / xtra)

        Debug.Print("peaks is: " & pks & vbTab & "peak_fraction is: " & remnant)

        new_seg_pt0.x = (seg_ptary(0, 0))
        new_seg_pt0.y = (seg_ptary(1, 0))
        new_seg_pt1.x = (seg_ptary(0, 1))
        new_seg_pt1.y = (seg_ptary(1, 1))
        Dim new_segment_length As Double = get_distance_between_points(st, new_seg_pt1)

        Dim x = pks * offset * 2 + (pks * plateau_dist * 2) + ((2 * remnant * offset)) + (plateau_dist)
        ' Peaks are dropped one at a time until the estimated footprint fits the segment length.
        ' If not even zero peaks fit, the message is shown and the trace is left unchanged.
        Do While x > new_segment_length And pks > 0
            pks -= 1
            x = pks * offset * 2 + (pks * plateau_dist * 2) + ((2 * remnant * offset)) + (plateau_dist)
        Loop
        If pks = 0 And x > new_segment_length Then
            Dim idx2 As String = "That segment is not long enough to add all the squiggles. Try another."
            MsgBox(idx2)
            Exit Sub
        End If

        vx = 0 : vy = 0 'these are the x and y coordinates of the new segment relative to the old segment
        vertex_ary.Add(vx) : vertex_ary_y.Add(vy)
        Dim p As Integer
        For p = 0 To pks - 1
            vx = vx + offset
            vy = offset
            vertex_ary.Add(vx) : vertex_ary_y.Add(vy)

            vx = vx + plateau_dist
            vertex_ary.Add(vx) : vertex_ary_y.Add(vy)

            vx = vx + offset
            vy = 0
            vertex_ary.Add(vx) : vertex_ary_y.Add(vy)

            vx = vx + plateau_dist
            vertex_ary.Add(vx) : vertex_ary_y.Add(vy)

        Next
        ' The partial peak rises only remnant*offset at 45 degrees, so it supplies the leftover
        ' fraction of one peak's extra length.
        vx = vx + remnant * offset
        vy = vy + remnant * offset
        vertex_ary.Add(vx) : vertex_ary_y.Add(vy)
        vx = vx + plateau_dist
        vertex_ary.Add(vx) : vertex_ary_y.Add(vy)

        vx = vx + remnant * offset
        vy = 0
        vertex_ary.Add(vx) : vertex_ary_y.Add(vy)
        Dim q As Integer
        ' offset_dir of 1 or -1 picks the side of the segment the peaks point toward.
        For q = 0 To vertex_ary_y.Count - 1
            vertex_ary_y(q) = vertex_ary_y(q) * offset_dir
        Next

        'now that the new vertex xy coordinates are defined, rotate them back to the orientation that they
        'were in when they were originally defined via the coordinate dialog.
        Dim newpoint_array() As Double
        Dim idx As Integer
        For idx = 0 To vertex_ary.Count - 1
            newpoint_array = get_rotated_coordinate(vertex_ary(idx), vertex_ary_y(idx), seg_angle)
            vertex_ary(idx) = newpoint_array(0)
            vertex_ary_y(idx) = newpoint_array(1)
        Next

        'now translate the rotated vertix arrays to the starting coordinates of the selected segment on the trace
        For idx = 0 To vertex_ary.Count - 1
            ' The vertices are anchored at st, the clicked start point, not at the segment's first
            ' point.
            vertex_ary(idx) += st.x
            vertex_ary_y(idx) += st.y
        Next

        '=====================================================================================================================

        ''in this section, insert the new points into the pointsarray and resize the pointsarray
        final_vertex_ary.Clear()

        Dim trace_upper_bound As Integer = UBound(trace_ptary, 2)

        For idx = 0 To trace_upper_bound
            Dim ary(2) As Double
            ary(0) = trace_ptary(0, idx)
            ary(1) = trace_ptary(1, idx)
            ary(2) = trace_ptary(2, idx)
            final_vertex_ary.Add(ary)
            ' New vertices go right after the trace point that exactly matches the segment start.
            ' A trace with no exact match gets no vertices, and a trace with two matches gets them
            ' twice.
            If ary(0) = new_seg_pt0.x And ary(1) = new_seg_pt0.y Then 'this starts with the subsegment between to new points
                For seg_idx = 0 To vertex_ary.Count - 1 ' this is number of points to add to the trace for a single offset
                    Dim ary2(2) As Double
                    ary2(0) = vertex_ary(seg_idx)
                    ary2(1) = vertex_ary_y(seg_idx)
                    ary2(2) = 0
                    final_vertex_ary.Add(ary2)
                Next
            End If
        Next
        '=====================================================================================================================


        'transfer the data from the  vertex_array back into the original pointsarray
        ReDim trace_ptary(2, final_vertex_ary.Count - 1)
        For idx = 0 To final_vertex_ary.Count - 1
            newpoint_array = final_vertex_ary(idx)
            trace_ptary(0, idx) = newpoint_array(0)
            trace_ptary(1, idx) = newpoint_array(1)
            trace_ptary(2, idx) = newpoint_array(2)

        Next
        For idx = 0 To UBound(trace_ptary, 2)
        Next


        ' The old trace is deleted and the rebuilt one put back inside one transaction with DRC
        ' off. If the transaction does not start, the design is not touched.
        If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) = True Then
            trace_to_modify.Delete()
            doc.PutTrace(layer, net, trace_width, UBound(trace_ptary, 2) + 1, trace_ptary)
            doc.TransactionEnd(True)
        End If

    End Sub

    Sub draw_trace_line(ByVal ptary As Object)
        'version 1.1.3 12/16/2021

        Dim ulyr As UserLayer
        Dim ptary_upperbound As Integer
        Dim lo As LayerObject

        ulyr = doc.UserLayers("a11")

        lo = app.Utility.NewLayerObject
        lo.UserLayer = ulyr

        Dim ulgfx As UserLayerGfx
        ptary_upperbound = UBound(ptary, 2)
        For idx2 As Integer = 0 To ptary_upperbound
        Next
        ulgfx = doc.PutUserLayerGfx(ulyr, 0, UBound(ptary, 2) + 1, ptary)
        Debug.Print("draw_trace_line complete")
    End Sub
    Sub clear_user_layer(ByVal userlayername As String, ByVal doc As MGCPCB.Document)
        'used to delete all graphic objects tagged with the UserLayerName in user_layer_name
        Dim ulgfxs As UserLayerGfxs
        Dim ultxts As UserLayerTexts

        ulgfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, userlayername, True)
        ultxts = doc.UserLayerTexts(EPcbSelectionType.epcbSelectAll, userlayername, True)

        ' Both deletions are made in one transaction and committed together.
        doc.TransactionStart(EPcbDRCMode.epcbDRCModeDRC)

        ulgfxs.Delete()
        ultxts.Delete()

        doc.TransactionEnd(True)
    End Sub
    Sub draw_pointsarray(ByVal ptary As Object)

        Dim ulyr As UserLayer
        Dim ptary_upperbound As Integer

        ulyr = doc.FindUserLayer("ARX_SANDBOX")
        ' This keeps calling CreateUserLayer until the layer can be found.
        Do While ulyr Is Nothing
            CreateUserLayer("ARX_SANDBOX")
            ulyr = doc.FindUserLayer("ARX_SANDBOX")
        Loop

        Dim ulgfx As UserLayerGfx
        ' The count passed is the number of columns, UBound plus 1.
        ptary_upperbound = UBound(ptary, 2) + 1
        ulgfx = doc.PutUserLayerGfx(ulyr, 0, ptary_upperbound, ptary)


    End Sub
    Sub draw_circle_at_pt(ByVal pt As pt_loc)

        Dim ulyr As UserLayer
        Dim ulgfx As UserLayerGfx
        ulyr = doc.UserLayers("a11")

        Dim lo As LayerObject

        lo = app.Utility.NewLayerObject
        lo.UserLayer = ulyr


        ' The radius of 10 is in the document's current units.
        Dim crcl_ary(,) As Object = app.Utility.CreateCircleXYR(pt.x, pt.y, 10)
        For idx = 0 To UBound(crcl_ary, 2)
            Debug.Print("circle x " & crcl_ary(0, idx) & vbTab & "circle y" & crcl_ary(1, idx))
        Next
        ulgfx = doc.PutUserLayerGfx(ulyr, 0, UBound(crcl_ary, 2) + 1, crcl_ary)

        Debug.Print("in draw_circle")


    End Sub
    ''' <summary>
    ''' Makes the user layer when the design lacks it, or clears its graphics and texts when it has
    ''' it, and turns its display on.
    ''' </summary>
    Sub CreateUserLayer(ByVal UserLayerName As String)
        Dim ulayer As MGCPCB.UserLayer
        ulayer = doc.FindUserLayer(UserLayerName)
        If ulayer Is Nothing Then
            ulayer = doc.SetupParameter.PutUserLayer(UserLayerName)
        Else
            clear_user_layer(UserLayerName, doc)
        End If
        doc.ActiveView.DisplayControl.UserLayer(UserLayerName) = True
    End Sub
    Function verify_numeric_input(ByVal c As Control) As Object

        ' A lone "." is accepted so that typing a decimal number starting with the point is not
        ' rejected. An empty box is rejected.
        If c.Text = "." Then
            Return True
        ElseIf c.Text = "" Then
            Return False
        ElseIf Not IsNumeric(c.Text) Then
            Return False
        Else
            Return True
        End If
    End Function
    Function get_rotated_coordinate(x As Double, y As Double, r As Double) As Double()
        'x and y are coordinates that you intend to rotate counterclockwise about the origin
        'r is the angle about which you are rotating the coordinates counterclockwise
        'rotate the coordinates of the offset about the origin
        Dim rotated_coordinate(1) As Double

        ' Counterclockwise rotation in degrees. Rotating (1,0) by 90 gives about (0,1).
        Dim rad As Double = r * Math.PI / 180
        Dim xout = x * Math.Cos(rad) - y * Math.Sin(rad)
        Dim yout = x * Math.Sin(rad) + y * Math.Cos(rad)

        rotated_coordinate = {xout, yout}

        Return rotated_coordinate
    End Function

    Function parse_drill_from_via_name(ByVal name As String) As Double
        'version 1.3 creation date unknown
        Dim dia As Double

        Dim s As New System.Text.StringBuilder
        Dim ctr As Integer = name.Length - 1

        ' The drill is the last run of digits in the name, so "V_18_8" gives 8. A decimal point
        ' ends the run. The name must contain a digit and must not start with that final run, or
        ' indexing goes below zero.
        Do Until Char.IsDigit(name(ctr)) = True
            ctr -= 1
        Loop
        Dim ulim As Integer = ctr
        ctr -= 1
        'capture the digits that may or not be before the first non-digit before the start of the sequence of digits representing the drill
        Do While Char.IsDigit(name(ctr))
            ctr -= 1
        Loop

        Dim llim As Integer = ctr + 1
        s.Length = 0
        For idx As Integer = llim To ulim
            s.Append(name(idx))
        Next
        dia = CDbl(s.ToString())
        Return dia

    End Function

    Public Function is_v2_angle_greater_than_v1_angle(ByVal v1 As vector2, ByVal v2 As vector2) As Boolean
        'This function calculates the angle of v2 relative to v1 when both v1 and v2 start at the origin
        ' main idea is that the counterclockwise angle has sign = positive and clockwise is negative

        Dim dot_product = v1.x * v2.x + v1.y * v2.y
        Dim cross_product = v1.x * v2.y - v1.y * v2.x  'z component of cross product of v1 & v2
        Dim angle = Math.Atan2(cross_product, dot_product)
        ' The sign of Atan2 follows the cross product. Counterclockwise from v1 by less than 180
        ' degrees gives True, and the same direction gives False.
        If angle > 0 Then
            Return True
        Else
            Return False
        End If

    End Function


    Function get_duration_string(ByVal ts As TimeSpan) As String
        ' Format the TimeSpan value. 

        Dim dur_str As String
        ' Only the minutes, seconds and milliseconds components are used, so hours and days never
        ' appear. 1:05.042 becomes "1 minutes, 5.042 seconds.", 0.250 s becomes ".250 seconds."
        ' and zero becomes " seconds.".
        If ts.Minutes > 0 Then
            dur_str = ts.Minutes & " minutes, "
        End If


        If ts.Seconds > 0 Then
            dur_str &= ts.Seconds
        End If


        If ts.Milliseconds > 0 Then
            dur_str &= "." & Format(ts.Milliseconds, "000")
        End If

        dur_str &= " seconds."
        Return dur_str

    End Function

End Module

Public Class Timer1

    Private Shared aTimer As System.Timers.Timer

    Public Shared Sub Start()
        ' AutoReset defaults to True, so Elapsed fires every 100 ms on a thread-pool thread, not
        ' on the form's thread.
        aTimer = New System.Timers.Timer(100)

        AddHandler aTimer.Elapsed, New ElapsedEventHandler(AddressOf OnTimedEvent)

        aTimer.Interval = 100

        aTimer.Enabled = True

        System.Diagnostics.Debug.Print("Timer1 has started with an interval of " + aTimer.Interval.ToString)

    End Sub

    Private Shared Sub OnTimedEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)
    End Sub
End Class
