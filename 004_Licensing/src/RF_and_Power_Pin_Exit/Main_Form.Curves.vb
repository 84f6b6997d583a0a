' Builds a closed outline for a pin from the pin's existing point array and its width, for use as
' curved pin-exit geometry. The single method works in mils and restores the document's unit
' before each return. It finds the bounding box of the input points and derives a circle radius
' and two x offsets from fixed angles. It then places fourteen points that mirror each other about
' the box's vertical centre and writes them in a fixed order into a three-row array. If the box
' height fails the size check, the input array is returned unchanged and the user-confirmed flag
' is cleared.
Option Compare Text

Imports System.Math
Imports System.Drawing.Drawing2D
Imports Licensing
Imports MGCPCB

Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects ptary with x values in row 0 and y values in row 1, one point per column; the result
    ''' uses the same layout, with row 2 holding each point's curve value.
    ''' </summary>
    Public Function get_new_ptary_curves(ByVal ptary As Object, ByVal pin As Pin) As Object
        ' Sized so that rows 0 to 2 and columns 0 to 14 can be filled, which is 15 points.
        Dim ptary1(,) As Object = PcbHelpers.magic_array(2, 14)
        Dim y_mid_perp As Double, circle_rad As Double, x_mid_perp As Double
        Dim straight_length As Double, circle_rad2 As Double
        Dim center_x As Double, center_y As Double
        Dim smallCrv As Double, largeCrv As Double
        Dim xmin As Double, ymin As Double, xmax As Double, ymax As Double
        Dim i As Integer, decimals2 As Integer
        Dim part_number As Double
        ' Because 152.56 degrees is past 90, cos_angle is negative (about -0.8875), so subtracting
        ' circle_rad * cos_angle moves points right and, in y, away from center_y.
        Dim angle As Double = 152.56
        Dim err_ans As MsgBoxResult

        ' Holds the caller's unit so that both return paths can restore it after the mils-based
        ' calculation.
        decimals2 = PcbHelpers.PcbDocument.CurrentUnit
        'convert UI units to mils
        PcbHelpers.PcbDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        Dim cos_angle As Double = Cos(DegreesToRadians(angle))
        ' Sentinels chosen so the first coordinate within about plus or minus 9999999 replaces
        ' each of them.
        xmin = 9999999
        ymin = 9999999
        xmax = -9999999
        ymax = -9999999
        Dim pt1 As Point3D
        Dim pt2 As Point3D
        Dim pt3 As Point3D
        Dim pt4 As Point3D
        Dim pt5 As Point3D
        Dim pt6 As Point3D
        Dim pt7 As Point3D
        Dim pt8 As Point3D
        Dim pt9 As Point3D
        Dim pt10 As Point3D
        Dim pt11 As Point3D
        Dim pt12 As Point3D
        Dim pt13 As Point3D
        Dim pt14 As Point3D

        For i = 0 To UBound(ptary, 2)
            If ptary(0, i) < xmin Then
                xmin = CDbl(ptary(0, i))
            End If
            If ptary(0, i) > xmax Then xmax = CDbl(ptary(0, i))
            If ptary(1, i) < ymin Then ymin = CDbl(ptary(1, i))
            If ptary(1, i) > ymax Then ymax = CDbl(ptary(1, i))
        Next
        ' Uses half of 152.56 degrees. For example, Width 20 gives 20 / tan(76.28°) / 2 ≈ 20 /
        ' 4.094 / 2 ≈ 2.443, so circle_rad ≈ 1.221.
        part_number = pin.Width / Tan(152.56 / 2 * PI / 180) / 2
        circle_rad = part_number / 2
        center_x = (xmax + xmin) / 2
        center_y = (ymax + ymin) / 2
        ' tan(52.56°) ≈ 1.306, so straight_length ≈ xmax + 2.306 * circle_rad. With circle_rad
        ' 1.221, that is xmax + 2.816.
        straight_length = xmax + circle_rad + (circle_rad * Tan(DegreesToRadians(52.56)))
        ' Because cos_angle is negative, this lands about 1.159 * circle_rad to the right of
        ' straight_length.
        circle_rad2 = straight_length - (Tan(DegreesToRadians(52.56)) * circle_rad * cos_angle)
        x_mid_perp = xmax - xmin
        y_mid_perp = ymax - ymin

        ' Rejects the pin when the box height exceeds twice circle_rad. With the width-20 example,
        ' any height above about 2.443 takes this branch.
        If y_mid_perp > circle_rad * 2 Then
            err_ans = MsgBox(" ERROR: INCORRECT PIN DEFINED " & vbNewLine & vbNewLine & _
                            "Circle DIAMETER can not be LARGER than the PIN'S HEIGHT." & vbNewLine & vbNewLine & _
                        "Please Redefine the Pin Characteristics and RETRY THE COMMANND.", MsgBoxStyle.OkOnly)
            ' Signals to the caller that the command did not complete. The unit is restored, and
            ' the original array goes back untouched.
            PcbHelpers.UserConfirmed = False
            PcbHelpers.PcbDocument.CurrentUnit = CType(decimals2, EPcbUnit)
            Return ptary
        Else
            pt1 = New Point3D
            pt1.x = straight_length - circle_rad * cos_angle
            pt1.y = center_y + circle_rad * cos_angle
            pt1.curve = 0
            pt2 = New Point3D
            pt2.x = circle_rad2 + (y_mid_perp / 2)
            pt2.y = center_y + (y_mid_perp / 2)
            pt2.curve = 0
            ' largeCrv is the straight-line distance from pt1 to pt2. pt3, pt5, pt12 and pt13 are
            ' placed relative to it.
            largeCrv = Sqrt((pt2.x - pt1.x) ^ 2 + (pt2.y - pt1.y) ^ 2)
            pt3 = New Point3D
            pt3.x = circle_rad2 + (y_mid_perp / 2) - largeCrv
            pt3.y = center_y + (y_mid_perp / 2)
            pt3.curve = 0
            ' Scales largeCrv by the cosine of the value UI_angle_converter_single returns for
            ' 22.5. The result sets both the vertical offset and the size of the curve at pt5 and
            ' pt12.
            smallCrv = largeCrv * Cos(UI_angle_converter_single(22.5))
            pt4 = New Point3D
            pt4.x = center_x - 1
            pt4.y = center_y + (y_mid_perp / 2)
            pt4.curve = 0
            pt5 = New Point3D
            pt5.x = circle_rad2 + (y_mid_perp / 2) - largeCrv
            pt5.y = center_y + (y_mid_perp / 2) + smallCrv
            ' The negative curve value gives this point the opposite sign to pt7's positive
            ' circle_rad.
            pt5.curve = -smallCrv
            pt6 = New Point3D
            pt6.x = straight_length
            pt6.y = center_y + circle_rad
            pt6.curve = 0
            pt7 = New Point3D
            pt7.x = straight_length
            pt7.y = center_y
            ' pt7 sits on the centre line with curve circle_rad. It is written twice, at columns 4
            ' and 9, once on the way out to the tab and once on the way back.
            pt7.curve = circle_rad
            pt8 = New Point3D
            ' pt8 and pt9 form a tab 10 units wide beyond straight_length, spanning 2 * circle_rad
            ' vertically.
            pt8.x = straight_length + 10
            pt8.y = center_y + circle_rad
            pt8.curve = 0
            pt9 = New Point3D
            pt9.x = straight_length + 10
            pt9.y = center_y - circle_rad
            pt9.curve = 0
            pt10 = New Point3D
            pt10.x = straight_length
            pt10.y = center_y - circle_rad
            pt10.curve = 0
            ' pt11, pt12, pt13 and pt14 mirror pt1, pt5, pt3 and pt4 below center_y, and pt10
            ' mirrors pt6, so the outline is symmetric.
            pt11 = New Point3D
            pt11.x = straight_length - circle_rad * cos_angle
            pt11.y = center_y - circle_rad * cos_angle
            pt11.curve = 0
            pt12 = New Point3D
            pt12.x = circle_rad2 + (y_mid_perp / 2) - largeCrv
            pt12.y = center_y - (y_mid_perp / 2) - smallCrv
            pt12.curve = -smallCrv
            pt13 = New Point3D
            pt13.x = circle_rad2 + (y_mid_perp / 2) - largeCrv
            pt13.y = center_y - (y_mid_perp / 2)
            pt13.curve = 0
            pt14 = New Point3D
            pt14.x = center_x - 1
            pt14.y = center_y - (y_mid_perp / 2)
            pt14.curve = 0
            ' Column order is pt4, pt3, pt5, pt1, pt7, pt6, pt8, pt9, pt10, pt7, pt11, pt12, pt13,
            ' pt14, pt4. This traces the upper half outward and the lower half back.
            ptary1 = PcbHelpers.magic_array(2, 14)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 0, pt4.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 0, pt4.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 0, pt4.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 1, pt3.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 1, pt3.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 1, pt3.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 2, pt5.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 2, pt5.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 2, pt5.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 3, pt1.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 3, pt1.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 3, pt1.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 4, pt7.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 4, pt7.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 4, pt7.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 5, pt6.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 5, pt6.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 5, pt6.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 6, pt8.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 6, pt8.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 6, pt8.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 7, pt9.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 7, pt9.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 7, pt9.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 8, pt10.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 8, pt10.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 8, pt10.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 9, pt7.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 9, pt7.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 9, pt7.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 10, pt11.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 10, pt11.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 10, pt11.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 11, pt12.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 11, pt12.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 11, pt12.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 12, pt13.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 12, pt13.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 12, pt13.curve)
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 13, pt14.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 13, pt14.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 13, pt14.curve)
            ' Repeats pt4 from column 0 so the last point closes the outline.
            PcbHelpers.insert_array_values_dbl(ptary1, 0, 14, pt4.x)
            PcbHelpers.insert_array_values_dbl(ptary1, 1, 14, pt4.y)
            PcbHelpers.insert_array_values_dbl(ptary1, 2, 14, pt4.curve)
            ' Restores the caller's unit before returning on the success path.
            PcbHelpers.PcbDocument.CurrentUnit = CType(decimals2, EPcbUnit)
            Return ptary1
        End If
    End Function

End Class
End Namespace
