#Region "Imports"

Imports add_shield_walls.Automation_Module
Imports add_shield_walls.mod_public_items
Imports System.Text
Imports MGCPCB

#End Region ' Imports

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

#Region "Member variables"
#End Region ' Member variables


#Region "Functions and Subs to handle various events"

    ''' <summary>
    ''' Splits each selected non-circle user-layer graphic into two graphics, leaving a gap around
    ''' the point on its outline nearest the selected circle.
    ''' </summary>
    Public Sub remove_gates()
        Dim ug As UserLayerGfx
        Dim circle_x_global As Double
        Dim circle_y_global As Double

        ' get list of selected usergfxs
        Dim ulgs As UserLayerGfxs
        ulgs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*", True)

        ' the selected circle marks the center of the gate opening
        Dim found_circle As Boolean = False

        ' Every circle overwrites the center, so with several circles selected, only the last one
        ' enumerated defines the gate.
        For Each ug In ulgs
            Dim g As Geometry = ug.Geometry

            If g.IsCircle = True Then
                circle_x_global = g.CircleX(EPcbUnit.epcbUnitCurrent)
                circle_y_global = g.CircleY(EPcbUnit.epcbUnitCurrent)
                found_circle = True
            End If

        Next

        If found_circle = False Then
            MsgBox(
                "You must select at least one circle on a userlayer to define the location of the center of the gate opening.")
            Exit Sub
        End If

        Dim ord_pt_ary
        Dim idx_circle As Integer
        Dim i As Integer
        Dim x, y As Double
        Dim obe As Double

        Dim new_pt_ary
        Dim new_pt_ary2
        Dim msg As String

        For Each ug In ulgs

            Dim g As Geometry = ug.Geometry
            ord_pt_ary = g(EPcbUnit.epcbUnitCurrent)
            Debug.Print(vbCrLf & vbCrLf)
            Debug.Print("original ptary")
            For i = 0 To UBound(ord_pt_ary, 2)
                Debug.Print(ord_pt_ary(0, i) & vbTab & ord_pt_ary(1, i) & vbTab & ord_pt_ary(2, i))
            Next i

            If g.IsCircle = True Then
                ' Circles only mark the gate center and are never cut.
                GoTo next_iteration
            End If

            ' find the closest point
            obe = 1.0E+14

            ' obe starts at 1e14 so the first candidate vertex always replaces it.
            For i = 0 To UBound(ord_pt_ary, 2)
                ' Only vertices whose third value is 0 can become the nearest point.
                If ord_pt_ary(2, i) = 0 Then
                    x = ord_pt_ary(0, i)
                    y = ord_pt_ary(1, i)

                    ' get distance between circle and geometry points
                    Dim dist As Double = get_distance(x, y, circle_x_global, circle_y_global)
                    If dist < obe Then
                        idx_circle = i
                        obe = dist
                    End If
                End If
            Next i

            Dim pt_x, pt_y As Double

            pt_x = ord_pt_ary(0, idx_circle)
            pt_y = ord_pt_ary(1, idx_circle)
            Debug.Print(vbCrLf & "The closest point is at " & pt_x & "," & pt_y)

            ' decide whether to use the preceding or following segment
            Dim m_x, m_y As Double

            ' compare whether the following or preceding segment's midpoint is closer to the circle
            If UBound(ord_pt_ary, 2) >= idx_circle + 2 AndAlso Not (ord_pt_ary(2, idx_circle + 1) = 0) Then
                ' Go straight to the preceding segment when the point after the nearest vertex has
                ' a nonzero third value. If instead the point before it has a nonzero third value,
                ' the branch below lets control fall through to the following segment. A start or
                ' end point has no straight segment on that side, so the graphic is left as it is.
                If idx_circle = 0 Then GoTo next_iteration
                GoTo use_preceding_segment
            ElseIf idx_circle >= 2 AndAlso Not (ord_pt_ary(2, idx_circle - 1) = 0) Then
                If idx_circle = UBound(ord_pt_ary, 2) Then GoTo next_iteration
            ElseIf idx_circle = 0 Then
                ' at the start point
                Debug.Print("going to use following segment because ixd is the start point.")
            ElseIf idx_circle = UBound(ord_pt_ary, 2) Then
                ' at the endpoint
                Debug.Print("going to use_preceding_segment because idx is at the endpoint")
                GoTo use_preceding_segment
            Else
                m_x = (pt_x + ord_pt_ary(0, idx_circle + 1)) / 2
                m_y = (pt_y + ord_pt_ary(1, idx_circle + 1)) / 2
                Dim d1 As Double = get_distance(circle_x_global, circle_y_global, m_x, m_y)

                Dim m_x1, m_y1 As Double
                m_x1 = (pt_x + ord_pt_ary(0, idx_circle - 1)) / 2
                m_y1 = (pt_y + ord_pt_ary(1, idx_circle - 1)) / 2
                Dim d2 As Double = get_distance(circle_x_global, circle_y_global, m_x1, m_y1)

                If d1 >= d2 Then
                    GoTo use_preceding_segment
                End If
            End If

