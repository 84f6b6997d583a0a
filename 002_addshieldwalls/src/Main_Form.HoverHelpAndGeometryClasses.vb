' Shows a help sentence in the status label while the pointer is over a settings control, then
' restores the label's previous text when the pointer leaves. It also copies combo-box layer
' choices into form fields and passes a few clicks and check changes on to form routines. Every
' help pair shares the single status field: MouseEnter stores lbl_status.Text there and MouseLeave
' writes it back. After the form come small value classes for points, arcs, vectors and
' intersection results, plus a line segment whose vector and length set_vector derives from its
' endpoints and whose end point set_x2y2 rebuilds from start plus vector.
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    Private Sub lbl_screw_mount_boss_diameter_MouseEnter(sender As Object, e As EventArgs) Handles lbl_screw_mount_boss_diameter.MouseEnter
        ' Keeps the label's current text in the shared status field for MouseLeave to put back.
        ' Entering any other hover control overwrites this same field, so the restore is right
        ' only if this control's leave runs before another control's enter.
        status = lbl_status.Text
        ' The txt_ handler below repeats this exact string, so hovering the label or its text box
        ' shows the same help, and any change to the wording has to be made in both places.
        lbl_status.Text = "Outer diameter of mounting hole screw bosses.  Circular shapes of this size " +
            "will be added anywhere there are circles in the drawn input objects."
    End Sub
    Private Sub lbl_screw_mount_boss_diameter_MouseLeave(sender As Object, e As EventArgs) Handles lbl_screw_mount_boss_diameter.MouseLeave
        ' Writes back the text saved on enter rather than clearing the label, so a message shown
        ' before the hover, such as a progress or result line, survives it.
        lbl_status.Text = status
    End Sub
    Private Sub txt_screw_mount_boss_diameter_MouseEnter(sender As Object, e As EventArgs) Handles txt_screw_mount_boss_diameter.MouseEnter
        ' The text box uses the same save step as its label, so moving from label to box stores
        ' the label's help text only if the label's MouseLeave ran first.
        status = lbl_status.Text
        lbl_status.Text = "Outer diameter of mounting hole screw bosses.  Circular shapes of this size " +
            "will be added anywhere there are circles in the drawn input objects."
    End Sub
    Private Sub txt_screw_mount_boss_diameter_MouseLeave(sender As Object, e As EventArgs) Handles txt_screw_mount_boss_diameter.MouseLeave
        lbl_status.Text = status
    End Sub


    Private Sub lbl_smoothing_factor_MouseEnter(sender As Object, e As EventArgs) Handles lbl_smoothing_factor.MouseEnter
        ' The smoothing help pair follows the same save-and-restore sequence through the shared
        ' status field.
        status = lbl_status.Text
        lbl_status.Text = "Smoothing factor determines the size of the radii that connect all the shapes in the shield " +
            "wall objects. The larger the number, the larger the radius will be."
    End Sub
    Private Sub lbl_smoothing_factor_MouseLeave(sender As Object, e As EventArgs) Handles lbl_smoothing_factor.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub txt_smoothing_factor_MouseEnter(sender As Object, e As EventArgs) Handles txt_smoothing_factor.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Smoothing factor determines the size of the radii that connect all the shapes in the shield " +
            "wall objects. The larger the number, the larger the radius will be."
    End Sub
    Private Sub txt_smoothing_factor_MouseLeave(sender As Object, e As EventArgs) Handles txt_smoothing_factor.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_route_border_offset_MouseEnter(sender As Object, e As EventArgs) Handles lbl_route_border_offset.MouseEnter
        ' Route border hover help is shown on both the label and its text box with identical
        ' wording.
        status = lbl_status.Text
        lbl_status.Text = "Clearance of the route border from the board outline.  The route border will be redrawn at this " +
            "distance inward from the board outline."
    End Sub
    Private Sub lbl_route_border_offset_MouseLeave(sender As Object, e As EventArgs) Handles lbl_route_border_offset.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub txt_route_border_offset_MouseEnter(sender As Object, e As EventArgs) Handles txt_route_border_offset.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Clearance of the route border from the board outline.  The route border will be redrawn at this " +
            "distance inward from the board outline."
    End Sub
    Private Sub txt_route_border_offset_MouseLeave(sender As Object, e As EventArgs) Handles txt_route_border_offset.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub rb_top_shield_MouseEnter(sender As Object, e As EventArgs) Handles rb_top_shield.MouseEnter
        ' The radio-button hover texts only describe the layer options. The layer choice itself is
        ' applied by set_shield_side_mode from the CheckedChanged handlers further down.
        status = lbl_status.Text
        lbl_status.Text = "Shield wall objects will be created on the top layer of the board."
    End Sub
    Private Sub rb_top_shield_MouseLeave(sender As Object, e As EventArgs) Handles rb_top_shield.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub rb_bottom_shield_MouseEnter(sender As Object, e As EventArgs) Handles rb_bottom_shield.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Shield wall objects will be created on the bottom layer of the board."
    End Sub
    Private Sub rb_bottom_shield_MouseLeave(sender As Object, e As EventArgs) Handles rb_bottom_shield.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub rb_shield_both_sides_MouseEnter(sender As Object, e As EventArgs)
        ' Same save-then-replace step as the other hover handlers, here for the both-sides option.
        status = lbl_status.Text
        lbl_status.Text = "Shield wall objects will be created on the top and bottom layers of the board."
    End Sub
    Private Sub rb_shield_both_sides_MouseLeave(sender As Object, e As EventArgs)
        lbl_status.Text = status
    End Sub

    Private Sub lbl_gate_opening_MouseEnter(sender As Object, e As EventArgs) Handles lbl_gate_opening.MouseEnter
        ' The gate opening help pair covers the width setting; the overall gate length pair below
        ' covers the total gate length.
        status = lbl_status.Text
        lbl_status.Text = "Width of gate opening gaps in the shield walls."
    End Sub
    Private Sub lbl_gate_opening_MouseLeave(sender As Object, e As EventArgs) Handles lbl_gate_opening.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub txt_gate_opening_MouseEnter(sender As Object, e As EventArgs) Handles txt_gate_opening.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Width of gate opening gaps in the shield walls."
    End Sub
    Private Sub txt_gate_opening_MouseLeave(sender As Object, e As EventArgs) Handles txt_gate_opening.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_overall_gate_length_MouseEnter(sender As Object, e As EventArgs) Handles lbl_overall_gate_length.MouseEnter
        status = lbl_status.Text
        ' Uses the same text as the txt_overall_gate_length handler, so both hover targets stay
        ' consistent only if both strings are edited together.
        lbl_status.Text = "Total length of the gate part including the part that wraps around the shield wall opening gap."
    End Sub
    Private Sub lbl_overall_gate_length_MouseLeave(sender As Object, e As EventArgs) Handles lbl_overall_gate_length.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub txt_overall_gate_length_MouseEnter(sender As Object, e As EventArgs) Handles txt_overall_gate_length.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Total length of the gate part including the part that wraps around the shield wall opening gap."
    End Sub
    Private Sub txt_overall_gate_length_MouseLeave(sender As Object, e As EventArgs) Handles txt_overall_gate_length.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_remove_gates_MouseEnter(sender As Object, e As EventArgs) Handles lbl_remove_gates.MouseEnter
        ' The remove-gates label and its button show one shared description, so hovering either
        ' explains the command before it is clicked.
        status = lbl_status.Text
        lbl_status.Text = "Create gaps in the source object lines at the proposed location of a gate."
    End Sub
    Private Sub lbl_remove_gates_MouseLeave(sender As Object, e As EventArgs) Handles lbl_remove_gates.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub cmd_remove_gates_MouseEnter(sender As Object, e As EventArgs) Handles cmd_remove_gates.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Create gaps in the source object lines at the proposed location of a gate."
    End Sub
    Private Sub cmd_remove_gates_MouseLeave(sender As Object, e As EventArgs) Handles cmd_remove_gates.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_wall_bend_radius_MouseEnter(sender As Object, e As EventArgs) Handles lbl_wall_bend_radius.MouseEnter
        status = lbl_status.Text
        ' The bend radius help appears on the value's own controls, and the add-curves help below
        ' names this same Bend Radius value.
        lbl_status.Text = "Size of bend radius to be added to corners in the shield wall source line objects."
    End Sub
    Private Sub lbl_wall_bend_radius_MouseLeave(sender As Object, e As EventArgs) Handles lbl_wall_bend_radius.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub txt_wall_bend_radius_MouseEnter(sender As Object, e As EventArgs) Handles txt_wall_bend_radius.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Size of bend radius to be added to corners in the shield wall source line objects."
    End Sub
    Private Sub txt_wall_bend_radius_MouseLeave(sender As Object, e As EventArgs) Handles txt_wall_bend_radius.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub lbl_add_curves_to_path_MouseEnter(sender As Object, e As EventArgs) Handles lbl_add_curves_to_path.MouseEnter
        status = lbl_status.Text
        ' This is a long string joined with + across two source lines. The space at the end of the
        ' first part keeps the words apart.
        lbl_status.Text = "This function adds fillet arcs to the joints of straight polyline segments, at the size " +
            "specified by the Bend Radius."
    End Sub
    Private Sub lbl_add_curves_to_path_MouseLeave(sender As Object, e As EventArgs) Handles lbl_add_curves_to_path.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub cmd_add_curves_to_path_MouseEnter(sender As Object, e As EventArgs) Handles cmd_add_curves_to_path.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "This function adds fillet arcs to the joints of straight polyline segments, at the size " +
            "specified by the Bend Radius."
    End Sub
    Private Sub cmd_add_curves_to_path_MouseLeave(sender As Object, e As EventArgs) Handles cmd_add_curves_to_path.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_save_board_outline_MouseEnter(sender As Object, e As EventArgs) Handles lbl_save_board_outline.MouseEnter
        status = lbl_status.Text
        ' The save and restore board outline pairs both describe the same saved outline file from
        ' opposite sides.
        lbl_status.Text = "Saves board outline shape data to a file for possible later recreation of the borad outline."
    End Sub
    Private Sub lbl_save_board_outline_MouseLeave(sender As Object, e As EventArgs) Handles lbl_save_board_outline.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub cmd_save_board_outline_MouseEnter(sender As Object, e As EventArgs) Handles cmd_save_board_outline.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Saves board outline shape data to a file for possible later recreation of the borad outline."
    End Sub
    Private Sub cmd_save_board_outline_MouseLeave(sender As Object, e As EventArgs) Handles cmd_save_board_outline.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_restore_board_outline_MouseEnter(sender As Object, e As EventArgs) Handles lbl_restore_board_outline.MouseEnter
        status = lbl_status.Text
        ' The trailing space is part of the shown text and is restored away on leave like any
        ' other help string.
        lbl_status.Text = "Restore board outline to a previous condition from the saved board outline file. "
    End Sub
    Private Sub lbl_restore_board_outline_MouseLeave(sender As Object, e As EventArgs) Handles lbl_restore_board_outline.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub cmd_restore_board_outline_MouseEnter(sender As Object, e As EventArgs) Handles cmd_restore_board_outline.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Restore board outline to a previous condition from the saved board outline file. "
    End Sub
    Private Sub cmd_restore_board_outline_MouseLeave(sender As Object, e As EventArgs) Handles cmd_restore_board_outline.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_delete_shield_objects_MouseEnter(sender As Object, e As EventArgs) Handles lbl_delete_shield_objects.MouseEnter
        status = lbl_status.Text
        ' The delete pair uses the same text on the label and the button.
        lbl_status.Text = "Delete all previously created shield wall objects."
    End Sub
    Private Sub lbl_delete_shield_objects_MouseLeave(sender As Object, e As EventArgs) Handles lbl_delete_shield_objects.MouseLeave
        lbl_status.Text = status
    End Sub
    Private Sub cmd_delete_shield_objects_MouseEnter(sender As Object, e As EventArgs) Handles cmd_delete_shield_objects.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Delete all previously created shield wall objects."
    End Sub
    Private Sub cmd_delete_shield_objects_MouseLeave(sender As Object, e As EventArgs) Handles cmd_delete_shield_objects.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub chk_disable_trace_removal_MouseEnter(sender As Object, e As EventArgs) Handles chk_disable_trace_removal.MouseEnter
        status = lbl_status.Text
        ' The three-part string is joined with +. Each part but the last ends in a space so that
        ' words do not run together in the label.
        lbl_status.Text = "Disable the removal of traces from the shield wall shapes. Doing this makes the wall " +
            "creation process much faster by removing the step that cycles through all the traces and " +
            "then creates geometry to be removed from the shield walls."
    End Sub
    Private Sub chk_disable_trace_removal_MouseLeave(sender As Object, e As EventArgs) Handles chk_disable_trace_removal.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub cbo_rf_walls_clear_userlayer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_rf_walls_clear_userlayer.SelectedIndexChanged
        ' Copies the combo's displayed Text, not its index, into the form field. The field changes
        ' only when the selection changes, so until the first pick it keeps whatever value it was
        ' given elsewhere.
        rf_walls_clear_userlayer = cbo_rf_walls_clear_userlayer.Text
    End Sub
    Private Sub cbo_rf_walls_clear_userlayer_1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_rf_walls_clear_userlayer_1.SelectedIndexChanged
        ' Same copy-on-selection for the first extra clear layer. Each combo feeds only its own
        ' field.
        rf_walls_clear_userlayer_1 = cbo_rf_walls_clear_userlayer_1.Text
    End Sub
    Private Sub cbo_rf_walls_clear_userlayer_2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbo_rf_walls_clear_userlayer_2.SelectedIndexChanged
        rf_walls_clear_userlayer_2 = cbo_rf_walls_clear_userlayer_2.Text
    End Sub
    Private Sub cbo_rf_walls_output_userlayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbo_rf_walls_output_userlayer.SelectedIndexChanged
        ' The output layer name is stored the same way, as the selected item's text.
        rf_walls_output_userlayer = cbo_rf_walls_output_userlayer.Text
    End Sub

    Private Sub rb_bottom_shield_CheckedChanged(sender As Object, e As EventArgs) Handles rb_bottom_shield.CheckedChanged
        ' CheckedChanged fires both when this button becomes checked and when another option in
        ' its group clears it, so set_shield_side_mode can be called on either transition.
        set_shield_side_mode()
    End Sub
    Private Sub rb_shield_both_sides_CheckedChanged(sender As Object, e As EventArgs)
        ' Routes the both-sides option to the same set_shield_side_mode routine as the bottom
        ' option.
        set_shield_side_mode()
    End Sub
    Private Sub cmd_save_pcb_Click(sender As Object, e As EventArgs) Handles cmd_save_pcb.Click
        ' Saves through the form's doc object. Nothing here checks for or reports a failed save,
        ' so any exception from Save leaves this handler.
        doc.Save()
    End Sub
    Private Sub chk_disable_via_removal_CheckedChanged(sender As Object, e As EventArgs) Handles chk_disable_via_removal.CheckedChanged
        ' via_removal always ends up the opposite of the check box: checked gives False, and
        ' cleared gives True.
        If chk_disable_via_removal.Checked Then
            via_removal = False
        Else
            via_removal = True
        End If
    End Sub
    Private Sub cmd_clear_mtg_holes_Click(sender As Object, e As EventArgs) Handles cmd_clear_mtg_holes.Click
        ' The click only forwards to clear_mounting_holes; all the work happens in that routine.
        clear_mounting_holes()
    End Sub

