Namespace RF_and_Power_Pin_Exit
    ''' <summary>
    ''' The settings of a run that the form's files use unqualified (005's Automation_Module holds
    ''' the same set), and the geometry helpers they call that no file of 004 holds; each helper
    ''' is worked out from its callers and from the like helpers of 005.
    ''' </summary>
    Module mod_public_items

        Public file_path As String
        Public mode As Integer
        Public set_angle As Double
        Public set_distance As Double
        Public extension As Double
        Public bend_radius As Double
        Public bend_angle As Double
        Public bend_direction As String
        Public trace_width As Double
        Public add_bend As Boolean
        Public width_override As Boolean
        Public side_exit As Boolean
        Public side_exit_dir As Integer

        ''' <summary>
        ''' Rotates x, y by r degrees counterclockwise about 0, as 005's get_rotated_coordinate;
        ''' gives {x, y}.
        ''' </summary>
        Function get_rotated_coordinate(ByVal x As Double, ByVal y As Double, ByVal r As Double) As Double()
            Dim t(1) As Double
            If r = 0 Then
                t(0) = x
                t(1) = y
                Return t
            End If
            Dim rad As Double = r * Math.PI / 180
            t(0) = x * Cos(rad) - y * Sin(rad)
            t(1) = x * Sin(rad) + y * Cos(rad)
            Return t
        End Function

        ' The form's files call the same rotation under four names.
        Function rotate_pt(ByVal x As Double, ByVal y As Double, ByVal angle As Double) As Double()
            Return get_rotated_coordinate(x, y, angle)
        End Function

        Function rotate_point(ByVal x As Double, ByVal y As Double, ByVal angle As Double) As Double()
            Return get_rotated_coordinate(x, y, angle)
        End Function

        Function deg_ccw_rotation_about_pt(ByVal x As Double, ByVal y As Double, ByVal angle As Double) As Double()
            Return get_rotated_coordinate(x, y, angle)
        End Function

        Function rotate_and_return_x_y(ByVal x As Double, ByVal y As Double, ByVal angle As Double) As Double()
            Return get_rotated_coordinate(x, y, angle)
        End Function

        ''' <summary>Degrees to radians, as 005's convert_degrees_to_radians.</summary>
        Function convert_degrees_to_radians(ByVal deg As Double) As Double
            Return deg * Math.PI / 180
        End Function

        Function deg_to_rad(ByVal deg As Double) As Double
            Return convert_degrees_to_radians(deg)
        End Function

        Function DegreesToRadians(ByVal deg As Double) As Double
            Return convert_degrees_to_radians(deg)
        End Function

        ''' <summary>An angle given in degrees on the form, in radians as a Single.</summary>
        Function UI_angle_converter_single(ByVal deg As Double) As Single
            Return CSng(convert_degrees_to_radians(deg))
        End Function

        ''' <summary>
        ''' The direction a pin leaves its part, in degrees in the part's own frame (0 right, 90
        ''' top, 180 left, 270 bottom): the form's get_dir.
        ''' </summary>
        Function get_pin_exit_angle(ByVal form As Main_Form, ByVal pin As MGCPCB.Pin) As Integer
            Return form.get_dir(pin)
        End Function

        ''' <summary>The trace width of the named net's class on a layer, under the rule scheme, in unit.</summary>
        Function get_trace_width(ByVal net_name As String, ByVal layer As Integer, ByVal scheme As String, ByVal unit As MGCPCB.EPcbUnit) As Double
            Dim net_class As MGCPCB.IMGCPCBNetClass = Licensing.PcbHelpers.PcbDocument.FindNet(net_name).NetClass
            Return net_class(layer, scheme, unit)
        End Function

        ''' <summary>The pad outline with the bend of the run's settings added (the form's get_new_ptary_with_bend).</summary>
        Function get_bend_pt(ByVal form As Main_Form, ByVal ptary As Object, ByVal r As Double) As Object
            Return form.get_new_ptary_with_bend(ptary, r)
        End Function

        ''' <summary>
        ''' The pad outline cut to the exit of the run's settings (the form's get_new_ptary, which
        ''' makes the tip or the line cut as PcbHelpers.IsLoaded says).
        ''' </summary>
        Function cut_top_newtip(ByVal form As Main_Form, ByVal ptary As Object, ByVal r As Double) As Object
            Return form.get_new_ptary(ptary, r)
        End Function

        Function cut_top_newline(ByVal form As Main_Form, ByVal ptary As Object, ByVal r As Double) As Object
            Return form.get_new_ptary(ptary, r)
        End Function

    End Module
End Namespace