' Reached when no branch above jumps away: at index 0, when the preceding point has a nonzero
' third value, or when the following segment's midpoint is nearer the circle.
use_following_segment:
            Debug.Print(vbCrLf & vbCrLf & "Using following segment")
            ' first get the angle of the line from idx_circle to the following point
            Dim a As Double
            Dim x1, y1 As Double
            x1 = ord_pt_ary(0, idx_circle + 1)
            y1 = ord_pt_ary(1, idx_circle + 1)

            a = get_angle_in_radians(pt_x, pt_y, x1, y1)
            Debug.Print("a is " & a & " (radians)")

            Dim s1, s2 As Double
            Dim h As Double

            Dim a1, a2 As Double

            ' this finds the angle between the start point and the circle
            a1 = get_angle_in_radians(pt_x, pt_y, circle_x_global, circle_y_global)
            Debug.Print("a1 is " & a1 & " (radians)")

            ' this is the included angle
            a2 = Math.Abs(a1 - a)
            ' Taking the absolute value, or being off by 2π, does not change Cos(a2) below.
            Debug.Print("the included angle a2 is " & a2 & " (radians)")
            ' this is the distance from the start point to the circle
            h = get_distance(pt_x, pt_y, circle_x_global, circle_y_global)

            ' h * Cos(a2) is the distance from the vertex, along the segment, to the foot of the
            ' perpendicular from the circle center. The gap between the two new ends is
            ' gate_opening + wall_thickness wide, centered there. Example: h = 10, a2 = 0,
            ' gate_opening = 4, wall_thickness = 2 gives s1 = 7 and s2 = 13.
            s1 = h * Math.Cos(a2) - gate_opening / 2 - wall_thickness / 2
            s2 = h * Math.Cos(a2) + gate_opening / 2 + wall_thickness / 2

            ' convert to degrees
            Dim a_d As Double = convert_to_degrees(a)
            Debug.Print("after conversion, a is  " & a_d)

            ' get x and y of coordinates rotated -a
            Dim p_ary() As Double

            Dim g21d, g22d As Double
            ' The point (s, 0) is turned by the segment angle and shifted to the vertex, so both
            ' gate ends lie on the segment line.
            p_ary = get_rotated_coordinate(s1, 0, a_d)
            g21d = Math.Round(p_ary(0), 5) + pt_x
            g22d = Math.Round(p_ary(1), 5) + pt_y

            ' now do the same thing for the x and y of coordinates rotated +a
            Dim g11d, g12d As Double
            p_ary = get_rotated_coordinate(s2, 0, a_d)
            g11d = Math.Round(p_ary(0), 5) + pt_x
            g12d = Math.Round(p_ary(1), 5) + pt_y

            Dim ul_emp As UserLayer
            ul_emp = doc.FindUserLayer("ARX_SANDBOX")
            ' create a point array with two points in it
            Dim sandbox_pt_ary(2, 1)

            sandbox_pt_ary(0, 0) = g21d
            sandbox_pt_ary(1, 0) = g22d
            sandbox_pt_ary(2, 0) = 0

            sandbox_pt_ary(0, 1) = g11d
            sandbox_pt_ary(1, 1) = g12d
            sandbox_pt_ary(2, 1) = 0

            ' The first piece is vertices 0..idx_circle plus the near gate end. The second piece
            ' is the far gate end plus vertices idx_circle+1..end.
            ReDim new_pt_ary(2, idx_circle + 1)
            ReDim new_pt_ary2(2, UBound(ord_pt_ary, 2) - idx_circle)

            Dim j As Integer

            For j = 0 To idx_circle
                new_pt_ary(0, j) = ord_pt_ary(0, j)
                new_pt_ary(1, j) = ord_pt_ary(1, j)
                new_pt_ary(2, j) = ord_pt_ary(2, j)
            Next j

            new_pt_ary(0, idx_circle + 1) = g21d
            new_pt_ary(1, idx_circle + 1) = g22d
            new_pt_ary(2, idx_circle + 1) = 0

            new_pt_ary2(0, 0) = g11d
            new_pt_ary2(1, 0) = g12d
            new_pt_ary2(2, 0) = 0

            Dim k As Integer
            k = 1
            For j = idx_circle + 1 To UBound(ord_pt_ary, 2)
                new_pt_ary2(0, k) = ord_pt_ary(0, j)
                new_pt_ary2(1, k) = ord_pt_ary(1, j)
                new_pt_ary2(2, k) = ord_pt_ary(2, j)
                k += 1
            Next j

            GoTo next_step

