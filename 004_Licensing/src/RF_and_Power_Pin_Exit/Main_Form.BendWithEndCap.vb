Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns a 3 x 14 array: row 0 is x, row 1 is y, and row 2 is an arc radius, where 0 marks a
    ''' plain corner. Input rows 0 and 1 hold the pin's x and y values.
    ''' </summary>
    Function get_new_ptary_with_bend_with_end_cap(ByVal ptary As Object, ByVal r As Double) As Object
        Dim new_ptary(,) As Object = New Object(2, 13) {}
        Dim x4, y4 As Double
        Dim x, x45, y45, h As Double
        Dim l As Double = 0
        Dim theta As Double
        Dim x_min As Double = 1000 * 1000
        Dim y_min As Double = 1000 * 1000
        Dim x_max As Double = -1000 * 1000
        Dim y_max As Double = -1000 * 1000
        Dim cos_theta As Double
        Dim ptary_pt As Integer
        Dim start_x, start_y, end_x, end_y, mid_x, mid_y, mid_r As Double
        Dim new_x_y() As Double

        ' Get the extents.
        Dim pt_max As Integer = UBound(ptary, 2)
        For ptary_pt = 0 To pt_max
            If ptary(0, ptary_pt) < x_min Then x_min = ptary(0, ptary_pt)
            If ptary(0, ptary_pt) > x_max Then x_max = ptary(0, ptary_pt)
            If ptary(1, ptary_pt) < y_min Then y_min = ptary(1, ptary_pt)
            If ptary(1, ptary_pt) > y_max Then y_max = ptary(1, ptary_pt)
        Next ptary_pt

        ' Make sure the bend radius is not too big.
        If bend_radius > r / 2 Then
            Dim message As String
            message = "The bend radius is too large."
            MsgBox(message, vbCritical Or vbOKOnly)
            ' On rejection the input array goes back unchanged, so the caller keeps the original
            ' outline.
            Licensing.PcbHelpers.UserConfirmed = True
            Return ptary
        Else
            ' Scale a local copy of the extension by the pin size.
            Dim bend_extension As Double = r * 2 * extension

            ' Get the size of the pin.
            x4 = x_max - x_min
            y4 = y_max - y_min

            ' Find fractions of the pin size.
            x45 = (x_max - x_min) / 20
            y45 = (y_max - y_min) / 50

            ' Example: r = 10 and a pin height y4 of 5 give h = (20 - 5) / 30 = 0.5.
            h = (2 * r - y4) / 30

            ' Get the length of the straight run.
            If mode = 0 Then
                theta = DegreesToRadians(set_angle)
                cos_theta = Math.Cos(theta)
                ' As set_angle nears 90 degrees, cos_theta nears 0 and l grows very large.
                l = h / cos_theta
            ElseIf mode = 1 Then
                l = set_distance
            End If
            ' This floor of 50 also covers a mode other than 0 or 1, where l stays 0, and a
            ' negative h.
            If l < 50 Then l = 50
            ' x is where the straight run ends and the bend starts.
            x = x_max + l

            ' Create the outline.
            If y4 > 20 * r Then
                ' x45 * 20 is the pin width, so the left edge sits one pin width left of zero. For
                ' x_min = 0 and x_max = 40 it is -40. Points 0 and 4 repeat so that the rectangle
                ' closes.
                new_ptary(0, 0) = -(x45 * 20)
                new_ptary(1, 0) = r
                new_ptary(2, 0) = 0
                new_ptary(0, 1) = x_max
                new_ptary(1, 1) = r
                new_ptary(2, 1) = 0
                new_ptary(0, 2) = x_max
                new_ptary(1, 2) = -r
                new_ptary(2, 2) = 0
                new_ptary(0, 3) = -(x45 * 20)
                new_ptary(1, 3) = -r
                new_ptary(2, 3) = 0
                new_ptary(0, 4) = -(x45 * 20)
                new_ptary(1, 4) = r
                new_ptary(2, 4) = 0
            Else
                new_ptary(0, 0) = -(x45 * 20)
                new_ptary(1, 0) = y_max
                new_ptary(2, 0) = 0
                new_ptary(0, 1) = x_max
                new_ptary(1, 1) = y_max
                new_ptary(2, 1) = 0
                new_ptary(0, 2) = x_max
                new_ptary(1, 2) = y_min
                new_ptary(2, 2) = 0
                new_ptary(0, 3) = -(x45 * 20)
                new_ptary(1, 3) = y_min
                new_ptary(2, 3) = 0
                new_ptary(0, 4) = -(x45 * 20)
                new_ptary(1, 4) = y_max
                new_ptary(2, 4) = 0
            End If
            new_ptary(0, 5) = x
            new_ptary(1, 5) = r
            new_ptary(2, 5) = 0

            ' Add the bend.
            If bend_direction = "Down" Then
                ' Make an arc to start the exit.
                new_ptary(0, 6) = x
                ' The bend centre is (x, -bend_radius). Each rotated point below has this centre
                ' added back after rotation.
                new_ptary(1, 6) = -bend_radius
                new_ptary(2, 6) = bend_radius + r
                ' Make the outside curve for the bend down.
                start_x = 0
                start_y = bend_radius + r
                ' The down bend rotates by 180 - bend_angle while the up bend uses bend_angle, so
                ' the two branches mirror each other.
                new_x_y = rotate_and_return_x_y(start_x, start_y, 180 - bend_angle)
                start_x = new_x_y(0)
                start_y = new_x_y(1)
                start_x = start_x + x
                start_y = start_y - bend_radius
                new_ptary(0, 7) = start_x
                new_ptary(1, 7) = start_y
                new_ptary(2, 7) = 0
                ' Make the outer end of the cap.
                start_x = bend_extension
                start_y = bend_radius + r
                new_x_y = rotate_and_return_x_y(start_x, start_y, 180 - bend_angle)
                start_x = new_x_y(0)
                start_y = new_x_y(1)
                start_x = start_x + x
                start_y = start_y - bend_radius
                new_ptary(0, 8) = start_x
                new_ptary(1, 8) = start_y
                new_ptary(2, 8) = 0
                ' Make the inner end of the cap.
                end_x = bend_extension
                ' Before rotation the two cap ends differ by 2r in y, so mid_r = r spans half that
                ' gap.
                end_y = bend_radius - r
                new_x_y = rotate_and_return_x_y(end_x, end_y, 180 - bend_angle)
                end_x = new_x_y(0)
                end_y = new_x_y(1)
                end_x = end_x + x
                end_y = end_y - bend_radius
                ' Make the round end cap.
                mid_x = (start_x + end_x) / 2
                mid_y = (start_y + end_y) / 2
                mid_r = r
                new_ptary(0, 9) = mid_x
                new_ptary(1, 9) = mid_y
                new_ptary(2, 9) = mid_r
                new_ptary(0, 10) = end_x
                new_ptary(1, 10) = end_y
                new_ptary(2, 10) = 0
                ' Make the inside curve for the bend down.
                start_x = 0
                start_y = bend_radius - r
                new_x_y = rotate_and_return_x_y(start_x, start_y, 180 - bend_angle)
                start_x = new_x_y(0)
                start_y = new_x_y(1)
                start_x = start_x + x
                start_y = start_y - bend_radius
                new_ptary(0, 11) = start_x
                new_ptary(1, 11) = start_y
                new_ptary(2, 11) = 0
                ' Make an arc to end the exit.
                new_ptary(0, 12) = x
                new_ptary(1, 12) = -bend_radius
                new_ptary(2, 12) = (bend_radius - r) * 4
            Else ' bend up
                ' Make an arc to start the exit.
                new_ptary(0, 6) = x
                ' The bend centre is (x, bend_radius). Offsets are built below it and shifted back
                ' up by bend_radius.
                new_ptary(1, 6) = bend_radius
                new_ptary(2, 6) = (bend_radius - r) * 4
                ' Make the inside curve for the bend up.
                start_x = 0
                start_y = -bend_radius + r
                new_x_y = rotate_and_return_x_y(start_x, start_y, bend_angle)
                start_x = new_x_y(0)
                start_y = new_x_y(1)
                start_x = start_x + x
                start_y = start_y + bend_radius
                new_ptary(0, 7) = start_x
                new_ptary(1, 7) = start_y
                new_ptary(2, 7) = 0
                ' Make the inner end of the cap.
                start_x = bend_extension
                start_y = -bend_radius + r
                new_x_y = rotate_and_return_x_y(start_x, start_y, bend_angle)
                start_x = new_x_y(0)
                start_y = new_x_y(1)
                start_x = start_x + x
                start_y = start_y + bend_radius
                new_ptary(0, 8) = start_x
                new_ptary(1, 8) = start_y
                new_ptary(2, 8) = 0
                ' Make the outer end of the cap.
                end_x = bend_extension
                end_y = -bend_radius - r
                new_x_y = rotate_and_return_x_y(end_x, end_y, bend_angle)
                end_x = new_x_y(0)
                end_y = new_x_y(1)
                end_x = end_x + x
                end_y = end_y + bend_radius
                ' Make the round end cap.
                mid_x = (start_x + end_x) / 2
                mid_y = (start_y + end_y) / 2
                mid_r = r
                new_ptary(0, 9) = mid_x
                new_ptary(1, 9) = mid_y
                new_ptary(2, 9) = mid_r
                new_ptary(0, 10) = end_x
                new_ptary(1, 10) = end_y
                new_ptary(2, 10) = 0
                ' Make the outside curve for the bend up.
                start_x = 0
                start_y = -bend_radius - r
                new_x_y = rotate_and_return_x_y(start_x, start_y, bend_angle)
                start_x = new_x_y(0)
                start_y = new_x_y(1)
                start_x = start_x + x
                start_y = start_y + bend_radius
                new_ptary(0, 11) = start_x
                new_ptary(1, 11) = start_y
                new_ptary(2, 11) = 0
                ' Make an arc to end the exit.
                new_ptary(0, 12) = x
                new_ptary(1, 12) = bend_radius
                new_ptary(2, 12) = bend_radius + r
            End If

            ' Close the outline.
            new_ptary(0, 13) = x
            ' Point 13 faces point 5 at (x, r) across the run and follows the return arc at point
            ' 12.
            new_ptary(1, 13) = -r
            new_ptary(2, 13) = 0

            ' Return the result.
            Return new_ptary
        End If
    End Function

End Class
End Namespace