End Class

'' Myclasses

Public Class Point3D
    ''' <summary>
    ''' The backing fields are Doubles and start at zero, so a new Point3D is (0, 0, 0) until its
    ''' properties are set.
    ''' </summary>
    Dim x_val As Double
    Dim y_val As Double
    Dim z_val As Double
    ''' <summary>
    ''' The getters assign to the property name, the older VB form of returning a value, and the
    ''' setters store values with no checks.
    ''' </summary>
    Public Property x() As Double
        Get
            x = x_val
        End Get
        Set(ByVal value As Double)
            Me.x_val = value
        End Set
    End Property
    Public Property y() As Double
        Get
            y = y_val
        End Get
        Set(ByVal value As Double)
            Me.y_val = value
        End Set
    End Property
    Public Property z() As Double
        Get
            z = z_val
        End Get
        Set(ByVal value As Double)
            Me.z_val = value
        End Set
    End Property
End Class

''' <summary>
''' Two-coordinate counterpart of Point3D with the same unchecked properties. line_intersection uses
''' it for its crossing point.
''' </summary>
Public Class Point2D
    Dim x_val As Double
    Dim y_val As Double
    Public Property x() As Double
        Get
            x = x_val
        End Get
        Set(ByVal value As Double)
            Me.x_val = value
        End Set
    End Property
    Public Property y() As Double
        Get
            y = y_val
        End Get
        Set(ByVal value As Double)
            Me.y_val = value
        End Set
    End Property
