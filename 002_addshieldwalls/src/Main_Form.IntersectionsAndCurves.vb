' Geometry helpers for the PCB document's user-layer graphics: two test routines read the selected
' graphics, round or sharpen a corner, and draw the result on user layer "a22". Intersection
' routines cover line with line, line with arc, and arc with arc. add_curves_to_path walks a point
' path and replaces corners with arcs of the shared bend_radius. Point arrays have three rows (x,
' y, third value) with one column per vertex, and an arc is stored as start, centre and end, with
' the centre's third value holding the signed radius. All drawing goes through doc, and
' coordinates are in the document's current unit.
Imports MGCPCB
Imports System.Diagnostics.FileVersionInfo
Imports System.Runtime.InteropServices

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rounds the corner where two selected lines meet, using a fixed 40 mil radius, and draws the
    ''' arc on user layer "a22".
    ''' </summary>
    Sub test_draw_rounded_corner()
        Dim ufg As UserLayerGfx = Nothing
        Dim ufgs As UserLayerGfxs = Nothing
        Dim ptary(,) As Object = New Object(2, 2) {}
        Dim bend_radius As Double
        Dim ul_1 As UserLayer = Nothing
        Dim arc_ptary(,) As Double
        Dim pta As Point2D
        Dim selected_line1, selected_line2 As LineSegment
        Dim ptb, ptc As Point2D
        Dim collinear As Boolean

        ul_1 = doc.FindUserLayer("a22")
        ufgs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*", True)
        ' Exactly two graphics are needed, so a selection of one also stops here.
        If ufgs.Count <> 2 Then
            MsgBox("You have selected too many objects.  Select only 2 lines that touch each other at one point.")
            Exit Sub
        End If

        Dim ctr As Integer = 0
        For Each ufg In ufgs
            Dim geo As Geometry = ufg.Geometry
            ptary = geo(EPcbUnit.epcbUnitCurrent)
            ' Each geometry column is a vertex with x in row 0 and y in row 1, and only the first
            ' two vertices of each graphic are read.
            If ctr = 0 Then selected_line1 = New LineSegment(ptary(0, 0), ptary(1, 0), ptary(0, 1), ptary(1, 1))
            If ctr = 1 Then selected_line2 = New LineSegment(ptary(0, 0), ptary(1, 0), ptary(0, 1), ptary(1, 1))
            ctr += 1
        Next
        selected_line1.print_coordinates()
        selected_line2.print_coordinates()

        collinear = False
        ' Endpoints are compared with exact equality, so the lines must share a vertex exactly to
        ' count as connected.
        If selected_line1.x1 = selected_line2.x1 And selected_line1.y1 = selected_line2.y1 Then collinear = True
        If selected_line1.x1 = selected_line2.x2 And selected_line1.y1 = selected_line2.y2 Then collinear = True
        If selected_line1.x2 = selected_line2.x1 And selected_line1.y2 = selected_line2.y1 Then collinear = True
        If selected_line1.x2 = selected_line2.x2 And selected_line1.y2 = selected_line2.y2 Then collinear = True
        If Not collinear Then
            MsgBox("The selected lines are not connected.")
            Exit Sub
        End If

        collinear = False
        If selected_line1.x1 = selected_line2.x1 And selected_line1.y1 = selected_line2.y1 Then collinear = True
        If selected_line1.x1 = selected_line2.x2 And selected_line1.y1 = selected_line2.y2 Then collinear = True
        If collinear Then
            pta = New Point2D
            pta.x = selected_line1.x1
            pta.y = selected_line1.y1
            selected_line1.x1 = selected_line1.x2
            selected_line1.y1 = selected_line1.y2
            selected_line1.x2 = pta.x
            selected_line1.y2 = pta.y
        End If

        collinear = False
        If selected_line1.x2 = selected_line2.x1 And selected_line1.y2 = selected_line2.y1 Then
        Else
            pta = New Point2D
            pta.x = selected_line2.x1
            pta.y = selected_line2.y1
            selected_line2.x1 = selected_line2.x2
            selected_line2.y1 = selected_line2.y2
            selected_line2.x2 = pta.x
            selected_line2.y2 = pta.y
        End If

        pta = New Point2D
        pta.x = selected_line1.x1
        pta.y = selected_line1.y1

        ptb = New Point2D
        ptb.x = selected_line1.x2
        ptb.y = selected_line1.y2

        ptc = New Point2D
        ptc.x = selected_line2.x2
        ptc.y = selected_line2.y2

        Debug.Print(vbCrLf & "Points a, b, d:")
        Debug.Print(pta.x & vbTab & pta.y)
        Debug.Print(ptb.x & vbTab & ptb.y)
        Debug.Print(ptc.x & vbTab & ptc.y)

        ' 40 mils becomes 0.04 in, 1.016 mm or 1016 um, and any other unit leaves it at 40.
        bend_radius = 40 'mils
        'change bend_radius to current units
        Select Case doc.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                bend_radius = bend_radius
            Case EPcbUnit.epcbUnitInch
                bend_radius = bend_radius / 1000
            Case EPcbUnit.epcbUnitMM
                bend_radius = bend_radius * .0254
            Case EPcbUnit.epcbUnitUM
                bend_radius = bend_radius * 25.4
        End Select


        ' The corner point comes first, then the two far ends. Nothing back means no arc of this
        ' radius fits.
        arc_ptary = DrawRoundedCorner(ptb.x, ptb.y, pta.x, pta.y, ptc.x, ptc.y, bend_radius)
        If arc_ptary Is Nothing Then
            MsgBox("No radius possibile")
            Exit Sub
        End If

        ' The arc's start, centre and end columns are copied into an Object array of the same
        ' shape the Geometry read returned.
        ptary = New Object(2, 2) {}
        ptary(0, 0) = arc_ptary(0, 0)
        ptary(1, 0) = arc_ptary(1, 0)
        ptary(2, 0) = arc_ptary(2, 0)
        ptary(0, 1) = arc_ptary(0, 1)
        ptary(1, 1) = arc_ptary(1, 1)
        ptary(2, 1) = arc_ptary(2, 1)
        ptary(0, 2) = arc_ptary(0, 2)
        ptary(1, 2) = arc_ptary(1, 2)
        ptary(2, 2) = arc_ptary(2, 2)
        Debug.Print(vbCrLf & "arc ptary:")
        print_ptary(ptary)
        doc.PutUserLayerGfx(ul_1, 0, 3, ptary, False, Nothing, EPcbUnit.epcbUnitCurrent)

    End Sub

    ''' <summary>
    ''' Turns one selected arc back into the two straight segments that meet at its sharp corner,
    ''' and draws them on "a22".
    ''' </summary>
    Sub test_draw_sharp_corner()
        Dim ufg As UserLayerGfx = Nothing
        Dim ufgs As UserLayerGfxs = Nothing
        Dim ptary(,) As Object = New Object(2, 2) {}
        Dim arc_ptary(,) As Double
        Dim ul_1 As UserLayer = Nothing
        Dim arc1 As ArcSegment

        ul_1 = doc.FindUserLayer("a22")
        ufgs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*", True)
        ' An empty selection passes this check, and the loop below then does nothing.
        If ufgs.Count > 1 Then
            MsgBox("You have selected too many objects.  Select only 1 arc.")
            Exit Sub
        End If

        Dim ctr As Integer = 0
        For Each ufg In ufgs
            Dim geo As Geometry = ufg.Geometry
            ptary = geo(EPcbUnit.epcbUnitCurrent)
            arc1 = New ArcSegment
            arc1.x1 = ptary(0, 0)
            arc1.y1 = ptary(1, 0)
            arc1.cx = ptary(0, 1)
            arc1.cy = ptary(1, 1)
            ' The arc's centre column carries the radius in its third row, and the sign is dropped
            ' here.
            arc1.r = Math.Abs(ptary(2, 1))
            arc1.x2 = ptary(0, 2)
            arc1.y2 = ptary(1, 2)

            ' drawsharpcorner returns three columns: arc start, the corner point, and arc end. The
            ' two lines drawn below join start to corner and corner to end, with zero in the third
            ' row.
            arc_ptary = drawsharpcorner(arc1)
            ptary = New Object(2, 1) {}
            ptary(0, 0) = arc_ptary(0, 0)
            ptary(1, 0) = arc_ptary(1, 0)
            ptary(2, 0) = 0
            ptary(0, 1) = arc_ptary(0, 1)
            ptary(1, 1) = arc_ptary(1, 1)
            ptary(2, 1) = 0
            doc.PutUserLayerGfx(ul_1, 0, 2, ptary, False, Nothing, EPcbUnit.epcbUnitCurrent)
            ptary = New Object(2, 1) {}
            ptary(0, 0) = arc_ptary(0, 1)
            ptary(1, 0) = arc_ptary(1, 1)
            ptary(2, 0) = 0
            ptary(0, 1) = arc_ptary(0, 2)
            ptary(1, 1) = arc_ptary(1, 2)
            ptary(2, 1) = 0
            doc.PutUserLayerGfx(ul_1, 0, 2, ptary, False, Nothing, EPcbUnit.epcbUnitCurrent)
        Next
    End Sub

    ''' <summary>
    ''' Returns the points where the line segment crosses the arc: two, one, or Nothing. The arc
    ''' radius is rounded to 5 places on the passed arc itself.
    ''' </summary>
    Function line_intersection_with_arc(arc As ArcSegment, line As LineSegment) As Point2D()
        Dim intersection_found_with_line, intersection_falls_in_arc As Boolean
        Dim pbc As Point2D = New Point2D 'perpendicular point b to line A
        Dim dist_c_ptb As Double 'distance between point c and point b (line tests)
        Dim radius, angle As Double
        Dim ram_dist As Double
        Dim vector_line, vector_bc As vector2
        Dim ptd, pte As Point2D

        ptd = New Point2D
        pte = New Point2D

        arc.r = Math.Round(arc.r, 5)
        radius = Math.Abs(arc.r)
        vector_line = line.vect
        vector_bc = New vector2
        vector_bc.x = arc.cx - line.x1
        vector_bc.y = arc.cy - line.y1

        ' Projecting the vector from the line start to the centre onto the line, then adding the
        ' line start back, gives pbc, the foot of the perpendicular from the centre.
        pbc = project_vector(vector_bc, vector_line)
        pbc.x = pbc.x + line.x1
        pbc.y = pbc.y + line.y1
        dist_c_ptb = get_distance(arc.cx, arc.cy, pbc.x, pbc.y)

        ' A tangent line (distance equal to the radius) or a miss returns Nothing.
        If Not dist_c_ptb < Math.Abs(radius) Then Return Nothing

        ' r*sin(acos(d/r)) is the half chord, sqrt(r²-d²), and dividing by the length turns it
        ' into a fraction of line.vect. Example: line (0,0)-(10,0), centre (5,3), r 5 gives half
        ' chord 4, fraction 0.4, ptd (1,0) and pte (9,0).
        angle = Math.Acos(dist_c_ptb / radius)
        ram_dist = radius * Math.Sin(angle)
        ram_dist = ram_dist / line.length
        ptd.x = pbc.x - (line.vect.x * ram_dist)
        ptd.y = pbc.y - (line.vect.y * ram_dist)
        pte.x = pbc.x + (line.vect.x * ram_dist)
        pte.y = pbc.y + (line.vect.y * ram_dist)

        intersection_found_with_line = False
        intersection_falls_in_arc = False

        'point ptd
        Dim tempdist0, tempdist1 As Double
        ' ptd, on the line-start side, is accepted only when the line start lies outside the
        ' circle. pte likewise needs the line end outside. Each point must also fall within both
        ' the arc's sweep and the segment.
        tempdist0 = Math.Round(get_distance(line.x1, line.y1, arc.cx, arc.cy), 5)
        tempdist1 = Math.Round(get_distance(line.x2, line.y2, arc.cx, arc.cy), 5)
        If tempdist0 > Math.Abs(radius) Then
            If is_point_on_arc(ptd, arc) Then
                If is_point_on_line(ptd, line) Then intersection_found_with_line = True
            End If
        End If
        If tempdist1 > Math.Abs(radius) Then
            If is_point_on_arc(pte, arc) Then
                If is_point_on_line(pte, line) Then intersection_falls_in_arc = True
            End If
        End If

        ' When both are found, ptd comes first in the array.
        If intersection_found_with_line And intersection_falls_in_arc Then
            Dim ptt(1) As Point2D
            ptt(0) = ptd
            ptt(1) = pte
            Return ptt
        End If

        If Not intersection_found_with_line And Not intersection_falls_in_arc Then Return Nothing
        If intersection_found_with_line Then
            Dim ptt(0) As Point2D
            ptt(0) = ptd
            Return ptt
        End If
        If intersection_falls_in_arc Then
            Dim ptt(0) As Point2D
            ptt(0) = pte
            Return ptt
        End If

    End Function

    ''' <summary>
    ''' Segment intersection by implicit line equations, returning status "DON'T INTERSECT",
    ''' "COLLINEAR" or "INTERSECTION". pt is set only for the last of these.
    ''' </summary>
    Function line_intersection_with_line(l1 As LineSegment, l2 As LineSegment) As line_intersection

        Dim intersection As New line_intersection
        Dim ptx As Point2D = Nothing
        Dim ax, ay, bx, by, cx, cy, dx, dy, da, db, dc, ea, eb As Double
        Dim fa, fb, fc, fd, fe, num, offset, ox, oy, fab As Double
        ax = l1.x1 : ay = l1.y1 : bx = l1.x2 : by = l1.y2
        cx = l2.x1 : cy = l2.y1 : dx = l2.x2 : dy = l2.y2

        ' da*x + db*y + dc = 0 is the line through l1, and ea, eb are l2's endpoints substituted
        ' into it.
        da = by - ay
        db = ax - bx
        dc = bx * ay - ax * by
        ea = da * cx + db * cy + dc
        eb = da * dx + db * dy + dc
        ' Both endpoints on the same side means no crossing. A zero value, an endpoint lying on
        ' the line, still counts as touching.
        If (ea <> 0 And eb <> 0 And same_sign(ea, eb)) Then
            intersection.status = "DON'T INTERSECT"
            Return intersection
        End If

        fa = dy - cy
        fb = cx - dx
        fc = dx * cy - cx * dy
        fd = fa * ax + fb * ay + fc
        fe = fa * bx + fb * by + fc
        If (fd <> 0 And fe <> 0 And same_sign(fd, fe)) Then
            intersection.status = "DON'T INTERSECT"
            Return intersection
        End If

        ' A zero determinant means the lines are parallel, whether or not they overlap, and both
        ' cases report "COLLINEAR".
        fab = da * fb - fa * db
        If (fab = 0) Then
            intersection.status = "COLLINEAR"
            Return intersection
        End If

        If fab < 0 Then
            offset = -fab / 2
        Else
            offset = fab / 2
        End If
        offset = 0

        ' Solves both line equations together. Example: (0,0)-(2,2) with (0,2)-(2,0) gives fab -8,
        ' x numerator -8 and y numerator -8, so the point is (1,1).
        num = db * fc - fb * dc
        If (num < 0) Then
            ox = (num - offset) / fab
        Else
            ox = (num + offset) / fab
        End If

        num = fa * dc - da * fc
        If (num < 0) Then
            oy = (num - offset) / fab
        Else
            oy = (num + offset) / fab
        End If

        ptx = New Point2D
        ptx.x = ox
        ptx.y = oy
        intersection.status = "INTERSECTION"
        intersection.pt = ptx
        Return intersection
    End Function

    ''' <summary>
    ''' Circle-circle intersection of the two arcs' full circles, filtered to points lying on both
    ''' arcs. Returns two points, one, or Nothing.
    ''' </summary>
    Function arc_intersection_with_arc(arc1 As ArcSegment, arc2 As ArcSegment) As Point2D()

        Dim r1, r2, d, x, y As Double
        Dim dp As Double
        Dim lnc As LineSegment
        Dim pt0, pt1 As Point2D
        Dim pta(1) As Point2D


        r1 = Math.Abs(arc1.r)
        r2 = Math.Abs(arc2.r)
        d = get_distance(arc1.cx, arc1.cy, arc2.cx, arc2.cy)

        ' x is the distance from arc 1's centre along the centre line to the common chord, and y
        ' is half the chord. Example: centres (0,0) and (6,0), both radii 5, give x 3 and y 4.
        x = (d ^ 2 - r2 ^ 2 + r1 ^ 2) / (2 * d)
        y = Math.Sqrt(r1 ^ 2 - x ^ 2)

        lnc = New LineSegment(arc1.cx, arc1.cy, arc2.cx, arc2.cy)
        lnc.set_vector()
        ' lnc.vect spans the centre distance d, so scaling by x/d moves ln1's start to the chord's
        ' midpoint, (3,0) in the example.
        dp = x / d
        Dim ln1 As New LineSegment(0, 0, 0, 0)
        ln1.vect = lnc.vect
        ln1.vect.x = ln1.vect.x * dp
        ln1.vect.y = ln1.vect.y * dp

        ln1.x1 = lnc.x1 + ln1.vect.x
        ln1.y1 = lnc.y1 + ln1.vect.y

        ln1.set_x2y2()
        Dim temp As Double
        ' This is the centre-to-centre vector rotated by 90 degrees. It is d long, so scaling by y/d
        ' makes it the half chord, and its two signs give the points on either side.
        temp = arc2.cx - arc1.cx
        ln1.vect.x = -(arc2.cy - arc1.cy)
        ln1.vect.y = temp

        ' In the example the rotated vector (0,6) scaled by 4/6 is (0,4), giving pt0 (3,4) and,
        ' after negation, pt1 (3,-4).
        dp = y / d
        ln1.vect.x = ln1.vect.x * dp
        ln1.vect.y = ln1.vect.y * dp
        ln1.set_x2y2()
        pt0 = New Point2D
        pt0.x = ln1.x2
        pt0.y = ln1.y2

        ln1.vect.x = -ln1.vect.x
        ln1.vect.y = -ln1.vect.y
        ln1.set_x2y2()
        pt1 = New Point2D
        pt1.x = ln1.x2
        pt1.y = ln1.y2

        Dim pt0_on_arcs, pt1_on_arcs As Boolean
        ' When the circles only touch, y is 0 and both candidates are the same point.
        If is_point_on_arc(pt0, arc1) And is_point_on_arc(pt0, arc2) Then pt0_on_arcs = True
        If is_point_on_arc(pt1, arc1) And is_point_on_arc(pt1, arc2) Then pt1_on_arcs = True
        arc_intersection_with_arc = Nothing
        ' Circles that don't meet make r1²-x² negative, so Sqrt yields NaN coordinates, and those
        ' points are rejected here.
        If (pt0.x.ToString = "NaN") Or (pt0.y.ToString = "NaN") Then pt0_on_arcs = False
        If (pt1.x.ToString = "NaN") Or (pt1.y.ToString = "NaN") Then pt1_on_arcs = False

        If (Not pt0_on_arcs) And (Not pt1_on_arcs) Then Return Nothing

        If pt0_on_arcs And pt1_on_arcs Then
            Dim ptp(1) As Point2D
            ptp(0) = pt0
            ptp(1) = pt1
            arc_intersection_with_arc = ptp
        Else
            Dim ptp(0) As Point2D
            If pt0_on_arcs Then ptp(0) = pt0
            If pt1_on_arcs Then ptp(0) = pt1
            arc_intersection_with_arc = ptp
        End If

    End Function

    ''' <summary>
    ''' Rebuilds a three-row path so that straight corners become arcs of bend_radius and too-tight
    ''' arcs are enlarged. Writes into the passed array while walking, then returns a newly sized
    ''' array.
    ''' </summary>
    Function add_curves_to_path(ptary)
        Dim temppath As New List(Of String)
        Dim j, i As Integer, d As Double
        Dim arc1 As ArcSegment, arc_ptary(,) As Double
        Dim ptq As Point2D

        'get points count
        j = UBound(ptary, 2) + 1

        ' A path with fewer than three points has no corner to round.
        If j < 3 Then Return ptary


        'step 1
        'add rounded corners
        Dim bend_radius = mod_public_items.bend_radius
        temppath.Clear()
        i = 0
        ' Each pass handles the segment starting at point i. Branches that emit an arc add 1 to i,
        ' and nextii adds another, so the arc's end point becomes the next start.
        While i <= UBound(ptary, 2) - 1

            If Not ptary(2, i + 1) = 0 Then
                ' An arc already at least bend_radius is kept as its start and centre. Its end is
                ' emitted as the next start.
                If Math.Abs(ptary(2, i + 1)) >= bend_radius Then
                    temppath.Add(add_n(ptary, i))
                    temppath.Add(add_n(ptary, i + 1))
                    i += 1
                Else

                    'don't draw round corner on first or last 3 points
                    If i = 0 Or i = UBound(ptary, 2) - 2 Then
                        temppath.Add(add_n(ptary, i))
                        temppath.Add(add_n(ptary, i + 1))
                        i += 1
                        GoTo nextii
                    End If

                    ' The arc is kept when another arc ends at its start (the centre of that arc
                    ' is at i-1) or starts at its end (centre at i+3).
                    If i > 1 And Not ptary(2, i - 1) = 0 Then
                        temppath.Add(add_n(ptary, i))
                        temppath.Add(add_n(ptary, i + 1))
                        i += 1
                        GoTo nextii
                    End If

                    If i < UBound(ptary, 2) - 3 And Not ptary(2, i + 3) = 0 Then
                        temppath.Add(add_n(ptary, i))
                        temppath.Add(add_n(ptary, i + 1))
                        i += 1
                        GoTo nextii
                    End If

                    'call drawsharpcorner()to get radius of corner
                    arc1 = New ArcSegment
                    arc1.x1 = ptary(0, i)
                    arc1.y1 = ptary(1, i)
                    arc1.cx = ptary(0, i + 1)
                    arc1.cy = ptary(1, i + 1)
                    arc1.r = Math.Abs(ptary(2, i + 1))
                    arc1.x2 = ptary(0, i + 2)
                    arc1.y2 = ptary(1, i + 2)

                    ' The corner where the arc's two tangents meet becomes the vertex for the
                    ' rebuilt, larger arc.
                    arc_ptary = drawsharpcorner(arc1)

                    ptq = New Point2D
                    ptq.x = arc_ptary(0, 1)
                    ptq.y = arc_ptary(1, 1)
                    ' Radii from bend_radius down toward the old radius are tried in 100 steps.
                    ' Example: bend 40 and radius 10 try 40, 39.7, 39.4 and so on, and the old arc
                    ' is kept if none fits.
                    d = bend_radius - arc1.r
                    d /= 100
                    Dim try_radius As Double = bend_radius
                    While try_radius > arc1.r
                        ' The neighbours before the arc start (i-1) and after its end (i+3) serve
                        ' as the far ends of the corner.
                        arc_ptary = DrawRoundedCorner(ptq.x, ptq.y, ptary(0, i - 1), ptary(1, i - 1), ptary(0, i + 3), ptary(1, i + 3), try_radius)
                        If arc_ptary Is Nothing Then
                            try_radius -= d
                        Else
                            Exit While
                        End If
                    End While
                    ' The old start point i is dropped in favour of the new arc's start and
                    ' centre. The new end overwrites point i+2, which the next pass treats as its
                    ' start.
                    If Not arc_ptary Is Nothing Then
                        For q As Integer = 0 To 1
                            temppath.Add(arc_ptary(0, q) & vbTab & arc_ptary(1, q) & vbTab & arc_ptary(2, q))
                        Next
                        ptary(0, i + 2) = arc_ptary(0, 2)
                        ptary(1, i + 2) = arc_ptary(1, 2)
                        ptary(2, i + 2) = arc_ptary(2, 2)
                        i += 1
                    Else
                        temppath.Add(add_n(ptary, i))
                        temppath.Add(add_n(ptary, i + 1))
                        i += 1
                    End If
                End If
            Else

                'z is 0, not an arc
                If i = UBound(ptary, 2) - 1 Then
                    ' The second-last point. The last point is appended after the loop.
                    temppath.Add(add_n(ptary, i))
                Else

                    ' Points i, i+1 and i+2 form a plain corner at i+1 only when i+2 is not an arc
                    ' centre.
                    If ptary(2, i + 2) = 0 Then

                        arc_ptary = DrawRoundedCorner(ptary(0, i + 1), ptary(1, i + 1), ptary(0, i), ptary(1, i), ptary(0, i + 2), ptary(1, i + 2), bend_radius)

                        If Not arc_ptary Is Nothing Then
                            temppath.Add(add_n(ptary, i))
                            For q As Integer = 0 To 1
                                temppath.Add(arc_ptary(0, q) & vbTab & arc_ptary(1, q) & vbTab & arc_ptary(2, q))
                            Next
                            ' Overwriting the corner with the arc's end makes it the start of the
                            ' next segment, so consecutive corners are rounded in a chain.
                            ptary(0, i + 1) = arc_ptary(0, 2)
                            ptary(1, i + 1) = arc_ptary(1, 2)
                            ptary(2, i + 1) = 0
                        Else
                            temppath.Add(add_n(ptary, i))
                        End If
                    Else
                        ' A corner at i+1 that leads into an existing arc is left sharp.
                        temppath.Add(add_n(ptary, i))
                    End If
                End If
            End If
nextii:     i += 1
        End While
        temppath.Add(add_n(ptary, UBound(ptary, 2)))

        'step 3
        'build output ptary
        ReDim ptary(2, temppath.Count - 1)
        Dim s As String()
        i = 0
        While i <= temppath.Count - 1
            ' Each entry was stored as tab-separated text and is parsed back with CDbl in the same
            ' culture it was written in.
            s = Split(temppath(i), vbTab)
            ptary(0, i) = CDbl(s(0))
            ptary(1, i) = CDbl(s(1))
            ptary(2, i) = CDbl(s(2))
            i += 1
        End While
        Return ptary

    End Function

    ''' <summary>
    ''' Formats column n as "x&lt;tab&gt;y&lt;tab&gt;third value", the text form used for temppath
    ''' entries.
    ''' </summary>
    Function add_n(ptary As Object, n As Integer) As String
        Return ptary(0, n) & vbTab & ptary(1, n) & vbTab & ptary(2, n)
    End Function
End Class
