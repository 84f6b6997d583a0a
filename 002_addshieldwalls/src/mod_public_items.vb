Imports MGCPCB


Public Module mod_public_items
    Public StartLayer As Integer
    Public end_lyr As Integer
    Public info_text As String
    Public old_info_text As String
    Public mskeng As MASKENGINEAUTOMATIONCONTROLLERLib.MaskEngine
    Public Mask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public mskout As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public TempMask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public Shapes As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes
    Public shpsout As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes
    Public TempShapes As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes
    Public Shape As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
    Public TempShape As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
    Public contour_mask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public pad_hug_coefficient As Integer
    Public corner_mode As Integer
    Public contour_mode As Integer
    Public wall_thickness As Double
    Public wall_thickness_ext As Double
    Public smoothing_factor As Integer
    Public screw_mount_boss_diameter As Double
    Public bend_radius As Double
    Public gate_opening As Double
    Public overall_gate_length As Double
    Public gate_proximity_factor As Double
    Public route_border_offset As Double
    Public cutout_clearance As Double
    Public route_border_offset_save As Double
    Public cutout_clearance_save As Double
    Public route_clearance As Double
    Public mousehole_clearance As Double
    Public soldermask_clearance As Double
    Public bo_sm_clearance As Boolean
    Public pick_distance As Double
    Public hole As MGCPCB.Hole
    Public hole_size As Double
    Public hole_name As String
    Public shield_mode As Integer
    Public shield_side As Integer
    Public trace_removal As Boolean
    Public via_removal As Boolean
    Public rf_walls_output_userlayer As String
    Public rf_walls_external_walls_source_userlayer As String
    Public rf_walls_internal_walls_source_userlayer As String
    Public rf_walls_clear_userlayer As String
    Public rf_walls_clear_userlayer_1 As String
    Public rf_walls_clear_userlayer_2 As String
    Public status As String
    Public unit As Integer
    Public gfxs As MGCPCB.UserLayerGfxs

    Public min_dist As Double = 0.63 'default in mils
    '' the default minimum distance allowed between points when converting from arc to point string, arbitrary		

    Public net_class_to_shield_clearance_overrides As New System.Collections.Generic.Dictionary(Of String, Double)
    '' stores fixed clearances that will be used based on net class name
    '' key = net class name, value = fixed clearance

    Public Function get_plane_object_for_clearance(ByVal net_name As String, ByVal layer As Integer)
        'return the first plane shape on layer whose net name matches net_name
        '' ***** IMPORTANT NOTE: Because of the way this function is called during the process_process_custom_wall_draw() routine,
        'this function may not work as expected.  Most of the time it probably works fine.
        'However, I have noticed that in some cases, the function returns a plane object having a net name, the same as a non-gnd net passed to the function.
        'I'm not sure why, nor have I had the opportunity to investigate.
        'This appears not to be a problem in other modules, such as update_shield_clearances... perhaps those are called outside of a drawing function?
        Dim po As Object = Nothing
        Dim pss As MGCPCB.PlaneShapes
        Dim ps As MGCPCB.PlaneShape

        ' Only the first match is returned; Nothing is returned when no plane shape on layer
        ' carries net_name.
        pss = doc.PlaneShapes(MGCPCB.EPcbSelectionType.epcbSelectAll, layer)
        For Each ps In pss
            If ps.Net.Name = net_name Then
                po = ps
                Exit For
            End If
        Next

        Return po
    End Function
    ''' <summary>
    ''' Prints each column of a 3-row point array as x, y and z separated by tabs.
    ''' </summary>
    Public Sub print_ptary(ByVal ptary)
        Dim pt As Integer
        For pt = 0 To UBound(ptary, 2)
            Debug.Print(ptary(0, pt) & vbTab & ptary(1, pt) & vbTab & ptary(2, pt))
        Next pt
    End Sub
    ''' <summary>
    ''' A zero in either argument counts as the same sign, since the product is then 0.
    ''' </summary>
    Public Function same_sign(ByVal a As Double, b As Double) As Boolean
        same_sign = False
        If a * b >= 0 Then
            same_sign = True
        End If
    End Function
    ''' <summary>
    ''' Drops arcs and lines shorter than min_dist from a 3-row point array and returns a rebuilt
    ''' array. Row 0 is x, row 1 is y, and row 2 is 0 for a vertex or the signed radius at an arc
    ''' center. The parameter is passed by value, so the caller must use the returned array.
    ''' </summary>
    Public Function check_pointsarray(ptary)
        Dim pt As Integer
        Dim pt1(2), pt2(2), x1, y1, x2, y2, x3, y3 As Double
        Dim al As New ArrayList
        Dim pt_obj As Point3D
        Dim pt2_obj As Point2D
        Dim arclength, linelength As Double
        Dim width, xy_distance As Double
        Dim ns, ind As Integer
        Dim last_sign As Boolean
        Dim r As Integer = UBound(ptary, 2)
        For pt = 0 To UBound(ptary, 2)
            x1 = ptary(0, pt)
            y1 = ptary(1, pt)
            width = ptary(2, pt)
            pt_obj = New Point3D
            pt_obj.x = x1
            pt_obj.y = y1
            pt_obj.z = width
            al.Add(pt_obj)
        Next pt

0:
        pt = 0
        Do Until pt >= al.Count - 2
            ' A nonzero z on the next point marks it as an arc center, so pt, pt+1 and pt+2 are
            ' the arc's start, center and end.
            If Not al(pt + 1).z = 0 Then          '' for arcs
                arclength = calculate_arc_length(al(pt), al(pt + 1), al(pt + 2))
                If arclength < min_dist Then
                    ' When the short arc is the last one, its center and start are removed
                    ' instead, so the final point that closes the contour stays where it is.
                    If pt = al.Count - 3 Then
                        al.RemoveAt(pt + 1)
                        al.RemoveAt(pt)
                        Exit Do
                    End If
                    al.RemoveAt(pt + 2)
                    al.RemoveAt(pt + 1)
                    ' Each removal jumps back above pt = 0 and rescans from the first point,
                    ' because the merged segment may itself now be short. The cost grows with the
                    ' square of the point count.
                    GoTo 0
                Else
                    pt = pt + 2
                End If
            Else                                        '' for lines
                xy_distance = get_distance(al(pt).x, al(pt).y, al(pt + 1).x, al(pt + 1).y)
                If xy_distance < min_dist Then
                    If pt = al.Count - 2 Then
                        al.RemoveAt(pt)
                        Exit Do
                    End If
                    al.RemoveAt(pt + 1)
                    GoTo 0
                Else
                    pt = pt + 1
                End If
            End If
        Loop

        ' A mismatch is only reported; the array is returned as it stands.
        If al(0).x = al(al.Count - 1).x And al(0).y = al(al.Count - 1).y Then
        Else
            Debug.Print("Endpoints do not match at " & al(0).x & "," & al(0).y)
        End If
        ReDim ptary(2, al.Count - 1)
        For pt = 0 To al.Count - 1
            ptary(0, pt) = al(pt).x
            ptary(1, pt) = al(pt).y
            ptary(2, pt) = al(pt).z
        Next
        Return ptary

    End Function
    Public Function get_distance(ByVal x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim xlen As Double = Math.Abs(x2 - x1)
        Dim ylen As Double = Math.Abs(y2 - y1)
        Dim dist As Double = (xlen ^ 2 + ylen ^ 2) ^ (1 / 2)
        Return dist
    End Function
    ''' <summary>
    ''' Rotates (x, y) about the origin by r degrees, counterclockwise for positive r; (1, 0) by 90
    ''' gives about (0, 1). r = 0 returns the input exactly, without cos/sin rounding.
    ''' </summary>
    Public Function get_rotated_coordinate(ByVal x As Double, y As Double, ByVal r As Double) As System.Double()
        Dim pt(1) As Double
        Dim xp, yp As Double
        If r = 0 Then
            pt = New Double(1) {}
            pt(0) = x
            pt(1) = y
            Return pt
        End If
        Dim rad As Double = r * Math.PI / 180
        xp = x * Math.Cos(rad) - y * Math.Sin(rad)
        yp = x * Math.Sin(rad) + y * Math.Cos(rad)
        pt = New Double(1) {}
        pt(0) = xp
        pt(1) = yp
        Return pt
    End Function
    ''' <summary>
    ''' Fillets the corner at p between the legs to p1 and p2 with radius r. Returns the start
    ''' tangent point, the center (z = signed radius) and the end tangent point. Returns Nothing
    ''' when both legs point the same way or run straight on, or the radius does not fit.
    ''' </summary>
    Public Function DrawRoundedCorner(ByVal px As Double, py As Double, ByVal p1x As Double, p1y As Double, ByVal p2x As Double, p2y As Double, ByVal r As Double) As Double(,)
        Debug.Print("---------------------------------------   in DrawRoundedCorner  --------------------------")
        Dim a1, a2 As Double
        Dim dang As Double
        Dim theta As Double
        Dim lpx, lpy As Double
        Dim s1, s2 As Double
        Dim l1, l2, l3 As Double
        Dim mpx, mpy As Double
        Dim ma As Double
        Dim cpt As New Point2D                      '' coodinates of center point of arc
        Dim s1pt As New Point2D                     '' coodinates of start point of arc
        Dim epts As New Point2D                     '' coodinates of end point of arc

        ' Coordinates are rounded to 5 decimals before any angle is taken, so inputs that differ
        ' only beyond that precision yield identical angles.
        px = Math.Round(px, 5)
        py = Math.Round(py, 5)
        p1x = Math.Round(p1x, 5)
        p1y = Math.Round(p1y, 5)
        p2x = Math.Round(p2x, 5)
        p2y = Math.Round(p2y, 5)
        r = Math.Round(r, 5)

        Dim ang1x, ang1y, angpx, angpy, ang2x, ang2y As Double      '' ang1 = angle in degrees of p1 from p, angp = angle of p (obviously 0), ang2 angle of p2 from p
        Dim cla As Double           '' cla = clockwise angle, angle to rotate line p to p1 to p2 to make p2 clockwise from p1
        Dim theta_angle_between_lines, xangle_between_lines As Double       '' angle (theta) between p1-p and p-p2 lines
        ang1x = p1x
        ang1y = p1y
        angpx = px
        angpy = py
        ang2x = p2x
        ang2y = p2y
        ' Both angles are directions toward p: one from p1, one from p2.
        a1 = get_angle_in_degrees(ang1x, ang1y, angpx, angpy)
        a2 = get_angle_in_degrees(ang2x, ang2y, angpx, angpy)
        If a1 = a2 Then
            Return Nothing
        End If
        If a1 > a2 Then
            theta_angle_between_lines = a1 - a2
        Else
            theta_angle_between_lines = a2 - a1
        End If
        If theta_angle_between_lines > 180 Then
            theta_angle_between_lines = 360 - theta_angle_between_lines
        End If
        ' A vertex in a straight run has no corner to round: its arc would start and end at p.
        If theta_angle_between_lines > 179.999 Then
            Return Nothing
        End If
        theta = theta_angle_between_lines / 2
        theta = convert_to_radians(theta)
        ' Distance from p to each tangent point, r / tan(half the corner angle). A 90 degree
        ' corner with r = 10 gives 10, a 60 degree corner gives about 17.32, and it grows as the
        ' corner gets sharper.
        xangle_between_lines = r / Math.Tan(theta)
        l1 = get_distance(p1x, p1y, px, py)
        l2 = get_distance(px, py, p2x, p2y)
        ' The radius fits only if both tangent points fall within their legs.
        If xangle_between_lines > l1 Or xangle_between_lines > l2 Then
            Return Nothing
        End If


        '' calculate intersect point of radius
        Dim P1_temp_line As New LineSegment(p1x, p1y, px, py)      '' return intersecting point of line to p1 and tangent of radius
        Dim vec_1_radius_from_p, vec_p2, vec_p1p2 As vector2
        P1_temp_line.set_vector()
        vec_1_radius_from_p = New vector2
        vec_1_radius_from_p.x = P1_temp_line.vect.x
        vec_1_radius_from_p.y = P1_temp_line.vect.y
        P1_temp_line.x1 = px                '' reverse line direction from p to p1
        P1_temp_line.y1 = py
        P1_temp_line.x2 = px + P1_temp_line.vect.x
        P1_temp_line.y2 = py + P1_temp_line.vect.y
        P1_temp_line.set_x2y2()
        P1_temp_line.vect.x = -P1_temp_line.vect.x
        P1_temp_line.vect.y = -P1_temp_line.vect.y
        P1_temp_line.scale_vector(xangle_between_lines / l1)            '' scale vector of p-p1 to radius-end x-angle
        P1_temp_line.set_x2y2()
        s1pt.x = P1_temp_line.x2
        s1pt.y = P1_temp_line.y2
        P1_temp_line.move(s1pt.x, s1pt.y)                 '' move startpoint of temp_line to s1pt
        Dim p1p As New LineSegment(px, py, p2x, p2y)
        p1p.set_vector()
        vec_p2 = p1p.vect

        ' cla > 0 means p2 turns left of the p1-to-p direction; the sign picks which perpendicular
        ' points toward the center.
        cla = cross_2d_vectors(vec_1_radius_from_p, vec_p2)
        If cla < 0 Then                                 '' if pt3 is right of pt2, rotate P1_temp_line clockwise
            P1_temp_line.rotate_vector_90()
        Else
            P1_temp_line.rotate_vector_270()
        End If
        P1_temp_line.scale_vector(r / xangle_between_lines)
        P1_temp_line.set_x2y2()
        cpt.x = P1_temp_line.x2
        cpt.y = P1_temp_line.y2

        ' Negated only after the center is placed, since that step used the unsigned radius. A
        ' left turn is stored with a negative radius, which calculate_arc_length reads as
        ' counterclockwise.
        If cla > 0 Then
            r = -r
        End If

        P1_temp_line = Nothing
        P1_temp_line = New LineSegment(px, py, p2x, p2y)           '' calc intersect point of radius to line p-p2
        P1_temp_line.set_vector()
        P1_temp_line.scale_vector(xangle_between_lines / l2)
        P1_temp_line.set_x2y2()
        epts.x = P1_temp_line.x2
        epts.y = P1_temp_line.y2
        Dim v3(2, 2) As Double
        v3(0, 0) = s1pt.x
        v3(1, 0) = s1pt.y
        v3(2, 0) = 0
        v3(0, 1) = cpt.x
        v3(1, 1) = cpt.y
        v3(2, 1) = r
        v3(0, 2) = epts.x
        v3(1, 2) = epts.y
        v3(2, 2) = 0

        Return v3


    End Function
    ''' <summary>
    ''' Inverse of a fillet: replaces the arc by two straight lines that meet where the tangents at
    ''' its ends cross. Returns start, corner and end, all with z = 0.
    ''' </summary>
    Public Function drawsharpcorner(ByVal arc As ArcSegment) As Double(,)

        Dim v3(2, 2) As Double
        Dim theta_angle As Double               '' angle between sides not including arc
        Dim p1x, p1y, p2x, p2y, p3x, p3y As Double           '' x1,y1 = center point, x2, y2 = start point of arc, x3,y3 = end point of arc
        Dim ang1x, ang1y, angpx, angpy, ang3x, ang3y As Double      '' ang1 = center point, angp = start point of arc, ang3 = end point of arc
        Dim a1, a3 As Double
        Dim length As Double
        Dim cla As Double           '' cla = clockwise angle, angle to rotate line p to p2 to p3 to make 3p clockwise from 2p
        Dim theta As Double             '' angle between p2-p and p-p3 lines
        Dim p2p, p23 As vector2
        Dim line As LineSegment
        Dim pro_pt As Point2D
        Dim user_layer As UserLayer = doc.FindUserLayer("a22")
        Dim p0x, p0y, r As Double
        p0x = arc.cx
        p0y = arc.cy
        p1x = arc.x1
        p2x = arc.x2
        p1y = arc.y1
        p2y = arc.y2
        r = arc.r

        ang1x = p0x
        ang1y = p0y
        angpx = p1x
        angpy = p1y
        ang3x = p2x
        ang3y = p2y
        a1 = get_angle_in_degrees(ang1x, ang1y, angpx, angpy)
        a3 = get_angle_in_degrees(ang1x, ang1y, ang3x, ang3y)
        If a1 > a3 Then
            theta_angle = a1 - a3
        Else
            theta_angle = a3 - a1
        End If
        If theta_angle > 180 Then
            theta_angle = 360 - theta_angle
        End If
        theta = theta_angle / 2
        theta = convert_to_radians(theta)
        ' Distance from a tangent point to the corner, r * tan(half the swept angle); a 90 degree
        ' arc of radius 10 gives 10. The corner exists only for arcs under 180 degrees.
        length = Math.Tan(theta) * Math.Abs(r)
        line = New LineSegment(ang1x, ang1y, angpx, angpy)
        line.set_vector()
        line.set_x2y2()
        line.move(p1x, p1y)
        line.set_x2y2()
        p23 = New vector2
        p23.x = ang3x - p1x
        p23.y = ang3y - p1y
        p2p = New vector2
        p2p.x = p0x - p1x
        p2p.y = p0y - p1y
        ' The cross sign tells on which side the arc end lies, so the radius vector is turned
        ' toward that side.
        cla = cross_2d_vectors(p2p, p23)
        If cla > 0 Then                                 '' if pt3 is right of pt2, rotate line clockwise
            line.rotate_vector_270()
        Else
            line.rotate_vector_90()
        End If
        ' The center-to-start vector has length |r|, so after the quarter turn, scaling by length
        ' / |r| lands on the corner.
        line.scale_vector(length / Math.Abs(r))
        line.set_x2y2()


        v3(0, 0) = p1x
        v3(1, 0) = p1y
        v3(2, 0) = 0
        v3(0, 1) = line.x2
        v3(1, 1) = line.y2
        v3(2, 1) = 0
        v3(0, 2) = p2x
        v3(1, 2) = p2y
        v3(2, 2) = 0
        Return v3


    End Function
    ''' <summary>
    ''' z component of the 3D cross product: positive when v2 turns counterclockwise from v1,
    ''' negative when clockwise, zero when parallel. (1, 0) x (0, 1) = 1.
    ''' </summary>
    Public Function cross_2d_vectors(ByVal v1 As vector2, ByVal v2 As vector2) As Double
        Dim d As Double = v1.x * v2.y - v2.x * v1.y
        Return d
    End Function
    ''' <summary>
    ''' Restarts a closed contour at a line vertex at or after its middle, keeping the same size.
    ''' Column 0 is skipped because it repeats the last column, and the new array ends on its new
    ''' start. Example: upper bound 6 and rmn 3 copies columns 3..6, then 1..3.
    ''' </summary>
    Public Function rotate_ptary(ptary)
        Dim s, ic As Integer
        Dim rmn As Integer
        Dim new_ary(2, UBound(ptary, 2)) As Object
        rmn = Int(UBound(ptary, 2) / 2)         '' midpoint of ary
        ' An arc center (z nonzero) cannot be a start point, so the search steps forward to the
        ' next plain vertex.
        Do While Not ptary(2, rmn) = 0          '' find rmn where ptary(2,rmn) = 0
            rmn = rmn + 1
        Loop
        ic = 0
        For s = rmn To UBound(ptary, 2)
            new_ary(0, ic) = ptary(0, s)
            new_ary(1, ic) = ptary(1, s)
            new_ary(2, ic) = ptary(2, s)
            ic = ic + 1
        Next
        For s = 1 To rmn
            new_ary(0, ic) = ptary(0, s)
            new_ary(1, ic) = ptary(1, s)
            new_ary(2, ic) = ptary(2, s)
            ic = ic + 1
        Next
        Return new_ary

    End Function
    Public Function draw_radius_between_line_and_arc(ByVal line As LineSegment, ByVal arc As ArcSegment, ByVal mode As Integer, r As Double) As Double(,)
        Dim va As vector2
        Dim vl As vector2
        Dim rpt(,) As Double
        Return rpt
    End Function
    Public Sub draw_line_on_userlayer(ByVal line As LineSegment)
        Dim lyr As MGCPCB.UserLayer
        Dim pary(2, 1) As Object
        Dim gfxw As Double = 0
        lyr = doc.FindUserLayer("a22")
        pary(0, 0) = line.x1
        pary(1, 0) = line.y1
        pary(2, 0) = 0
        pary(0, 1) = line.x2
        pary(1, 1) = line.y2
        pary(2, 1) = 0
        doc.PutUserLayerGfx(lyr, gfxw, 2, pary)
    End Sub
    Public Sub draw_circle_on_userlayer(ByVal ptary)
        Dim lyr As MGCPCB.UserLayer
        lyr = doc.FindUserLayer("a22")
        Debug.Print(vbCrLf & "circle from draw_circle_on_userlayer:")
        print_ptary(ptary)
        Debug.Print("done with circle" & vbCrLf)
        doc.PutUserLayerGfx(lyr, 0, 3, ptary)
    End Sub

    Public Sub draw_circle_at_point_on_userlayer(ByVal pt As Point2D, ByVal r As Double)
        Dim circle
        Dim lyr As MGCPCB.UserLayer
        circle = app.Utility.CreateCircleXYR(pt.x, pt.y, r)
        lyr = doc.FindUserLayer("a22")
        doc.PutUserLayerGfx(lyr, 0, 3, circle)
    End Sub

    Public Sub draw_arc_on_userlayer(ByVal arc As ArcSegment)
        Dim lyr As MGCPCB.UserLayer
        Dim pary(2, 2) As Object
        lyr = doc.FindUserLayer("a22")
        pary(0, 0) = arc.x1
        pary(1, 0) = arc.y1
        pary(2, 0) = 0
        pary(0, 1) = arc.cx
        pary(1, 1) = arc.cy
        pary(2, 1) = arc.r
        pary(0, 2) = arc.x2
        pary(1, 2) = arc.y2
        pary(2, 2) = 0
        doc.PutUserLayerGfx(lyr, 0, 3, pary)
    End Sub
    Public Sub draw_text_at_point_on_userlayer(ByVal pt As Point2D, ByVal str As String, r As Double)
        Dim lyr As MGCPCB.UserLayer
        lyr = doc.FindUserLayer("a22")
        doc.PutUserLayerText(str, pt.x, pt.y, lyr, r, 0, 0, "Arial", 0, EPcbHorizontalJustification.epcbJustifyHCenter, EPcbVerticalJustification.epcbJustifyVCenter)

    End Sub
    ''' <summary>
    ''' Steps back from (px, py), against direction (dx, dy), by segment, where length is the length
    ''' of (dx, dy). p = (10, 0), d = (4, 0), length 4 and segment 1 give (9, 0). length must not be
    ''' zero.
    ''' </summary>
    Public Function GetProportionPoint(ByVal px As Double, py As Double, segment As Double, ByVal length As Double, ByVal dx As Double, dy As Double) As Double()
        Dim factor = segment / length
        Return New Double() {px - dx * factor, py - dy * factor}
    End Function
    Public Function GetLength(ByVal x As Double, y As Double) As Double
        Return Math.Sqrt(x * x + y * y)
    End Function

    ''' <summary>
    ''' Clears shield_mask and refills it in place with every trace and via pad on layer whose net
    ''' is not the one named in the chassis-net box. Each shape is grown by its trace-to-plane or
    ''' via-to-plane clearance against gnd_net's class. Returns the same mask object.
    ''' </summary>
    Public Function get_traces_mask(ByVal shield_mask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask, layer As Integer, gnd_net As MGCPCB.Net) As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim tmask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add()
        '' temporary mask for the pads of each via
        Dim trcs As MGCPCB.Traces
        Dim trc As MGCPCB.Trace
        Dim geo As MGCPCB.Geometry
        Dim geos As MGCPCB.Geometries
        Dim width As Double
        Dim gary As Object
        Dim num_pts As Integer
        Dim vias As MGCPCB.Vias
        Dim via As MGCPCB.Via
        Dim pads As MGCPCB.Pads
        Dim pad As MGCPCB.Pad
        Dim clearance, gnd_net_class As Object
        Dim ShieldNetClass As String
        ShieldNetClass = Main_Form.cbo_select_chassis_net.Text
        '' Clear old items from mask
        shield_mask.Clear()
        Main_Form.lbl_status.Text = "Collecting traces for removal from wall shield areas . . ."
        gnd_net_class = gnd_net.NetClass
        Dim MgcClearance As MGCPCB.Clearance = doc.Clearance

        '' collect traces
        trcs = doc.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll, layer)
        Main_Form.pb_status.Maximum = trcs.Count
        Main_Form.pb_status.Minimum = 0
        Main_Form.pb_status.Step = 1

        For Each trc In trcs
            ' The match is against the net name shown in the chassis-net box, not against a net
            ' class.
            If trc.Net.Name = ShieldNetClass Then
                Continue For
            End If
            geo = trc.Geometry
            gary = geo.ArrayData(EPcbUnit.epcbUnitCurrent)
            num_pts = UBound(gary, 2) + 1
            width = geo.LineWidth(EPcbUnit.epcbUnitCurrent)
            Dim netclass As Object = trc.Net.NetClass
            clearance = MgcClearance.GetNetClearanceRuleByType(MGCPCB.EPcbClearanceObject.epcbClearanceTrace, netclass, layer, MGCPCB.EPcbClearanceObject.epcbClearancePlane,
                gnd_net_class, layer, "(Master)", EPcbUnit.epcbUnitCurrent)

            ' Path width is a diameter, so the clearance is added on both sides: a trace 5 wide
            ' with clearance 8 becomes a path 21 wide.
            shield_mask.Shapes.AddByPath(num_pts, gary, width + (clearance * 2), True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound,
                                  MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
            '' now, the trace is added to the mask, including the trace shape with an oversize property

            shield_mask.BooleanOp(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineBooleanOp.emeBooleanOpOR, shield_mask)
            Main_Form.pb_status.PerformStep()
            ' DoEvents lets the progress bar and label repaint during the long loop. It also lets
            ' other UI events run before this function returns.
            System.Windows.Forms.Application.DoEvents()

        Next

        Main_Form.pb_status.Value = 0
        Main_Form.lbl_status.Text = "Collecting vias for removal from wall shield areas . . ."
        System.Windows.Forms.Application.DoEvents()

        '' ----------------------------------------------------------------------------------------------
        '' collect pads from vias then mask to tmask, then boolean addition to mask
        '' Note: don't need support for components because those pads are all on silksreen layer and
        ''   irrelevant at this point.
        vias = doc.Vias(MGCPCB.EPcbSelectionType.epcbSelectAll)
        Main_Form.pb_status.Maximum = vias.Count
        For Each via In vias
            If via.Net.Name = ShieldNetClass Then Continue For
            ' Only vias that start or end on this layer are taken.
            If via.StartLayer = layer Or via.EndLayer = layer Then
                pads = via.Pads(0, False)               '' get padstack of via object

                Dim via_net_class As Object = via.Net.NetClass
                clearance = MgcClearance.GetNetClearanceRuleByType(MGCPCB.EPcbClearanceObject.epcbClearanceVia, via_net_class, layer, MGCPCB.EPcbClearanceObject.epcbClearancePlane,
                gnd_net_class, layer, "(Master)", EPcbUnit.epcbUnitCurrent)

                For Each pad In pads                    '' for each pad
                    If pad.Layer = layer Then           '' that is on the current layer
                        geos = pad.Geometries           '' collect all geometries and coordinates for that pad
                        For Each geo In geos
                            gary = geo.ArrayData(EPcbUnit.epcbUnitCurrent)
                            num_pts = UBound(gary, 2) + 1

                            ' The temp mask is emptied for each geometry, so each pad shape is
                            ' oversized on its own before being added.
                            tmask.Clear()                   '' clear out items from temp mask
                            ' The shape is tried first as a closed polygon. If the engine rejects
                            ' it, it is retried as a round-ended path of its line width. If both
                            ' fail, tmask stays empty and this pad adds nothing.
                            Try
                                tmask.Shapes.AddByPointsArray(num_pts, gary, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)       '' add shape to tmask

                            Catch ex As Exception
                                Try
                                    width = geo.LineWidth(EPcbUnit.epcbUnitCurrent)
                                    tmask.Shapes.AddByPath(num_pts, gary, width, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound,
                                                  MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)

                                Catch ex2 As Exception

                                End Try
                            End Try
                            ' Oversize grows outward on every side, so the clearance is applied
                            ' once here, not doubled as it is for trace widths.
                            tmask.Oversize(clearance, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound,
                                           MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                            shield_mask.Shapes.AddByMask(tmask, True)
                            shield_mask.BooleanOp(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineBooleanOp.emeBooleanOpOR, shield_mask)

                        Next

                    End If
                Next
            End If


        Next
        Main_Form.pb_status.Value = 0
        Main_Form.lbl_status.Text = "Done collecting traces and vias."
        '' ----------------------------------------------------------------------------------------------

        '' end of collecting objects to remove from shield mask (shield_mask)
        Return shield_mask
    End Function


    ''' <summary>
    ''' Length of the arc given as start, center (z = signed radius) and end. A negative radius
    ''' sweeps counterclockwise from start to end and a positive one clockwise. Example: radius -10
    ''' from 0 to 90 degrees is a quarter circle, about 15.71.
    ''' </summary>
    Public Function calculate_arc_length(ByVal pt1 As Point3D, ByVal pt2 As Point3D, ByVal pt3 As Point3D) As Double
        Dim r As Double
        Dim gfxw As Double
        Dim etha As Double
        Dim x1 As Double
        Dim y1 As Double
        Dim x3 As Double
        Dim y3 As Double
        Dim ang1 As Double
        Dim ang3 As Double
        Dim cp_rad As Double
        Dim dist As Double
        Dim x0 As Double
        Dim y0 As Double
        x1 = pt1.x
        y1 = pt1.y
        x0 = pt2.x
        y0 = pt2.y
        x3 = pt3.x
        y3 = pt3.y
        ang1 = get_angle_in_radians(x0, y0, x1, y1)
        ang1 = ang1 * 180 / Math.PI
        ang3 = get_angle_in_radians(x0, y0, x3, y3)
        ang3 = ang3 * 180 / Math.PI
        gfxw = pt2.z
        ' Atan2 angles lie in (-180, 180]; they are taken into [0, 360) first, so that a start or
        ' end at 0 is read as 360 only where that keeps the sweep under a full turn. Equal start
        ' and end angles count as a full circle here.
        If ang1 < 0 Then ang1 = ang1 + 360
        If ang3 < 0 Then ang3 = ang3 + 360
        If gfxw < 0 Then           '' gfxw = -r
            If ang3 = 0 Then
                ang3 = 360
            End If
            If ang1 = 360 Then
                ang1 = 0
            End If
            If ang3 > ang1 Then
                ang3 = ang3 - ang1
            Else
                ang3 = 360 - (ang1 - ang3)
            End If
        Else                        '' gfxw = r
            If ang1 = 0 Then
                ang1 = 360
            End If
            If ang3 = 360 Then
                ang3 = 0
            End If
            ' The clockwise sweep comes out as zero or negative degrees; only its magnitude is
            ' used below.
            ang3 = ang3 - ang1
            If ang3 > 0 Then
                ang3 = ang3 - 360
            End If
        End If
        etha = ang3 / 360
        r = Math.Abs(gfxw)
        cp_rad = r * 2 * Math.PI                     '' cp_rad = circumference of circle using r
        dist = Math.Abs(cp_rad * etha)             '' dist = length of arc
        Return dist
    End Function

    ''' <summary>
    ''' Direction from (x1, y1) toward (x2, y2), in (-pi, pi]. Argument order matters: swapping the
    ''' points turns the result by pi.
    ''' </summary>
    Public Function get_angle_in_radians(ByVal x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim pi, xa, xl, ang As Double
        pi = Math.PI
        xa = x2 - x1
        xl = y2 - y1
        ang = Math.Atan2(xl, xa)
        Return ang
    End Function
    Public Function get_angle_in_degrees(ByVal x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim pi, xa, xl, ang As Double
        pi = Math.PI
        xa = x2 - x1
        xl = y2 - y1
        ang = Math.Atan2(xl, xa)
        ang = ang * (180 / pi)
        Return ang
    End Function

    Public Function convert_to_degrees(ByVal rad As Double) As Double
        Dim a As Double = rad * (180 / Math.PI)
        Return a
    End Function
    Public Function convert_to_radians(ByVal deg As Double) As Double
        Dim a As Double = deg * (Math.PI / 180)
        Return a
    End Function

    ''' <summary>
    ''' Both deletions run inside one transaction; the graphics and text collections are fetched
    ''' before it starts.
    ''' </summary>
    Public Sub clear_user_layer(ByVal userlayername As String)
        Dim gfxs As MGCPCB.UserLayerGfxs
        Dim txts As MGCPCB.UserLayerTexts
        gfxs = doc.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectAll, userlayername, True)
        txts = doc.UserLayerTexts(MGCPCB.EPcbSelectionType.epcbSelectAll, userlayername, True)
        doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeDRC)
        gfxs.Delete()
        txts.Delete()
        doc.TransactionEnd(True)

    End Sub

    ''' <summary>
    ''' Reuses an existing user layer after clearing it, or creates it. In both cases it is turned
    ''' on in the active view.
    ''' </summary>
    Public Sub CreateUserLayer(ByVal UserLayerName As String)
        Dim ulayer As MGCPCB.UserLayer
        ulayer = doc.FindUserLayer(UserLayerName)
        If ulayer Is Nothing Then
            ulayer = doc.SetupParameter.PutUserLayer(UserLayerName)
        Else
            clear_user_layer(UserLayerName)
        End If
        doc.ActiveView.DisplayControl.UserLayer(UserLayerName) = True
    End Sub

    ''' <summary>
    ''' Returns (vec . shadow / shadow . shadow) * shadow; vec (3, 4) on shadow (2, 0) gives (3, 0).
    ''' A zero-length shadow returns the origin instead of dividing by zero.
    ''' </summary>
    Public Function project_vector(ByVal vec As vector2, ByVal shadow As vector2) As Point2D
        '' determine shadow of vec projected onto shadow
        Dim numerator_factor, denominator_factor, factor As Double
        Dim px, py As Double
        Dim ppt As Point2D
        denominator_factor = vector_dot_product(shadow, shadow)
        If denominator_factor > 0 Then
            numerator_factor = vector_dot_product(vec, shadow)
            factor = numerator_factor / denominator_factor
            px = shadow.x * factor
            py = shadow.y * factor
            ppt = New Point2D
            ppt.x = px
            ppt.y = py
        Else
            ppt = New Point2D
            ppt.x = 0
            ppt.y = 0
        End If
        Return ppt
    End Function
    Public Function vector_dot_product(ByVal vec1 As vector2, ByVal vec2 As vector2) As Double
        Dim dp As Double
        dp = vec1.x * vec2.x + vec1.y * vec2.y
        Return dp
    End Function

    ''' <summary>
    ''' Tests only the angle of pt around the arc center, not its distance, so pt should already lie
    ''' on the arc's circle. A positive radius runs clockwise from start to end, a negative one
    ''' counterclockwise.
    ''' </summary>
    Public Function is_point_on_arc(ByVal pt As Point2D, ByVal arc As ArcSegment) As Boolean
        Dim ang_arc_start, ang_arc_end, ang_pt As Double

        '' if the arc's start and end points coincide, it is a full circle
        If arc.x1 = arc.x2 And arc.y1 = arc.y2 Then

            Return True
        End If
        ang_arc_start = get_angle_in_radians(arc.cx, arc.cy, arc.x1, arc.y1)
        ang_arc_end = get_angle_in_radians(arc.cx, arc.cy, arc.x2, arc.y2)
        ang_pt = get_angle_in_radians(arc.cx, arc.cy, pt.x, pt.y)
        ang_arc_start = Math.Round(ang_arc_start, 5)
        ang_arc_end = Math.Round(ang_arc_end, 5)
        ang_pt = Math.Round(ang_pt, 5)
        Dim result As Boolean = False
        If arc.r > 0 Then
            ' A clockwise arc whose end angle exceeds its start angle crosses the +-pi seam, so
            ' its span is the two outer ranges.
            If ang_arc_end > ang_arc_start Then
                If ang_pt <= ang_arc_start Or ang_pt >= ang_arc_end Then
                    result = True
                End If
            Else
                If ang_pt <= ang_arc_start And ang_pt >= ang_arc_end Then
                    result = True
                End If
            End If
        Else
            If ang_arc_end < ang_arc_start Then
                If ang_pt <= ang_arc_end Or ang_pt >= ang_arc_start Then
                    result = True
                End If
            Else
                If ang_pt <= ang_arc_end And ang_pt >= ang_arc_start Then
                    result = True
                End If
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' True when pt lies in the same direction from the start as the end does, within a small angle
    ''' tolerance, and no farther from the start than the end.
    ''' </summary>
    Public Function is_point_on_line(ByVal pt As Point2D, ByVal line As LineSegment) As Boolean
        Dim angA, angB, angD As Double
        angA = get_angle_in_radians(line.x1, line.y1, line.x2, line.y2)
        angB = get_angle_in_radians(line.x1, line.y1, pt.x, pt.y)
        angD = Math.Abs(angA - angB)
        Dim xfactor As Double = 0.001
        Select Case doc.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                xfactor = xfactor
            Case EPcbUnit.epcbUnitInch
                xfactor = xfactor / 1000
            Case EPcbUnit.epcbUnitMM
                xfactor = xfactor * 0.0254
            Case EPcbUnit.epcbUnitUM
                xfactor = xfactor * 25.4
        End Select

        If angD < xfactor Then
            Dim lenAB, distAC As Double
            lenAB = get_distance(line.x1, line.y1, line.x2, line.y2)
            distAC = get_distance(line.x1, line.y1, pt.x, pt.y)
            If distAC <= lenAB Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Arc length from start angle a1 to end angle a2 in degrees: counterclockwise for negative r,
    ''' clockwise for positive r. Example: r = -5, a1 = 170, a2 = -170 wraps to a 20 degree sweep,
    ''' about 1.75.
    ''' </summary>
    Public Function get_arc_length(ByVal a1 As Double, ByVal a2 As Double, ByVal r As Double) As Double
        Dim etha, circ, arclen As Double
        ' The angles come from Atan2, in (-180, 180]; in [0, 360) the clockwise start at 0 is read
        ' as 360 without adding a turn.
        If a1 < 0 Then a1 = a1 + 360
        If a2 < 0 Then a2 = a2 + 360
        If r < 0 Then
            If a1 > a2 Then
                etha = a2 + (360 - a1)
            Else
                etha = a2 - a1
            End If
        Else
            If a1 = 0 Then
                a1 = 360
            End If
            If a2 > a1 Then
                etha = a1 + (360 - a2)
            Else
                etha = a1 - a2
            End If
        End If
        circ = Math.Abs(r) * 2 * Math.PI                     '' circ = circumference of circle using r
        arclen = etha / 360 * circ
        Return arclen

    End Function
    ''' <summary>
    ''' For each wall end point, builds two paths along the outline bo, each wall_thickness * 2.2
    ''' long (44 for a wall of 20). One walks forward from xidx and one walks the reversed outline.
    ''' Each pass overwrites both entries, so the result holds the paths for the last point that is
    ''' not Nothing.
    ''' </summary>
    Public Function get_crossing_line_for_wall_to_board_outline(ByVal bo As Object, ByVal xidx As Integer, xpts() As Point2D, ByVal type As Integer) As Object()
        Dim xlines(1) As Object
        Dim ptori As Object
        Dim pt As Point2D
        Dim xpidx As Integer
        Dim lsegs As New List(Of Double())
        Dim line_max_len As Double

        line_max_len = wall_thickness * 2.2
        Dim user_layer As MGCPCB.UserLayer = doc.FindUserLayer("a22")
        Dim pxf As Double = 5
        Dim uxf As Double = 10
        Dim pfact As Double = 0.75
        Select Case doc.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                pxf = pxf
                uxf = uxf
                pfact = pfact
            Case EPcbUnit.epcbUnitInch
                pxf = pxf / 1000
                uxf = uxf / 1000
                pfact = pfact / 1000
            Case EPcbUnit.epcbUnitMM
                pxf = pxf * 0.0254
                uxf = uxf * 0.0254
                pfact = pfact * 0.0254
            Case EPcbUnit.epcbUnitUM
                pxf = pxf * 25.4
                uxf = uxf * 25.4
                pfact = pfact * 25.4
        End Select
        For Each pt In xpts             '' pt = the start & end points of the arc representing the current wall
            If pt Is Nothing Then Continue For
            Dim lpts As New Point2D


            ptori = get_inverted_ptary(bo)                              '' faces ptary
            ' In the reversed array, original column i sits at UBound - i. So this is the reversed
            ' index of column xidx + 1, the far end of the segment that starts at xidx.
            xpidx = UBound(bo, 2) - xidx - 1            '' xpidx = point in ptary that crosses the wall, corresponding to direction of wall (ccw/cw)
            ' If that column is an arc center, step back one column, which in reversed order is
            ' the arc's start, so the walk begins at a point rather than a center.
            If Not ptori(2, xpidx) = 0 Then xpidx = xpidx - 1            '' step back to the start of an arc segment


            lpts.x = bo(0, xidx)
            lpts.y = bo(1, xidx)                        '' get x,y coordinate of point on board outline in ptary representing start or end of the arc
            Dim xline1 = get_ptary_for_crossing_line(bo, xidx, line_max_len, pt)                                    '' get line object representing line to cross shield wall at wall gap
            lpts = Nothing
            lpts = New Point2D
            lpts.x = ptori(0, xpidx)
            lpts.y = ptori(1, xpidx)                        '' get x,y coordinate of point on board outline in ptary representing start or end of the arc
            Dim xline2 = get_ptary_for_crossing_line(ptori, xpidx, line_max_len, pt)                        '' get line object representing line to cross shield wall at wall gap
            xlines(0) = xline1
            xlines(1) = xline2

        Next

        Return xlines
    End Function

    ''' <summary>
    ''' Walks along the closed point array ary from xpt, collecting points until lmax of path length
    ''' is covered. xpt must lie on the segment that starts at column idx. The result is a 3-row
    ''' array in the same point format, with the last line or arc cut short.
    ''' </summary>
    Public Function get_ptary_for_crossing_line(ByVal ary As Object, ByVal idx As Integer, ByVal lmax As Double, ByVal xpt As Point2D)
        '' note that the function returns the first pt, then xpt, not the first line segment as 2 points
        Dim lidx As Integer
        Dim idx2 As Integer
        Dim lpt As System.Double()
        Dim cdist, r_factor, l1, l2 As Double
        Dim lpts As New Point2D
        Dim lptz As Point3D
        Dim ptz_a As New List(Of Point3D)
        Dim arc_length As Double
        Dim etha_ang As Double
        Dim etha_ang_max As Double
        Dim xang2, xang3 As Double
        Dim xf, xu, pf As Double
        xf = 5
        xu = 10
        pf = 1
        Select Case doc.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                xf = xf
                xu = xu
                pf = pf
            Case EPcbUnit.epcbUnitInch
                xf = xf / 1000
                xu = xu / 1000
                pf = pf / 1000
            Case EPcbUnit.epcbUnitMM
                xf = xf * 0.0254
                xu = xu * 0.0254
                pf = pf * 0.0254
            Case EPcbUnit.epcbUnitUM
                xf = xf * 25.4
                xu = xu * 25.4
                pf = pf * 25.4
        End Select
        lidx = idx

        lpts.x = xpt.x
        lpts.y = xpt.y

        lptz = New Point3D
        lptz.x = lpts.x
        lptz.y = lpts.y
        lptz.z = 0
        ptz_a.Add(lptz)

        arc_length = 0
        Do Until arc_length >= lmax
            ' A closed array repeats its first point as its last, so column UBound is column 0.
            ' UBound + 1, reached after an arc step of 2, is column 1.
            If lidx = UBound(ary, 2) Then
                lidx = 0
            End If
            If lidx = UBound(ary, 2) + 1 Then
                lidx = 1
            End If
            If ary(2, lidx + 1) = 0 Then                           '' if next point is a line
                l1 = get_distance(lpts.x, lpts.y, ary(0, lidx + 1), ary(1, lidx + 1))          '' determine length of next line segment
                If arc_length + l1 < lmax Then                         '' if length of next line is less than lmax
                    arc_length = arc_length + l1
                    lpts.x = ary(0, lidx + 1)
                    lpts.y = ary(1, lidx + 1)
                    lptz = New Point3D
                    lptz.x = lpts.x
                    lptz.y = lpts.y
                    lptz.z = 0
                    ptz_a.Add(lptz)
                    lidx = lidx + 1
                Else
                    l2 = lmax - arc_length                                  '' remainder to lmax after deducting length of full next line
                    r_factor = l2 / l1                                      '' remainder length / full line length
                    Dim xline As LineSegment = New LineSegment(lpts.x, lpts.y, ary(0, lidx + 1), ary(1, lidx + 1))
                    xline.set_vector()
                    xline.vect.x = xline.vect.x * r_factor
                    xline.vect.y = xline.vect.y * r_factor
                    xline.set_x2y2()
                    lpts.x = xline.x2
                    lpts.y = xline.y2
                    lptz = New Point3D
                    lptz.x = lpts.x
                    lptz.y = lpts.y
                    lptz.z = 0
                    ptz_a.Add(lptz)

                    arc_length = arc_length + l2
                End If
            Else                                                                    '' if next point in ptary is an arc
                ' Both angles are taken around the arc center: one toward the current point, one
                ' toward the arc end.
                xang2 = get_angle_in_degrees(ary(0, lidx + 1), ary(1, lidx + 1), lpts.x, lpts.y)
                xang3 = get_angle_in_degrees(ary(0, lidx + 1), ary(1, lidx + 1), ary(0, lidx + 2), ary(1, lidx + 2))
                l1 = get_arc_length(xang2, xang3, ary(2, lidx + 1))                 '' determine length of next arc

                If arc_length + l1 < lmax Then                                      '' if length of next arc is less than lmax
                    arc_length = arc_length + l1
                    lptz = New Point3D
                    lptz.x = ary(0, lidx + 1)
                    lptz.y = ary(1, lidx + 1)
                    lptz.z = ary(2, lidx + 1)
                    ptz_a.Add(lptz)
                    lpts.x = ary(0, lidx + 2)
                    lpts.y = ary(1, lidx + 2)
                    lptz = New Point3D
                    lptz.x = lpts.x
                    lptz.y = lpts.y
                    lptz.z = 0
                    ptz_a.Add(lptz)
                    lidx = lidx + 2
                Else
                    lptz = New Point3D
                    lptz.x = ary(0, lidx + 1)
                    lptz.y = ary(1, lidx + 1)
                    lptz.z = ary(2, lidx + 1)
                    ptz_a.Add(lptz)

                    l2 = lmax - arc_length                                  '' remainder to lmax after deducting length of full next arc
                    ' etha_ang holds the circumference, not an angle. l2 / circumference * 360
                    ' turns the remaining length into degrees; radius 10 with l2 = 15.71 gives 90.
                    etha_ang = 2 * Math.PI * Math.Abs(ary(2, lidx + 1))       '' determine full circumference of full arc
                    etha_ang_max = l2 / etha_ang                              '' determine fraction of circumference bounded by arc_length
                    etha_ang_max = etha_ang_max * 360                         '' convert fraction of circumference to degrees
                    ' A positive radius is walked clockwise, so the rotation angle is made
                    ' negative.
                    If ary(2, lidx + 1) > 0 Then         '' if arc is ccw, set to neg degrees
                        etha_ang_max = -etha_ang_max
                    End If
                    ' The rotation is about the arc center: the point is shifted to the origin,
                    ' rotated, then shifted back.
                    Dim xpt_rot() As Double = get_rotated_coordinate(lpts.x - ary(0, lidx + 1), lpts.y - ary(1, lidx + 1), etha_ang_max)
                    lpts.x = xpt_rot(0) + ary(0, lidx + 1)
                    lpts.y = xpt_rot(1) + ary(1, lidx + 1)
                    lptz = New Point3D
                    lptz.x = lpts.x
                    lptz.y = lpts.y
                    lptz.z = 0
                    ptz_a.Add(lptz)
                    arc_length = arc_length + l2
                End If
            End If
        Loop

        Dim vlary(2, ptz_a.Count - 1) As Object
        For lidx = 0 To ptz_a.Count - 1
            lptz = ptz_a(lidx)
            vlary(0, lidx) = lptz.x
            vlary(1, lidx) = lptz.y
            vlary(2, lidx) = lptz.z
        Next
        ptz_a = Nothing
        lptz = Nothing
        Return vlary
    End Function
    ''' <summary>
    ''' Same rotation as get_rotated_coordinate, taking a vector and returning a point.
    ''' </summary>
    Public Function rotate_vector_by_degrees(ByVal v As vector2, ByVal deg As Double) As Point2D
        Dim rad, xx, xy As Double
        Dim pt As New Point2D
        rad = convert_to_radians(deg)
        xx = v.x
        xy = v.y
        pt.x = xx * Math.Cos(rad) - xy * Math.Sin(rad)
        pt.y = xx * Math.Sin(rad) + xy * Math.Cos(rad)
        Return pt
    End Function
    ''' <summary>
    ''' Reverses the point order and negates each z, so every arc keeps its shape when walked
    ''' backwards. Start, center r = 5, end becomes end, center r = -5, start.
    ''' </summary>
    Public Function get_inverted_ptary(ptary)
        Dim iary(2, UBound(ptary, 2)) As Object
        Dim ict As Integer
        Dim xidx As Integer
        ict = 0
        For xidx = UBound(ptary, 2) To 0 Step -1
            iary(0, ict) = ptary(0, xidx)
            iary(1, ict) = ptary(1, xidx)
            iary(2, ict) = -ptary(2, xidx)
            ict = ict + 1
        Next
        Return iary
    End Function


End Module