End Class

''' <summary>
''' Holds an arc as centre, radius and two end points. Nothing ties these values together, so r is
''' not checked against the distance from (cx, cy) to either end, and no direction is stored.
''' </summary>
Public Class ArcSegment
    Dim cx_, cy_, r_, x1_, y1_, x2_, y2_ As Double 'arc center, radius, start and end points
    Public Property cx() As Double
        Get
            cx = cx_
        End Get
        Set(ByVal value As Double)
            Me.cx_ = value
        End Set
    End Property
    Public Property cy() As Double
        Get
            cy = cy_
        End Get
        Set(ByVal value As Double)
            Me.cy_ = value
        End Set
    End Property
    Public Property r() As Double
        Get
            r = r_
        End Get
        Set(ByVal value As Double)
            Me.r_ = value
        End Set
    End Property
    Public Property x1() As Double
        Get
            x1 = x1_
        End Get
        Set(ByVal value As Double)
            Me.x1_ = value
        End Set
    End Property
    Public Property y1() As Double
        Get
            y1 = y1_
        End Get
        Set(ByVal value As Double)
            Me.y1_ = value
        End Set
    End Property
    Public Property x2() As Double
        Get
            x2 = x2_
        End Get
        Set(ByVal value As Double)
            Me.x2_ = value
        End Set
    End Property
    Public Property y2() As Double
        Get
            y2 = y2_
        End Get
        Set(ByVal value As Double)
            Me.y2_ = value
        End Set
    End Property