use_preceding_segment:

            Debug.Print(vbCrLf & vbCrLf & "Using preceding segment")
            ' first get the angle of the line from idx_circle to the previous point
            a = get_angle_in_radians(pt_x, pt_y, ord_pt_ary(0, idx_circle - 1),
                                     ord_pt_ary(1, idx_circle - 1))
            Debug.Print("a is " & a)
            x1 = ord_pt_ary(0, idx_circle - 1)
            y1 = ord_pt_ary(1, idx_circle - 1)

            ' this finds the angle between the start point and the circle
            a1 = get_angle_in_radians(pt_x, pt_y, circle_x_global, circle_y_global)
            Debug.Print("a1 is " & a1)

            ' this is the included angle
            a2 = Math.Abs(a1 - a)
            Debug.Print("the included angle a2 is " & a2)
            ' this is the distance from the start point to the circle
            h = get_distance(pt_x, pt_y, circle_x_global, circle_y_global)

            ' Here the direction angle points back toward the previous point, so the signs are
            ' swapped. The larger s1 lands nearer the previous point and ends the first piece; the
            ' smaller s2 starts the second piece.
            s1 = h * Math.Cos(a2) + gate_opening / 2 + wall_thickness / 2
            s2 = h * Math.Cos(a2) - gate_opening / 2 - wall_thickness / 2

            ' convert to degrees
            a_d = convert_to_degrees(a)
            Debug.Print("after conversion, a is  " & a_d)

            ' get x and y of coordinates rotated -a
            p_ary = get_rotated_coordinate(s1, 0, a_d)
            g11d = p_ary(0) + pt_x
            g12d = p_ary(1) + pt_y
            Debug.Print("g1: " & g11d & "," & g12d)

            ' now do the same thing for the x and y of coordinates rotated +a
            p_ary = get_rotated_coordinate(s2, 0, a_d)
            g21d = p_ary(0) + pt_x
            g22d = p_ary(1) + pt_y
            Debug.Print("g2: " & g21d & "," & g22d)

            ' execute a loop here to write values from ptary to the ord_ptary_s array
            ReDim new_pt_ary(2, idx_circle)
            ' The first piece drops the nearest vertex and ends at g1. The second piece starts at
            ' g2 and keeps the nearest vertex onward.
            For i = 0 To idx_circle - 1
                new_pt_ary(0, i) = ord_pt_ary(0, i)
                new_pt_ary(1, i) = ord_pt_ary(1, i)
                new_pt_ary(2, i) = ord_pt_ary(2, i)
            Next i

            new_pt_ary(0, idx_circle) = g11d
            new_pt_ary(1, idx_circle) = g12d
            new_pt_ary(2, idx_circle) = 0

            ReDim new_pt_ary2(2, UBound(ord_pt_ary, 2) - idx_circle + 1)
            new_pt_ary2(0, 0) = g21d
            new_pt_ary2(1, 0) = g22d
            new_pt_ary2(2, 0) = 0

            k = 1
            For j = idx_circle To UBound(ord_pt_ary, 2)
                new_pt_ary2(0, k) = ord_pt_ary(0, j)
                new_pt_ary2(1, k) = ord_pt_ary(1, j)
                new_pt_ary2(2, k) = ord_pt_ary(2, j)
                k += 1
            Next j

