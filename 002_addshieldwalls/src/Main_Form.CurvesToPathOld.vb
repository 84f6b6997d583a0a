Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form
    Public Function add_curves_to_path_old(ptary As Object, closed As Boolean) As Object
        Dim result As Object

        'Declare local variables
        Dim i, j, k, x As Integer
        Dim num_pts As Integer
        Dim r As Double
        Dim xy() As Double
        Dim new_pts(,) As Double
        Dim prev_x, prev_y, mid_x, mid_y, next_x, next_y As Double
        Dim pt_type As Double

        Dim a1 As Double 'bearing from the first point to the second
        Dim a2 As Double 'bearing from the second point to the third
        Dim start_x As Double
        Dim start_y As Double
        Dim end_x As Double
        Dim end_y As Double

        Dim ptary1(,) As Object = New Object(2, 0) {}

        'If there are two points (one segment) or no points, then punt
        num_pts = (UBound(ptary, 2) + 1)
        ' Fewer than three points have no corner to round, so the input array itself is returned
        ' rather than a copy.
        If num_pts < 3 Then
            add_curves_to_path_old = ptary
            Exit Function
        End If
        'grab the bend radius from the user interface
        r = bend_radius


        Debug.Print(vbCrLf & vbCrLf)


        'loop through all the points

        If closed = False Then
            'add the first point to the array
            'copied code
            ReDim ptary1(2, 0)
            ptary1(0, 0) = ptary(0, 0)
            ptary1(1, 0) = ptary(1, 0)
            ptary1(2, 0) = ptary(2, 0)
            'loop through all the points and look at the points as corners
            'we are going to add additional points where necessary since we are looking
            'at the existing points as corners and making new points (arcs and line segments) between them
            For i = 1 To UBound(ptary, 2) - 1

                ' The flag tested is on point i+1, so corner i is copied unrounded as well. Points
                ' i, i+1 and i+2 are copied, stopping at the last point, and after the decrement
                ' below and Next, i lands on the point after the last one copied. The For limit is
                ' fixed when the loop starts, so i can go past it here.
                If Not ptary(2, i + 1) = 0 Then
                    'copied code
                    j = UBound(ptary1, 2) + 1

                    For k = 0 To 2 'use this as a counter so we know when to stop readding this point to the array
                        If i > UBound(ptary, 2) Then Exit For

                        ' ReDim Preserve can only grow the last dimension, which is why points are
                        ' columns and x, y and the flag are rows.
                        ReDim Preserve ptary1(2, j)
                        ptary1(0, j) = ptary(0, i)
                        ptary1(1, j) = ptary(1, i)
                        ptary1(2, j) = ptary(2, i)

                        j += 1
                        i += 1
                    Next
                    'we need to do the 3 points and then decrement the counter so we get the correct.
                    'one additional one between this point and the next point
                    i -= 1
                Else
                    prev_x = ptary(0, i)
                    prev_y = ptary(1, i)
                    mid_x = ptary(0, i - 1)
                    mid_y = ptary(1, i - 1)
                    next_x = ptary(0, i + 1)
                    next_y = ptary(1, i + 1)

                    ' Point i is the corner and is passed as prev, with i-1 as mid and i+1 as
                    ' next. Only the first three columns of the result are kept.
                    new_pts = DrawRoundedCorner(prev_x, prev_y, mid_x,
                                mid_y, next_x, next_y, r)

                    Debug.Print("points array of the New line: ")
                    For k = 0 To UBound(new_pts, 2)
                        Debug.Print(new_pts(0, k) & vbTab & new_pts(1, k) & vbTab & new_pts(2, k))
                    Next k

                    'we are going to add the next stuff from the corner function

                    j = UBound(ptary1, 2)
                    ' j starts at the current last column and is bumped before each write, so
                    ' every write lands in the column just added.
                    For k = 0 To 2
                        'resize newshape (do this 3 times)

                        ReDim Preserve ptary1(2, UBound(ptary1, 2) + 1)
                        j += 1

                        ptary1(0, j) = new_pts(0, k)
                        ptary1(1, j) = new_pts(1, k)
                        ptary1(2, j) = new_pts(2, k)


                    Next k

                End If

            Next i
            'this will add the last point and no "curve"
            j = (UBound(ptary1, 2) + 1)
            ' An open outline ends on its last point unrounded, just as it starts on point 0
            ' unrounded.
            ReDim Preserve ptary1(2, j)
            ptary1(0, j) = ptary(0, UBound(ptary, 2))
            ptary1(1, j) = ptary(1, UBound(ptary, 2))
            ptary1(2, j) = ptary(2, UBound(ptary, 2))

            ' for closed shapes we need to treat the start differently
            'the corner code fails for the start because we need to connect
            ' the end with the beginning of the shape 
            ' and the begininning "corner" depends on the end point of the shape
        Else

            'do the corner functionality for the first and last corners and then treat the first/last
            ' corner (first point) as a corner only to create our first rounded corner in the list then return


            prev_x = ptary(0, 0)
            prev_y = ptary(1, 0)
            ' The point before the start is read from UBound-1, not UBound, so the last column is
            ' treated as a repeat of point 0 and is never emitted on its own.
            mid_x = ptary(0, UBound(ptary, 2) - 1)
            mid_y = ptary(1, UBound(ptary, 2) - 1)
            next_x = ptary(0, 1)
            next_y = ptary(1, 1)


            'get the angle from first point to middle point
            a1 = Round(get_angle_in_radians(mid_x, mid_y, prev_x, prev_y), 3)
            Debug.Print("a1 is " & a1)
            'get the angle from middle point to last point
            a2 = Round(get_angle_in_radians(prev_x, prev_y, next_x, next_y), 3)
            Debug.Print("a2 is " & a2)

            'make sure our first point is in the array already?
            'copied code

            ReDim ptary1(2, 0)
            If a1 = a2 Then
                Debug.Print("start in the middle of two segments aligned with each other")
                ptary1(0, 0) = ptary(0, 0)
                ptary1(1, 0) = ptary(1, 0)
                ptary1(2, 0) = ptary(2, 0)
            Else
                'make the point in the middle of the first line segment that will cause the 
                'first arc to end there and the new segment to start there.
                Debug.Print("at a corner starting point")

                ' A start on a corner cannot open the path, so the path opens at the middle of the
                ' first segment instead. For example, (0,0) and (10,4) give (5,2). Its flag is 0
                ' because it lies on a straight line.
                start_x = (ptary(0, 0) + ptary(0, 1)) / 2
                start_y = (ptary(1, 0) + ptary(1, 1)) / 2

                ptary1(0, 0) = start_x
                ptary1(1, 0) = start_y
                ptary1(2, 0) = 0

            End If

            ' Corners 1 through UBound-1 are rounded here. The corner at point 0 is handled after
            ' the loop.
            For i = 1 To UBound(ptary, 2) - 1

                If Not ptary(2, i + 1) = 0 Then
                    'copied code
                    j = UBound(ptary1, 2) + 1

                    For k = 0 To 2 'use this as a counter so we know when to stop readding this point to the array
                        If i > UBound(ptary, 2) Then Exit For

                        ReDim Preserve ptary1(2, j)
                        ptary1(0, j) = ptary(0, i)
                        ptary1(1, j) = ptary(1, i)
                        ptary1(2, j) = ptary(2, i)

                        j += 1
                        i += 1
                    Next
                    'we need to do the 3 points and then decrement the counter so we get the correct.
                    'one additional one between this point and the next point
                    i -= 1
                Else
                    prev_x = ptary(0, i)
                    prev_y = ptary(1, i)
                    mid_x = ptary(0, i - 1)
                    mid_y = ptary(1, i - 1)
                    next_x = ptary(0, i + 1)
                    next_y = ptary(1, i + 1)

                    new_pts = DrawRoundedCorner(prev_x, prev_y, mid_x,
                                mid_y, next_x, next_y, r)


                    'we are going to add the next stuff from the corner function

                    j = UBound(ptary1, 2)
                    For k = 0 To 2
                        'resize newshape (do this 3 times)

                        ReDim Preserve ptary1(2, UBound(ptary1, 2) + 1)
                        j += 1

                        ptary1(0, j) = new_pts(0, k)
                        ptary1(1, j) = new_pts(1, k)
                        ptary1(2, j) = new_pts(2, k)


                    Next k

                End If

            Next i

            'the end is a littler differnt to that each of the corners.  it only has one edge.
            'it does have a middle point and an end point though.  we
            'have some additional logic here compared to the corners.

            'add the end point to the list if it should be added


            'make a point at which the last midpoint - end point rounded bend will end

            If a1 = a2 Then

                'add the end point because it ends on the central point of the first segment
                j = UBound(ptary1, 2) + 1
                ReDim Preserve ptary1(2, j)


                Debug.Print("are we still in the middle of the straight segment?")

                ' Point 0 is repeated at the end so the closed path finishes where it began.
                ptary1(0, j) = ptary(0, 0)
                ptary1(1, j) = ptary(1, 0)
                ptary1(2, j) = ptary(2, 0)

            Else

                ' the start will be on a corner.  so it wasn't added like we normaly add the first point.
                Debug.Print("ending on a corner")
                'handle the end on the first corner.  this is a copy of the code we use to add corners


                prev_x = ptary(0, 0)
                prev_y = ptary(1, 0)
                mid_x = ptary(0, UBound(ptary, 2) - 1)
                mid_y = ptary(1, UBound(ptary, 2) - 1)
                ' Using the midpoint as the far end makes the closing arc finish on the same
                ' segment the path opened on, not at point 1.
                next_x = start_x ' should be the midpoint of the first segment
                next_y = start_y ' should be the midpoint of the first segment


                new_pts = DrawRoundedCorner(prev_x, prev_y, mid_x,
                                            mid_y, next_x, next_y, r)

                'we are going to add the next stuff from the corner function

                j = UBound(ptary1, 2)
                For k = 0 To 2
                    'resize newshape (do this 3 times)

                    ReDim Preserve ptary1(2, UBound(ptary1, 2) + 1)
                    j += 1

                    ptary1(0, j) = new_pts(0, k)
                    ptary1(1, j) = new_pts(1, k)
                    ptary1(2, j) = new_pts(2, k)


                Next k

                'add the last point because we needed to modify it in order to get the corner that is not
                ' a corner but used to make the start of the shape round.
                j = UBound(ptary1, 2) + 1
                ReDim Preserve ptary1(2, j)

                ' The midpoint is appended again so the last point equals the first and the
                ' outline closes.
                ptary1(0, j) = start_x ' should be the midpoint of the first segment
                ptary1(1, j) = start_y ' should be the midpoint of the first segment
                'this should be zero.  it is a straight line
                ptary1(2, j) = 0

            End If
        End If

        'need to return new array of points ptary1
        Return (ptary1)

    End Function

End Class