End Class

''' <summary>
''' Line segment whose direction vector and length are cached separately from its endpoints.
''' set_vector derives them from the endpoints, and set_x2y2 rebuilds the end point from the start
''' plus the vector. The transforms change only the vector, so one of these must run afterwards to
''' bring the other values into line.
''' </summary>
Public Class LineSegment
    Dim x1_, y1_, x2_, y2_ As Double
    ''' <summary>
    ''' This is Nothing until set_vector runs or vect is assigned. Until then set_x2y2, move,
    ''' scale_vector and the rotations would raise a NullReferenceException.
    ''' </summary>
    Dim vector_ As vector2 'vector defined by x and y values
    ''' <summary>
    ''' Only set_vector or the length setter changes this. It is not updated when endpoints are set
    ''' or the vector is scaled.
    ''' </summary>
    Dim len_ As Double 'length of line
    ''' <summary>
    ''' Setting an endpoint does not refresh vect or length. Call set_vector afterwards if those are
    ''' used.
    ''' </summary>
    Public Property x1() As Double
        Get
            x1 = x1_
        End Get
        Set(ByVal value As Double)
            Me.x1_ = value
        End Set
    End Property
    Public Property y1() As Double
        Get
            y1 = y1_
        End Get
        Set(ByVal value As Double)
            Me.y1_ = value
        End Set
    End Property
    Public Property x2() As Double
        Get
            x2 = x2_
        End Get
        Set(ByVal value As Double)
            Me.x2_ = value
        End Set
    End Property
    Public Property y2() As Double
        Get
            y2 = y2_
        End Get
        Set(ByVal value As Double)
            Me.y2_ = value
        End Set
    End Property
    ''' <summary>
    ''' vector2 is a class, so the getter hands out the same object the segment holds. Editing its x
    ''' or y changes this segment, and the setter stores the caller's object rather than a copy.
    ''' </summary>
    Public Property vect() As vector2
        Get
            vect = vector_
        End Get
        Set(ByVal value As vector2)
            Me.vector_ = value
        End Set
    End Property
    ''' <summary>
    ''' The setter accepts any value and does not check it against the endpoints.
    ''' </summary>
    Public Property length() As Double
        Get
            length = len_
        End Get
        Set(ByVal value As Double)
            Me.len_ = value
        End Set
    End Property
    Public Sub set_vector()
        ' Builds a new vector2 each time. A vector object obtained earlier through vect is no
        ' longer linked to the segment after this call.
        Dim vect_ As New vector2
        vect_.x = (x2 - x1)
        vect_.y = (y2 - y1)
        Me.vector_ = vect_
        ' Euclidean length. For (1,2) to (4,6), the vector is (3,4) and the length is Sqrt(9 + 16)
        ' = 5.
        Dim result As Double = Math.Sqrt(vect_.x ^ 2 + vect_.y ^ 2)
        Me.len_ = result
    End Sub
    Public Sub set_x2y2()
        ' The end point becomes the start plus the vector. With a start of (1,2) and a vector of
        ' (6,8), the end is (7,10). len_ is not recomputed here.
        Me.x2_ = Me.x1_ + vector_.x
        Me.y2_ = Me.y1_ + vector_.y
    End Sub
    'Multiply each component of the vector by a scale value s
    Public Sub scale_vector(s As Double)
        ' With s = 2, the vector (3,4) becomes (6,8). A negative s reverses its direction. The end
        ' point and len_ stay unchanged until set_x2y2 or set_vector runs.
        vector_.x = vector_.x * s
        vector_.y = vector_.y * s
    End Sub
    'vector comoponent transformations
    Public Sub rotate_vector_90()
        ' temp holds the old x, because x is overwritten before y needs it. (x, y) becomes (-y,
        ' x), so (3,4) turns into (-4,3), a quarter turn counter-clockwise when y points up.
        Dim temp As Double = vector_.x
        vector_.x = -(vector_.y)
        vector_.y = temp
    End Sub
    Public Sub rotate_vector_180()
        ' Negates both components, so (3,4) becomes (-3,-4). No temporary is needed because
        ' neither value depends on the other.
        vector_.x = -(vector_.x)
        vector_.y = -(vector_.y)
    End Sub
    Public Sub rotate_vector_270()
        ' (x, y) becomes (y, -x), so (3,4) turns into (4,-3). Like the other rotations, this keeps
        ' the length, so len_ stays valid.
        Dim temp As Double = vector_.x
        vector_.x = vector_.y
        vector_.y = -(temp)
    End Sub
    'Moves the line so that it starts at x, y, keeping its vector
    Public Sub move(x, y)
        ' x and y are untyped parameters, so they are converted to Double when stored. With a
        ' vector of (3,4), move(10, 10) puts the end at (13,14).
        Me.x1_ = x
        Me.y1_ = y
        Me.set_x2y2()
    End Sub
    ''' <summary>
    ''' This is the class's only constructor, so every segment needs four coordinates. The vector
    ''' stays Nothing and the length stays 0 until set_vector is called.
    ''' </summary>
    Public Sub New(x1 As Double, y1 As Double, x2 As Double, y2 As Double) 'Constructuor for initial values
        Me.x1_ = x1
        Me.y1_ = y1
        Me.x2_ = x2
        Me.y2_ = y2
    End Sub
    'Prints the coordinates to the debug output to check intermediate values
    Public Sub print_coordinates()
        ' Debug.Print writes to the debugger output only in builds where DEBUG is defined. The
        ' leading vbCrLf separates one printout from the next.
        Debug.Print(vbCrLf)
        Debug.Print("x1: " & x1 & vbTab & "y1: " & y1)
        Debug.Print("x2: " & x2 & vbTab & "y2: " & y2)
    End Sub
End Class
''' <summary>
''' A mutable x and y pair that starts at (0,0). Because it is a class, it is shared by reference
''' wherever it is passed.
''' </summary>
Public Class vector2
    Dim _x, _y As Double
    Public Property x() As Double
        Get
            x = _x
        End Get
        Set(ByVal value As Double)
            Me._x = value
        End Set
    End Property
    Public Property y() As Double
        Get
            y = _y
        End Get
        Set(ByVal value As Double)
            Me._y = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a crossing point with a status string for intersection results. pt is Nothing until it is
''' assigned.
''' </summary>
Public Class line_intersection
    Dim _pt As Point2D
    Dim _status As String
    Public Property pt() As Point2D
        Get
            pt = _pt
        End Get
        Set(ByVal value As Point2D)
            Me._pt = value
        End Set
    End Property
    Public Property status() As String
        Get
            status = _status
        End Get
        Set(ByVal value As String)
            Me._status = value
        End Set
    End Property
End Class