next_step:

            Dim new_geometry_point_count As Integer
            new_geometry_point_count = UBound(new_pt_ary, 2) + 1

            Dim new_geoemtry_point_count2 As Integer
            new_geoemtry_point_count2 = UBound(new_pt_ary2, 2) + 1

            ' need to get the linewidth before for it gets replaced by the step before
            Dim ln_wid As Double
            ln_wid = ug.Geometry.LineWidth(EPcbUnit.epcbUnitCurrent)

            ' Take the layer from the original before it is deleted below.
            ul_emp = ug.UserLayer

            ' make a replacement geometry for the existing geoemtry
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                Try
                    ' The delete and both puts share one transaction, so they are committed
                    ' together by TransactionEnd(True).
                    ug.Delete()
                    ug = Nothing
                    ug = doc.PutUserLayerGfx(ul_emp, ln_wid, new_geometry_point_count, new_pt_ary, False, Nothing, EPcbUnit.epcbUnitCurrent)
                    ug = Nothing
                    ug = doc.PutUserLayerGfx(ul_emp, ln_wid, new_geoemtry_point_count2, new_pt_ary2, False, Nothing, EPcbUnit.epcbUnitCurrent)
                Catch ex As Exception
                    msg = "That didn't work.  The segment you tried to add the RF Gate to is probably too short."
                    msg &= vbCrLf & vbCrLf
                    msg &= "You can either move the gate or try to make the segment longer. "
                    msg &= "Do one of those and try again."
                    MsgBox(msg)
                    ' On failure the transaction ends with False, and the remaining selected
                    ' graphics are not processed.
                    doc.TransactionEnd(False)
                    Exit Sub
                End Try

                doc.TransactionEnd(True)
            End If
next_iteration:
        Next
    End Sub

    Public Sub save_board_outline()
        ' traverse the object, reading the values into a point array
        Dim bol As BoardOutline
        bol = doc.BoardOutline
        Dim bg As Geometry
        bg = bol.Geometry
        Dim bp
        ' Coordinates are in the current unit, so the unit must be the same when the file is
        ' restored.
        bp = bg(EPcbUnit.epcbUnitCurrent)

        Dim bp_string As New StringBuilder
        bp_string.Length = 0

        Dim i As Integer
        ' One line per point: x, y and the third value, separated by tabs, which is the format
        ' restore_board_outline splits.
        For i = 0 To UBound(bp, 2)
            bp_string.AppendLine(bp(0, i) & vbTab & bp(1, i) & vbTab & bp(2, i))
        Next
        ' save it to a file
        save_file(bp_string.ToString, "Save the Board Outline file:", "")
    End Sub

    Public Sub restore_board_outline()
        ' read the select file into an arraylist
        Dim board_outline_info As New ArrayList
        board_outline_info = read_user_select_file("Open the Board Outline file:", "")
        If board_outline_info.Count = 0 Then
            Exit Sub
        End If

        ' ArrayList.Remove drops only the first matching entry.
        board_outline_info.Remove("")
        board_outline_info.Remove(" ")

        ' create a point array to hold the board outline coordinates
        Dim board_outline_points
        ' Count is at least 1 here, because an empty list exits above.
        ReDim board_outline_points(2, board_outline_info.Count - 1)
        Dim pts() As String
        Dim i As Integer
        For i = 0 To board_outline_info.Count - 1
            ' Each line needs at least three tab-separated fields.
            pts = Split(board_outline_info(i), vbTab)
            board_outline_points(0, i) = CDbl(pts(0))
            board_outline_points(1, i) = CDbl(pts(1))
            board_outline_points(2, i) = CDbl(pts(2))
        Next i

        ' write the points to the board outline
        Dim npts As Integer
        Try

            ' create a new geometry for the new points
            npts = board_outline_info.Count
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                doc.PutBoardOutline(npts, board_outline_points, 0, EPcbUnit.epcbUnitCurrent)
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            doc.TransactionEnd(False)
        End Try

    End Sub

    Public Sub set_cutout_clearance()
        ' Mode 0 saves the offsets before zeroing them. Entering mode 0 twice without mode 1 in
        ' between overwrites the saved values with 0. Other modes change nothing.
        Select Case shield_mode
            Case 0
                route_border_offset_save = route_border_offset
                route_border_offset = 0

                cutout_clearance_save = cutout_clearance
                cutout_clearance = 0
            Case 1
                route_border_offset = route_border_offset_save
                txt_route_border_offset.Text = route_border_offset

                cutout_clearance = cutout_clearance_save
                txt_wall_cutout_clearance.Text = cutout_clearance

        End Select
    End Sub

    Public Sub add_curves_to_userlayergfx(ByVal ulg As UserLayerGfx)
        Dim ln_wid As Double
        Dim pts
        Dim n_pts As Integer
        Dim new_ulg As UserLayerGfx

        Dim ul As UserLayer
        ul = ulg.UserLayer

        ' Width, layer and points are read while the original still exists.
        ln_wid = ulg.Geometry.LineWidth(EPcbUnit.epcbUnitCurrent)
        pts = ulg.Geometry.Item(EPcbUnit.epcbUnitCurrent)
        pts = add_curves_to_path(pts)
        n_pts = UBound(pts, 2) + 1

        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
            new_ulg = doc.PutUserLayerGfx(ul, ln_wid, n_pts, pts, False, Nothing, EPcbUnit.epcbUnitCurrent)
            doc.TransactionEnd(True)
        End If

        ' The delete runs in its own transaction, after and separately from the put above.
        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
            ulg.Delete()
            doc.TransactionEnd(True)
        End If
    End Sub

