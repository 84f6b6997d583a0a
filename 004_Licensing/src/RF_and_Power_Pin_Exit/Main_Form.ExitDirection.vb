' Finds the side of a component from which a pin should leave, given as 0, 90, 180 or 270 degrees.
' get_dir takes the component's placement outline on the component's own layer and shifts it to
' the component origin. It then passes every point through rotate_point with the negated
' orientation, takes the outline's bounding box and puts the pin in the same frame. The result is
' the nearest box edge, so the angle is measured in the component's unrotated frame, not the board
' frame.
Imports System.Math

Namespace RF_and_Power_Pin_Exit
    Partial Public Class Main_Form
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Sets direction to an edge index first (0 right, 1 top, 2 left, 3 bottom), then maps that
        ''' index to degrees at the end.
        ''' </summary>
        Public Function get_dir(ByVal pin As MGCPCB.Pin) As Integer
            Dim direction As Integer
            Dim comp As MGCPCB.Component
            Dim angle As Double
            Dim center_angle2 As Double
            Dim placement_outlines As MGCPCB.PlacementOutlines
            Dim connected_area As MGCPCB.PlacementOutline = Nothing
            Dim connected_area_contours As MGCPCB.Geometry
            Dim VBContour As Object
            Dim min_x, min_y, max_x, max_y As Double
            Dim top_dist, bottom_dist, left_dist, right_dist As Double
            Dim height_tol, width_tol As Double
            Dim fpt As Point2D
            Dim point_count2 As Integer
            Dim rotated() As Double
            Dim dir_pts As ArrayList = New ArrayList

            comp = pin.Component
            angle = comp.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees)
            If angle = 0.0# Then
                center_angle2 = 0.0#
            Else
                ' Negating the orientation turns the outline and pin back into the component's
                ' unrotated frame, so the box edges line up with the axes.
                center_angle2 = -angle
            End If

            'find the placement outline on the same layer as the component
            placement_outlines = comp.PlacementOutlines
            Dim min_check As Double
            For Each connected_area In placement_outlines
                If connected_area.Layer = comp.Layer Then Exit For
            Next

            connected_area_contours = connected_area.Geometry
            ' PointsArray is indexed (coordinate, point), with row 0 holding X and row 1 holding
            ' Y; the loops below overwrite it in place.
            VBContour = connected_area_contours.PointsArray(MGCPCB.EPcbUnit.epcbUnitCurrent)

            'move the outline by the component position
            For point_count2 = 0 To UBound(VBContour, 2)
                VBContour(0, point_count2) = VBContour(0, point_count2) - comp.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
                VBContour(1, point_count2) = VBContour(1, point_count2) - comp.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)
            Next

            'rotate the outline back by the component orientation
            For point_count2 = 0 To UBound(VBContour, 2)
                rotated = rotate_point(CDbl(VBContour(0, point_count2)), CDbl(VBContour(1, point_count2)), center_angle2)
                VBContour(0, point_count2) = rotated(0)
                VBContour(1, point_count2) = rotated(1)
            Next

            'bounding rectangle of the outline
            min_x = 1.0E+36
            ' The seed values of plus and minus 1E36 make the first outline point replace them.
            min_y = 1.0E+36
            max_x = -1.0E+36
            max_y = -1.0E+36
            For point_count2 = 0 To UBound(VBContour, 2)
                If VBContour(0, point_count2) < min_x Then min_x = CDbl(VBContour(0, point_count2))
                If VBContour(0, point_count2) > max_x Then max_x = CDbl(VBContour(0, point_count2))
                If VBContour(1, point_count2) < min_y Then min_y = CDbl(VBContour(1, point_count2))
                If VBContour(1, point_count2) > max_y Then max_y = CDbl(VBContour(1, point_count2))
            Next

            ' A quarter of the box height and width is the tolerance for saying a pin sits near
            ' the middle of an axis.
            height_tol = Abs((max_y - min_y) / 4.0#)
            width_tol = Abs((max_x - min_x) / 4.0#)

            'pin position relative to the component, in the same rotated frame
            fpt = New Point2D(pin.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent), pin.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent))
            fpt.x = fpt.x - comp.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
            fpt.y = fpt.y - comp.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)
            rotated = rotate_point(fpt.x, fpt.y, center_angle2)
            fpt.x = rotated(0)
            fpt.y = rotated(1)

            ' Each distance is to an edge's line, not to the edge segment itself.
            top_dist = Abs(fpt.y - max_y)
            bottom_dist = Abs(fpt.y - min_y)
            right_dist = Abs(fpt.x - max_x)
            left_dist = Abs(fpt.x - min_x)

            'return the direction
            If Abs(top_dist - bottom_dist) < height_tol Then
                ' If the pin is about level with the vertical centre, only the left and right
                ' sides can win. With a box of 0..10 by 0..4 and the pin at (10,2), the top and
                ' bottom distances are 2 and 2, which is below 1, and right_dist 0 beats left_dist
                ' 10, so the direction is 0.
                If right_dist < left_dist Then direction = 0 Else direction = 2
            Else
                If Abs(left_dist - right_dist) < width_tol Then
                    ' If the pin is near the horizontal centre instead, only the top and bottom
                    ' sides can win.
                    If top_dist < bottom_dist Then direction = 1 Else direction = 3
                Else
                    dir_pts.Clear()
                    dir_pts.Add(right_dist)
                    dir_pts.Add(top_dist)
                    dir_pts.Add(left_dist)
                    dir_pts.Add(bottom_dist)
                    min_check = 1.0E+36
                    For point_count2 = 0 To 3
                        ' The strict less-than makes a tie go to the lower index, in the order
                        ' right, top, left, bottom.
                        If dir_pts(point_count2) < min_check Then
                            direction = point_count2
                            min_check = CDbl(dir_pts(point_count2))
                        End If
                    Next
                End If
            End If

            Select Case direction
                Case 0
                    direction = 0
                Case 1
                    direction = 90
                Case 2
                    direction = 180
                Case 3
                    direction = 270
            End Select
            Return direction
        End Function

    End Class
End Namespace
