' Holds the option handlers on the main form and small data and geometry classes used by the
' via-placement code. The loop-offset text box parses into loop_offset and falls back to the last
' good value. The checkboxes set the override_loop_offset and max_density flags, and the button
' starts add_vias_to_route_border. line2 keeps two endpoints plus a displacement vector.
' set_vector derives vect and length from the endpoints. The rotations and move change vect or the
' start point and then rebuild the end point, so vect must exist before they are called.
Imports MGCPCB
Imports System.Runtime.InteropServices

Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Diagnostics
Imports LogicNP.CryptoLicensing
Imports System
Imports System.Net.Mail


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "form control declarations"

    Public Delegate Function CallBack(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

    Private Delegate Sub set_lbl_parameters_delegate(ByVal ctrl As Control, ByVal txt As String)

    Public Delegate Sub set_status_value(ByVal str As String)

#End Region

#Region "control_click_events"

    Private Sub txt_loop_offset_TextChanged(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                            Handles txt_loop_offset.TextChanged


        ' A lone "." would fail CDbl and be replaced by the old value. Leaving early lets the user
        ' keep typing an entry such as ".5". An empty box is not caught here, so CDbl throws and
        ' the catch restores the previous value.
        If txt_loop_offset.Text = "." Then
            Exit Sub   'only one "." in a string. It can mess up the double conversions
        ElseIf txt_loop_offset.Text = " " Then
            Exit Sub   'nothing entered yet
        End If

        Try

            loop_offset = CDbl(txt_loop_offset.Text)
            loop_offset_old = loop_offset

        Catch ex As Exception

            ' This puts back the last value that parsed. Setting Text raises TextChanged again,
            ' and that second pass parses the restored number without error.
            txt_loop_offset.Text = loop_offset_old

        End Try

    End Sub

    Private Sub chk_override_loop_offset_CheckedChanged(ByVal sender As System.Object, _
                                                        ByVal e As System.EventArgs) _
                                                        Handles chk_override_loop_offset.CheckedChanged
        ' The checkbox drives both the override flag and whether the offset label and text box can
        ' be edited. The typed offset is only editable while the override is on.
        If chk_override_loop_offset.Checked Then
            override_loop_offset = True
            lbl_loop_offset.Enabled = True
            txt_loop_offset.Enabled = True
        Else
            override_loop_offset = False
            lbl_loop_offset.Enabled = False
            txt_loop_offset.Enabled = False
        End If
    End Sub

    Private Sub chk_max_via_density_CheckedChanged(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs) _
                                                   Handles chk_max_via_density.CheckedChanged


        If chk_max_via_density.Checked Then
            max_density = True
        Else
            max_density = False
        End If


    End Sub

    Public Sub Cmd_add_vias_to_route_borderClick( _
                                                  ByVal sender As Object, _
                                                  ByVal e As EventArgs) _
                                                  Handles cmd_add_vias_to_route_border.Click


        add_vias_to_route_border()

    End Sub

#End Region

End Class

#Region "trace pair class"

''' <summary>
''' Pairs two traces with their net names, which are stored as plain strings.
''' </summary>
Public Class trace_pair
    Public Property trace_1 As MGCPCB.Trace
    Public Property trace_2 As MGCPCB.Trace
    Public Property net_1 As String
    Public Property net_2 As String
End Class

#End Region

#Region "layer span"

Public Class span

    Public Property start_layer As Integer
    Public Property end_layer As Integer
    Public Property name As String
    Public Property d As MGCPCB.LayerRange
    Public Property default_via_name As String

    ''' <summary>
    ''' Builds a readable label from the layer numbers, for example start 1 and end 4 give "1 - 4".
    ''' </summary>
    Sub set_span_name()

        Dim temp_str As String = CStr(start_layer) & " - " & CStr(end_layer)
        name = temp_str

    End Sub

End Class

#End Region

#Region "vector classes"

Public Class line2

    Public Property x1 As Double
    Public Property y1 As Double
    Public Property x2 As Double
    Public Property y2 As Double
    Public Property vect As vector2
    Public Property length As Double
    Public Property ang As Double

    ''' <summary>
    ''' For (0,0)-(3,4) this gives vect (3,4) and length 5. ang is not updated here, so call
    ''' set_angle separately.
    ''' </summary>
    Sub set_vector()

        Dim v As New vector2
        v.x = x2 - x1
        v.y = y2 - y1

        vect = v

        length = Math.Sqrt(v.x ^ 2 + v.y ^ 2)

    End Sub

    ''' <summary>
    ''' vect is Nothing until set_vector runs or it is assigned, because the constructor only sets
    ''' the coordinates. Calling this before then fails.
    ''' </summary>
    Sub set_x2y2()

        x2 = x1 + vect.x
        y2 = y1 + vect.y

    End Sub

    ''' <summary>
    ''' Only the vector and length change; x2 and y2 stay put until set_x2y2 runs. Scaling (3,4) by
    ''' 2 gives (6,8) with length 10.
    ''' </summary>
    Sub scale_vector(ByVal s As Double)

        vect.x = vect.x * s
        vect.y = vect.y * s

        length = Math.Sqrt(vect.x ^ 2 + vect.y ^ 2)

    End Sub

    ''' <summary>
    ''' Maps (x,y) to (-y,x) and then moves the end point, for example (3,4) becomes (-4,3). Length
    ''' is unchanged, so the cached length stays valid.
    ''' </summary>
    Sub rotate_vector_90()

        Dim temp_double As Double = vect.x
        vect.x = -vect.y
        vect.y = temp_double
        set_x2y2()

    End Sub
    ''' <summary>
    ''' Negating both parts flips the segment through its start point, for example (3,4) becomes
    ''' (-3,-4).
    ''' </summary>
    Sub rotate_vector_180()
        vect.x = -vect.x
        vect.y = -vect.y
        set_x2y2()
    End Sub

    ''' <summary>
    ''' Maps (x,y) to (y,-x), for example (3,4) becomes (4,-3).
    ''' </summary>
    Sub rotate_vector_270()

        Dim temp_double As Double = vect.x
        vect.x = vect.y
        vect.y = -temp_double
        set_x2y2()

    End Sub


    ''' <summary>
    ''' The parameters are untyped and converted with CDbl. vect is kept, so the whole segment is
    ''' translated to start at (x,y).
    ''' </summary>
    Sub move(ByVal x, ByVal y)

        x1 = CDbl(x)
        y1 = CDbl(y)
        set_x2y2()

    End Sub

    Sub New(ByVal x1_ As Double, ByVal y1_ As Double, ByVal x2_ As Double, ByVal y2_ As Double)

        x1 = x1_
        y1 = y1_
        x2 = x2_
        y2 = y2_

    End Sub

    Sub print_coordinates()
        Debug.Print(vbCrLf)
        Debug.Print("x1: " & CStr(x1) & vbTab & "y1: " & CStr(y1))
        Debug.Print("x2: " & CStr(x2) & vbTab & "y2: " & CStr(y2))
    End Sub


    ''' <summary>
    ''' Rotates the end point about (x1,y1) using the stored endpoints rather than vect, then
    ''' refreshes vect and length from the new end point.
    ''' </summary>
    Sub rotate_vector(ByVal a As Double)
        'a is the angle of rotation in degrees
        'CW rotation is positive angle
        'CCW rotation is negative angle

        Dim temp_x As Double = x2 - x1
        Dim temp_y As Double = y2 - y1

        Dim new_coord() As Double

        new_coord = get_rotated_coordinate(temp_x, temp_y, a)

        temp_x = new_coord(0) + x1
        temp_y = new_coord(1) + y1

        x2 = temp_x
        y2 = temp_y

        set_vector()


    End Sub


    ''' <summary>
    ''' The result is in degrees in the range 0 to less than 360. For example, a difference of
    ''' (0,-1) gives Atan2 = -pi/2, which is -90, which becomes 270.
    ''' </summary>
    Sub set_angle()

        ' NOTE: arctan will only give you answers between -90 and +90. So this procedure will also
        ' used the components of the vector to determine the proper angle

        Dim dif_x As Double = x2 - x1
        Dim dif_y As Double = y2 - y1

        Dim angle As Double = Math.Atan2(dif_y, dif_x)  ' this should give a number in radians between -pi and pi
        angle = angle * (180 / Math.PI)
        If angle < 0 Then

            angle = 360 + angle

        End If

        ang = angle

    End Sub

End Class

Public Class vector2

    Public Property x As Double

    Public Property y As Double

End Class

Public Class pos_x

    Private pos_x_val As Double
    Public Event got_x_pos(ByVal ex_pos_x_val As Double)

    ''' <summary>
    ''' Every assignment raises got_x_pos with the new value, even when the value has not changed.
    ''' </summary>
    Public Property f As Double
        Get
            Return pos_x_val
        End Get
        Set(ByVal value As Double)
            pos_x_val = value
            RaiseEvent got_x_pos(pos_x_val)
        End Set
    End Property
End Class
#End Region

#Region "Point location classes"

Public Class pt_loc
    Private xval As Double
    Private yval As Double

    Public Property x As Double
        Set(ByVal value As Double)
            xval = value
        End Set
        Get
            Return xval
        End Get
    End Property

    Public Property y As Double
        Set(ByVal value As Double)
            yval = value
        End Set
        Get
            Return yval
        End Get
    End Property

End Class

#End Region
