' Builds an outline with a bend from a set of input points. The points are first reduced to their
' bounding box, and a closed rectangle is laid over that box. A bent tail is then attached a short
' distance past the box's right edge. The tail's geometry comes from form fields (bend_radius,
' extension, mode, set_angle, set_distance, bend_direction, bend_angle), so these must be set
' before the call. Each tail corner is placed in a local frame, passed through
' deg_ccw_rotation_about_pt, then shifted onto the outline.
Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Input ptary is indexed (coordinate, point), with coordinate 0 as x and 1 as y. Output is
    ''' laid out the other way round: 13 rows of (x, y, third value). If the bend is rejected, the
    ''' input array comes back unchanged.
    ''' </summary>
    Public Function get_new_ptary_with_bend(ByVal ptary As Object, ByVal r As Double) As Object
        '
        ' inserts a bend into an array of points
        '
        Dim new_ptary(12, 2) As Object

        ' The limits start at plus or minus 1e12 so the first point replaces them. An input whose
        ' second dimension is empty leaves them at these values.
        Dim Nftlx_lim As Double = 1000000000000.0
        Dim Nftly_lim As Double = 1000000000000.0
        Dim Nfbrx_lim As Double = -1000000000000.0
        Dim Nfbry_lim As Double = -1000000000000.0
        Dim h_offset As Double
        Dim x1_, y1_ As Double
        Dim pt_array() As Double
        ' Builds the bounding box: Nftlx_lim is min x, Nfbrx_lim is max x, Nftly_lim is min y and
        ' Nfbry_lim is max y.
        For j As Integer = 0 To UBound(ptary, 2)
            If (ptary(0, j) < Nftlx_lim) Then Nftlx_lim = ptary(0, j)
            If (ptary(0, j) > Nfbrx_lim) Then Nfbrx_lim = ptary(0, j)
            If (ptary(1, j) < Nftly_lim) Then Nftly_lim = ptary(1, j)
            If (ptary(1, j) > Nfbry_lim) Then Nfbry_lim = ptary(1, j)
        Next j

        ' A bend_radius over half of r is rejected; for example, r = 4 allows at most 2. On
        ' rejection UserConfirmed is set True before returning.
        If bend_radius > r / 2 Then
            Dim iff As MsgBoxResult = MsgBox("Selected Bend is Too Large!", vbCritical)
            Licensing.PcbHelpers.UserConfirmed = True
            Return ptary
        End If

        ' This scales a local copy, so the field keeps its value between calls.
        Dim bend_extension As Double = r * 2 * extension
        Dim dx As Double = Nfbrx_lim - Nftlx_lim
        Dim dy As Double = Nfbry_lim - Nftly_lim
        ' Doubled later, this equals max x minus min x, so the rectangle's left edge is its
        ' negative: for x from 2 to 10 the left edge is -8.
        Dim X_ext_needed As Double = (Nfbrx_lim - Nftlx_lim) / 2  ' amount of extension needed in x to clear the exit obstacle
        Dim Y_ext_needed As Double = (Nfbry_lim - Nftly_lim) / 2  ' amount of extension needed in y to clear the exit obstacle
        ' Example: r = 5 and dy = 4 give h = 3. When dy exceeds 2 * r, h is negative.
        Dim h As Double = (2 * r - dy) / 2   ' this is the perpendicular distance from the end of the arc to the box
        ' With set_angle 45, tan is 1, so h_offset equals h (3 in the example above). Any mode
        ' other than 0 or 1 leaves h_offset at 0.
        If (mode = 0) Then
            Dim angle_radians As Double = deg_to_rad(set_angle)
            Dim tanval As Double = Math.Tan(angle_radians)
            h_offset = h / tanval
        ElseIf mode = 1 Then
            h_offset = set_distance
        End If
        ' The 0.5 floor catches negative h, mode values other than 0 or 1, and steep angles. A
        ' set_angle of 0 makes tan zero, so Double division gives infinity, or NaN when h is 0;
        ' NaN fails this comparison and stays.
        If h_offset < 0.5 Then h_offset = 0.5
        ' x where the tail starts, h_offset past the box's right edge.
        Dim total_X_ext_needed As Double = Nfbrx_lim + h_offset

        ' When the box is taller than 2 * r, the rectangle spans y from -r to r; otherwise it uses
        ' the box's own y limits. Row 4 repeats row 0 to close the loop.
        If dy > 2 * r Then
            new_ptary(0, 0) = -(X_ext_needed * 2)
            new_ptary(0, 1) = r
            new_ptary(0, 2) = 0
            new_ptary(1, 0) = Nfbrx_lim
            new_ptary(1, 1) = r
            new_ptary(1, 2) = 0
            new_ptary(2, 0) = Nfbrx_lim
            new_ptary(2, 1) = -r
            new_ptary(2, 2) = 0
            new_ptary(3, 0) = -(X_ext_needed * 2)
            new_ptary(3, 1) = -r
            new_ptary(3, 2) = 0
            new_ptary(4, 0) = -(X_ext_needed * 2)
            new_ptary(4, 1) = r
            new_ptary(4, 2) = 0
        Else
            new_ptary(0, 0) = -(X_ext_needed * 2)    ' x
            new_ptary(0, 1) = Nfbry_lim    ' y
            new_ptary(0, 2) = 0

            new_ptary(1, 0) = Nfbrx_lim    ' x
            new_ptary(1, 1) = Nfbry_lim    ' y
            new_ptary(1, 2) = 0

            new_ptary(2, 0) = Nfbrx_lim    ' x
            new_ptary(2, 1) = Nftly_lim
            new_ptary(2, 2) = 0

            new_ptary(3, 0) = -(X_ext_needed * 2)
            new_ptary(3, 1) = Nftly_lim
            new_ptary(3, 2) = 0

            new_ptary(4, 0) = -(X_ext_needed * 2)
            new_ptary(4, 1) = Nfbry_lim
            new_ptary(4, 2) = 0
        End If


        ' Rows 5 and 12 are the tail's start edges at y = r and y = -r.
        new_ptary(5, 0) = total_X_ext_needed    'x
        new_ptary(5, 1) = r    'y
        new_ptary(5, 2) = 0


        ' Only the exact string "Down" takes this branch; any other value, including empty, takes
        ' the Up branch.
        If bend_direction = "Down" Then
            'add a bend to the middle of the pcb ....
            '
            new_ptary(6, 0) = total_X_ext_needed    ' x
            ' Rows 6 and 11 sit where the local origin lands, (total_X_ext_needed, -bend_radius),
            ' and are the only rows with a nonzero third value.
            new_ptary(6, 1) = -bend_radius
            new_ptary(6, 2) = bend_radius + r
            x1_ = 0
            y1_ = bend_radius + r
            ' Rows 7 and 10 are the arc ends at local x = 0, and rows 8 and 9 are at local x =
            ' bend_extension. The inner and outer edges sit bend_radius ± r from the centre.
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, 180 - bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ -= bend_radius
            new_ptary(7, 0) = x1_    ' // end of arc
            new_ptary(7, 1) = y1_
            new_ptary(7, 2) = 0    '
            ' bend_extension sets the tail length along local x; for example, r = 5 and extension
            ' = 1.5 give 15.
            x1_ = bend_extension
            y1_ = bend_radius + r
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, 180 - bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ -= bend_radius
            new_ptary(8, 0) = x1_    ' // end of top of pcb bend
            new_ptary(8, 1) = y1_
            new_ptary(8, 2) = 0    '
            x1_ = bend_extension
            y1_ = bend_radius - r
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, 180 - bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ -= bend_radius
            new_ptary(9, 0) = x1_
            new_ptary(9, 1) = y1_
            new_ptary(9, 2) = 0
            x1_ = 0.0
            y1_ = bend_radius - r
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, 180 - bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ -= bend_radius
            new_ptary(10, 0) = x1_    ' // end of arc
            new_ptary(10, 1) = y1_
            new_ptary(10, 2) = 0
            new_ptary(11, 0) = total_X_ext_needed
            new_ptary(11, 1) = -bend_radius
            new_ptary(11, 2) = (bend_radius - r) * 2
        Else
            '
            ' case of bend down at start of bend ...
            ' modified this case to bend UP
            new_ptary(6, 0) = total_X_ext_needed
            ' This branch mirrors Down: rotation by bend_angle itself, local y at -bend_radius
            ' plus or minus r, and a shift of +bend_radius in y. The third values of rows 6 and 11
            ' swap compared with Down.
            new_ptary(6, 1) = bend_radius
            new_ptary(6, 2) = (bend_radius - r) * 2
            x1_ = 0
            y1_ = -bend_radius + r
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ += bend_radius
            new_ptary(7, 0) = x1_
            new_ptary(7, 1) = y1_
            new_ptary(7, 2) = 0
            x1_ = bend_extension
            y1_ = -bend_radius + r
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ += bend_radius
            new_ptary(8, 0) = x1_
            new_ptary(8, 1) = y1_
            new_ptary(8, 2) = 0
            x1_ = bend_extension
            y1_ = -bend_radius - r
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ += bend_radius
            new_ptary(9, 0) = x1_
            new_ptary(9, 1) = y1_
            new_ptary(9, 2) = 0
            x1_ = 0
            y1_ = -bend_radius - r
            pt_array = deg_ccw_rotation_about_pt(x1_, y1_, bend_angle)
            x1_ = pt_array(0)
            y1_ = pt_array(1)
            x1_ += total_X_ext_needed
            y1_ += bend_radius
            new_ptary(10, 0) = x1_
            new_ptary(10, 1) = y1_
            new_ptary(10, 2) = 0
            new_ptary(11, 0) = total_X_ext_needed
            new_ptary(11, 1) = bend_radius
            new_ptary(11, 2) = bend_radius + r
        End If
        ' Row 12 returns the outline to the tail's lower start edge.
        new_ptary(12, 0) = total_X_ext_needed
        new_ptary(12, 1) = -r
        new_ptary(12, 2) = 0

        Return new_ptary
    End Function

End Class
End Namespace