#End Region ' Functions and Subs to handle various events


#Region "Generic Functions and Subs"

    ''' <summary>
    ''' A lone "." or empty text counts as numeric, so a field that is partly typed or cleared is
    ''' not rejected.
    ''' </summary>
    Public Function verify_numeric_input(ByVal c As Control) As Boolean
        Dim i_is_numeric As Boolean = True

        ' check to see if it has something in it
        If c.Text = "." Then
            Return i_is_numeric
        ElseIf c.Text = "" Then
            Return i_is_numeric
        End If

        If Not IsNumeric(c.Text) Then
            i_is_numeric = False
        End If

        Return i_is_numeric
    End Function

#End Region 'Generic Functions and Subs


#Region "Event Handlers"

    Public Sub Cmd_quitClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_quit.Click
        Me.Close()
    End Sub

    Public Sub Chk_topmostCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chk_topmost.CheckedChanged
        If chk_topmost.Checked Then
            Me.TopMost = True
        Else
            Me.TopMost = False
        End If
    End Sub

    Public Sub Cmd_add_edge_contoursClick(sender As Object, e As EventArgs)

        ' TopMost is cleared so this form does not stay above the form being shown.
        Me.TopMost = False
        contour_mode = 1 ' edge contour
        frm_get_hole_name.Show()

    End Sub

    Public Sub Cmd_add_inside_contourClick(sender As Object, e As EventArgs)

        Me.TopMost = False
        contour_mode = 2 ' interior contour
        frm_get_hole_name.Show()

    End Sub

    Public Sub Cmd_add_wallClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_add_wall.Click
        If MessageBox.Show(Me, "Do you want to save the PCB?", "Save?", MessageBoxButtons.YesNo,
                           MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            lbl_status.Text = "Saving PCB . . ."
            ' DoEvents lets the status label repaint before the save and add_walls block the UI
            ' thread.
            System.Windows.Forms.Application.DoEvents()
            doc.Save()
        End If
        lbl_status.Text = "Adding Walls . . ."
        System.Windows.Forms.Application.DoEvents()
        add_walls()
    End Sub

    Public Sub Cmd_add_curves_to_pathClick(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles cmd_add_curves_to_path.Click
        Dim ulgs As UserLayerGfxs
        ulgs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*", True)

        Dim ug As UserLayerGfx

        For Each ug In ulgs
            add_curves_to_userlayergfx(ug)
        Next
    End Sub

#End Region ' Event Handlers

End Class
