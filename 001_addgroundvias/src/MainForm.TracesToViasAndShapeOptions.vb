' Event handlers and routines of the main form. They add short traces to the selected vias and
' keep the shape-fill, via-loop, via-property and numeric input options in sync. Most handlers
' only copy a checkbox state into a shared flag (fill_shape_with_vias, stagger_vias,
' diff_pair_nets, try_all_spans, multiple_loops, nested_loops) or call a routine defined elsewhere
' on the form. The two trace routines share one pattern. They read the selected vias from doc and
' take the pad diameter from a circular pad on layer 1. They choose a direction for the trace,
' then place a two-point trace on layers 1, 2 and 4 inside a transaction with DRC off. Text
' handlers turn commas into periods before any numeric check, so decimal input works with either
' separator.
Imports System.Runtime
Imports System.Math
Imports System.Text
Imports System.Threading.Thread
Imports System.Environment
Imports LogicNP.CryptoLicensing
Imports System.Drawing.Drawing2D
Imports add_ground_vias.Automation_Module
Imports add_ground_vias.public_items
Imports Microsoft.Win32
Imports MGCPCB
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleans up the typed value, undoes a character that fails validation and picks a unit from
    ''' the size of the number. Assigning Text inside TextChanged raises the event again, so this
    ''' handler re-enters. The second pass finds no comma to replace and returns quickly.
    ''' </summary>
    Sub Txt_add_plane_obstruct_to_traceTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_add_plane_obstruct_to_trace.TextChanged
        Dim value_holder As New StringBuilder
        value_holder.Length = 0
        txt_add_plane_obstruct_to_trace.Text = txt_add_plane_obstruct_to_trace.Text.Replace(",", ".")
        ' Assigning Text puts the caret back at the start, so it is moved to the end to let typing
        ' continue where it left off.
        txt_add_plane_obstruct_to_trace.Select(txt_add_plane_obstruct_to_trace.Text.Length, 0)

        ' An empty box or a lone "." is still a valid partial entry, so the handler returns before
        ' the numeric check and CDbl.
        If txt_add_plane_obstruct_to_trace.Text = "" Then Exit Sub
        If txt_add_plane_obstruct_to_trace.Text = "." Then Exit Sub
        value_holder.Append(txt_add_plane_obstruct_to_trace.Text)
        ' When verify_numeric_input rejects the text, the last character is dropped from the copy
        ' in value_holder, so "1.2." becomes "1.2". Writing that back raises TextChanged again and
        ' the shorter text is checked once more.
        If Not verify_numeric_input(txt_add_plane_obstruct_to_trace) Then
            'the entry was bad, probably a double decimal point or something.
            'so undo the last character
            value_holder.Length = value_holder.Length - 1
            txt_add_plane_obstruct_to_trace.Text = value_holder.ToString
        End If
        txt_add_plane_obstruct_to_trace.Select(txt_add_plane_obstruct_to_trace.Text.Length, 0)
        If txt_add_plane_obstruct_to_trace.Text = "" Then Exit Sub
        ' A value above 1.0 selects units index 0 and anything else selects index 2, so "5" gives
        ' index 0 while "0.5" and "1" give index 2.
        If CDbl(txt_add_plane_obstruct_to_trace.Text) > 1.0 Then
            cbo_add_plane_obstruct_to_trace_units.SelectedIndex = 0
        Else
            cbo_add_plane_obstruct_to_trace_units.SelectedIndex = 2
        End If
    End Sub
    Sub Cmd_add_sm_clearance_to_traceClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_add_sm_clearance_to_trace.Click
        add_sm_clearance_to_trace()
    End Sub
    ''' <summary>
    ''' For each selected via, looks for conductor contours near the via and places a trace 1.5 pad
    ''' diameters long on the side away from them. The pad diameter sets both the size of the search
    ''' square and the width of the trace.
    ''' </summary>
    Sub add_trace_to_via_1()

        Dim via_pad_dia As Double
        Dim my_vias As MGCPCB.Vias
        Dim my_via As MGCPCB.Via
        Dim ctr As Integer

        Dim padstack As MGCPCB.Padstack
        Dim pads As MGCPCB.Pads
        Dim geometries As MGCPCB.Geometries
        Dim geometry As MGCPCB.Geometry
        Dim net_test As MGCPCB.Net
        Dim contour As MGCPCB.Contour
        Dim value_holder As Object
        Dim value
        Dim trace As MGCPCB.Trace
        Dim width_1, width_2 As Double
        Dim poly_max, poly_min As Double

        my_vias = doc.Vias(MGCPCB.EPcbSelectionType.epcbSelectSelected)

        For Each my_via In my_vias
            ' width_1 is the value of the via's default member and is used as the X coordinate
            ' everywhere below. width_2 is the via's Y position.
            width_1 = my_via(MGCPCB.EPcbUnit.epcbUnitCurrent)
            width_2 = my_via.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)

            net_test = my_via.Net
            padstack = my_via.CurrentPadstack
            ' pads comes from the padstack's default member with argument 0, and only those pads
            ' are scanned.
            pads = padstack(0)

            via_pad_dia = 0
            For Each pad As Object In pads
                ' Only circular pads on layer 1 set the diameter, and the last circle found wins.
                ' If none is found, the via is skipped.
                If pad.Layer = 1 Then
                    geometries = pad.Geometries
                    For Each geometry In geometries
                        If geometry.IsCircle Then
                            ' The radius is doubled and rounded to three decimals, so a radius of
                            ' 0.12345 gives a diameter of 0.247.
                            via_pad_dia = Round(geometry.CircleR(MGCPCB.EPcbUnit.epcbUnitCurrent) * 2, 3)
                        End If
                    Next
                End If
            Next
            If via_pad_dia = 0 Then Continue For

            Dim poly_min_x, poly_max_x, poly_min_y, poly_max_y As Double
            Dim pick_items As Object, item As Object

            'set up the points for the vertices for the rectangle
            poly_min_x = width_1 - via_pad_dia / 2
            poly_max_x = width_1 + via_pad_dia / 2
            poly_min_y = width_2 - via_pad_dia / 2
            poly_max_y = width_2 + via_pad_dia / 2

            poly_max = -100000000000000000.0
            poly_min = 100000000000000000.0

            'get a selection of all items within a rectangle centered on the vias position

            pick_items = doc.Pick(poly_min_x, poly_min_y, poly_max_x, poly_max_y, EPcbObjectClassType.epcbObjectClassConductorLayerGfx)

            For Each item In pick_items
                If item.type2 = 7 Then 'contour
                    contour = item
                    geometry = contour.Geometry
                    ' The geometry array has one column per vertex: row 0 is X, row 1 is Y and row
                    ' 2 is tested for 0. Only row 0 is tracked here, so the side is decided on X
                    ' alone.
                    value = geometry(EPcbUnit.epcbUnitCurrent)
                    For ctr = 0 To UBound(value, 2)
                        If value(2, ctr) = 0 Then 'line, not arc segments

                            If value(0, ctr) < poly_min Then
                                poly_min = value(0, ctr)
                            End If
                            If value(0, ctr) > poly_max Then
                                poly_max = value(0, ctr)
                            End If
                        End If
                    Next
                End If
            Next
            ' If the transaction cannot be started, this via gets no trace and the loop moves on
            ' without any count or message.
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                ' Example: a via at X=10 with a 0.5 pad and contour vertices at X=8 and X=9.5.
                ' Both are left of the via, so the trace runs from 10 to 10.75. If any vertex were
                ' at or right of 10, it would run from 10 to 9.25.
                If poly_min < width_1 And poly_max < width_1 Then

                    ' New Object(2, 1) gives a 3x2 array, so each column is one point (X, Y, 0),
                    ' matching the point count of 2 passed to PutTrace.
                    value_holder = New Object(2, 1) {}
                    value_holder(0, 0) = width_1
                    value_holder(1, 0) = width_2
                    value_holder(2, 0) = 0
                    value_holder(0, 1) = width_1 + via_pad_dia * 1.5
                    value_holder(1, 1) = width_2
                    value_holder(2, 1) = 0

                    ' The same two-point path goes on layers 1, 2 and 4 with a width equal to the
                    ' pad diameter, so the trace is as wide as the pad.
                    trace = doc.PutTrace(1, net_test, via_pad_dia, 2, value_holder)
                    trace = doc.PutTrace(2, net_test, via_pad_dia, 2, value_holder)
                    trace = doc.PutTrace(4, net_test, via_pad_dia, 2, value_holder)
                Else
                    value_holder = New Object(2, 1) {}
                    value_holder(0, 0) = width_1
                    value_holder(1, 0) = width_2
                    value_holder(2, 0) = 0
                    value_holder(0, 1) = width_1 - via_pad_dia * 1.5
                    value_holder(1, 1) = width_2
                    value_holder(2, 1) = 0

                    trace = doc.PutTrace(1, net_test, via_pad_dia, 2, value_holder)
                    trace = doc.PutTrace(2, net_test, via_pad_dia, 2, value_holder)
                    trace = doc.PutTrace(4, net_test, via_pad_dia, 2, value_holder)
                End If
                doc.TransactionEnd(True)
            End If
        Next 'each via

    End Sub
    ''' <summary>
    ''' Places a trace one pad diameter long from each selected via, in a direction chosen from the
    ''' via's distances to the board outline's bounding box. Vias that have no circular layer 1 pad,
    ''' cannot open a transaction or throw an exception are counted. The count is reported in
    ''' lbl_status at the end.
    ''' </summary>
    Sub add_trace_to_via_2()

        Dim my_vias As MGCPCB.Vias
        Dim my_via As MGCPCB.Via
        Dim ctr As Integer

        Dim padstack As MGCPCB.Padstack
        Dim pads As MGCPCB.Pads
        Dim geometries As MGCPCB.Geometries
        Dim geometry As MGCPCB.Geometry
        Dim net_test As MGCPCB.Net
        Dim value_holder As Object
        Dim trace As MGCPCB.Trace
        Dim width_1, width_2 As Double

        'will hold points for the board outline
        Dim minx = 10000000000000000.0
        Dim miny = 10000000000000000.0
        ' Sentinels set up a min/max scan, so the first outline point replaces all four limits.
        Dim maxx = -10000000000000000.0
        Dim maxy = -10000000000000000.0
        Dim min_square_distance As Double
        Dim min_square_direction As Integer
        Dim x_list(0 To 3) As Double
        Dim side_adjust As Double
        Dim via_pad_dia As Double
        Dim failed_vias As Integer


        'this crap gets the extents of the board outline
        Dim board_outline As MGCPCB.BoardOutline
        Dim geometry_outline As MGCPCB.Geometry
        Dim geometry_points As Object

        board_outline = doc.BoardOutline
        geometry_outline = board_outline.Geometry
        geometry_points = geometry_outline(MGCPCB.EPcbUnit.epcbUnitCurrent)

        ' Only the bounding box of the outline points is kept, so on a non-rectangular outline the
        ' distances are measured to that box and not to the real edge.
        For i As Integer = 0 To UBound(geometry_points, 2)
            If geometry_points(0, i) > maxx Then
                maxx = geometry_points(0, i)
            End If
            If geometry_points(0, i) < minx Then
                minx = geometry_points(0, i)
            End If
            If geometry_points(1, i) > maxy Then
                maxy = geometry_points(1, i)
            End If
            If geometry_points(1, i) < miny Then
                miny = geometry_points(1, i)
            End If
        Next
        my_vias = doc.Vias(MGCPCB.EPcbSelectionType.epcbSelectSelected)

        For Each my_via In my_vias
            width_1 = my_via(MGCPCB.EPcbUnit.epcbUnitCurrent)
            width_2 = my_via.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)

            '*************************************************************************************************
            'determine the size of the via pads for placement of the traces that will act as the via cutout
            '*************************************************************************************************
            net_test = my_via.Net
            padstack = my_via.CurrentPadstack
            pads = padstack(0)

            via_pad_dia = 0
            For Each pad As Object In pads
                If pad.Layer = 1 Then
                    geometries = pad.Geometries
                    For Each geometry In geometries
                        If geometry.IsCircle Then
                            via_pad_dia = Round(geometry.CircleR(MGCPCB.EPcbUnit.epcbUnitCurrent) * 2, 3)
                        End If
                    Next
                End If
            Next
            ' A via with no circular layer 1 pad cannot set a trace width, so it is counted as
            ' failed and skipped.
            If via_pad_dia = 0 Then
                failed_vias += 1
                Continue For
            End If

            'figure out which side is closest to the edge of the board
            '0 = left
            '1 = bottom
            '2 = right
            '3 = top

            x_list(0) = Abs(width_1 - maxx)
            ' Each entry is the absolute distance from the via to one box edge: index 0 to maxx, 1
            ' to maxy, 2 to minx and 3 to miny.
            x_list(1) = Abs(width_2 - maxy)
            x_list(2) = Abs(width_1 - minx)
            x_list(3) = Abs(width_2 - miny)

            min_square_distance = x_list(0)
            min_square_direction = 0

            ' The search keeps the smallest distance and uses a strict comparison, so a tie keeps
            ' the lower index. Example: a board from 0 to 100 in X and 0 to 50 in Y with a via at
            ' (20, 5) gives distances 80, 45, 20 and 5, so direction 3 is chosen.
            For ctr = 0 To 3
                If x_list(ctr) < min_square_distance Then
                    min_square_distance = x_list(ctr)
                    min_square_direction = ctr
                End If
            Next

            ' The trace length equals one pad diameter here, while add_trace_to_via_1 uses 1.5
            ' diameters.
            side_adjust = via_pad_dia 'adjust how far the traces get placed away from the via
            Debug.Print("side: " & min_square_direction)

            'commit the traces to the board
            Try
                ' A false return from TransactionStart is also counted as a failed via, so the
                ' status count covers it.
                If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then

                    value_holder = New Object(2, 1) {}

                    value_holder(0, 0) = width_1
                    value_holder(1, 0) = width_2
                    value_holder(2, 0) = 0
                    value_holder(2, 1) = 0

                    ' The first point is always the via centre. The second point is offset by
                    ' side_adjust: case 0 to smaller X, case 1 to smaller Y, case 2 to larger X
                    ' and case 3 to larger Y.
                    Select Case min_square_direction
                        Case 0
                            value_holder(0, 1) = width_1 - side_adjust
                            value_holder(1, 1) = width_2
                        Case 1
                            value_holder(0, 1) = width_1
                            value_holder(1, 1) = width_2 - side_adjust
                        Case 2
                            value_holder(0, 1) = width_1 + side_adjust
                            value_holder(1, 1) = width_2
                        Case 3
                            value_holder(0, 1) = width_1
                            value_holder(1, 1) = width_2 + side_adjust
                    End Select
                    Debug.Print(value_holder(0, 0) & vbTab & value_holder(1, 0) & vbTab & value_holder(0, 1) & vbTab & value_holder(1, 1))
                    Debug.Print("padsize: " & via_pad_dia)
                    trace = doc.PutTrace(1, net_test, via_pad_dia, 2, value_holder)
                    trace = doc.PutTrace(2, net_test, via_pad_dia, 2, value_holder)
                    trace = doc.PutTrace(4, net_test, via_pad_dia, 2, value_holder)

                    doc.TransactionEnd(True)
                Else
                    failed_vias += 1
                End If
            Catch ex As Exception
                ' On an exception the transaction is closed with False instead of the True used on
                ' success, and the via is counted as failed.
                failed_vias += 1
                Debug.Print("add trace to via failed: " & ex.Message)
                doc.TransactionEnd(False)
            End Try


        Next 'each via

        ' The status text shows how many vias got no trace, so a partial run can be told apart
        ' from a full one.
        If failed_vias > 0 Then
            lbl_status.Text = "Done with add traces to vias, " & failed_vias & " via(s) not traced"
        Else
            lbl_status.Text = "Done with add traces to vias"
        End If

    End Sub
    Sub Cbo_trace_plane_gap_unitsSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbo_trace_plane_gap_units.SelectedIndexChanged
        do_units_conversion()
    End Sub
    Private Sub cmd_add_vias_to_shape_Click(sender As Object, e As EventArgs) Handles cmd_add_vias_to_shape.Click
        add_vias_to_shape()
    End Sub
    ''' <summary>
    ''' The via loop and cavity loop checkboxes exclude each other. Unchecking the other box raises
    ''' its own handler, so setup_via_loop can run twice for one click.
    ''' </summary>
    Private Sub chk_via_loop_outside_CheckedChanged(sender As Object, e As EventArgs) Handles chk_via_loop.CheckedChanged
        If chk_via_loop.Checked Then chk_cavity_loop.Checked = False
        setup_via_loop()
    End Sub

    Private Sub rb_inside_loop_CheckedChanged(sender As Object, e As EventArgs) Handles rb_inside_loop.CheckedChanged
        setup_via_loop()
    End Sub

    Private Sub rb_loop_outside_CheckedChanged(sender As Object, e As EventArgs) Handles rb_outside_loop.CheckedChanged
        setup_via_loop()
    End Sub
    Private Sub chk_fill_shape_interior_CheckedChanged(sender As Object, e As EventArgs) Handles chk_fill_shape_interior.CheckedChanged
        evaluate_fill_interior_checkboxes()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles chk_fill_cavity_interior.CheckedChanged
        evaluate_fill_interior_checkboxes()
    End Sub
    ''' <summary>
    ''' Both fill checkboxes share this routine. The spacing, offset and stagger controls stay
    ''' enabled, and fill_shape_with_vias stays true, as long as either box is checked.
    ''' </summary>
    Public Sub evaluate_fill_interior_checkboxes()
        If chk_fill_shape_interior.Checked Or chk_fill_cavity_interior.Checked Then
            fill_shape_with_vias = True
            chk_stagger_interior_vias.Enabled = True
            lbl_via_spacing.Enabled = True
            txt_spacing_x.Enabled = True
            lbl_x_X_y.Enabled = True
            txt_spacing_y.Enabled = True
            txt_offset_x.Enabled = True
            txt_offset_y.Enabled = True
            lbl_offset_x_X_y.Enabled = True
            lbl_grid_offset_label.Enabled = True
        Else
            fill_shape_with_vias = False
            chk_stagger_interior_vias.Enabled = False
            lbl_via_spacing.Enabled = False
            txt_spacing_x.Enabled = False
            lbl_x_X_y.Enabled = False
            txt_spacing_y.Enabled = False
            txt_offset_x.Enabled = False
            txt_offset_y.Enabled = False
            lbl_offset_x_X_y.Enabled = False
            lbl_grid_offset_label.Enabled = False
        End If
    End Sub
    Private Sub chk_stagger_interior_vias_CheckedChanged(sender As Object, e As EventArgs) Handles chk_stagger_interior_vias.CheckedChanged
        If chk_stagger_interior_vias.Checked Then
            stagger_vias = True
        Else
            stagger_vias = False
        End If
    End Sub
    Private Sub chk_diff_pair_nets_CheckedChanged(sender As Object, e As EventArgs) Handles chk_diff_pair_nets.CheckedChanged
        ' The second net box is only usable while differential pair mode is on, and diff_pair_nets
        ' mirrors that state.
        If chk_diff_pair_nets.Checked Then    'enable 2nd net selection box
            cbo_second_target_net.Enabled = True
            diff_pair_nets = True
        Else
            cbo_second_target_net.Enabled = False
            diff_pair_nets = False
        End If
    End Sub
    ''' <summary>
    ''' A change to either net selection reruns go().
    ''' </summary>
    Private Sub cbo_target_net_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_target_net.SelectedIndexChanged
        go()
    End Sub
    Private Sub cbo_second_target_net_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_second_target_net.SelectedIndexChanged
        go()
    End Sub
    ''' <summary>
    ''' Partial entries such as "", " ", "." or any non-numeric text return early, so
    ''' update_calculations only runs on a parseable value. The comma replacement re-raises this
    ''' event once.
    ''' </summary>
    Private Sub txt_via_pad_diameter_TextChanged(sender As Object, e As EventArgs) Handles txt_via_pad_diameter.TextChanged
        txt_via_pad_diameter.Text = txt_via_pad_diameter.Text.Replace(",", ".")
        If txt_via_pad_diameter.Text = "" Then Exit Sub 'allows blanking out box and replacing with calculated value
        If txt_via_pad_diameter.Text = " " Then Exit Sub
        If txt_via_pad_diameter.Text = "." Then Exit Sub
        If Not IsNumeric(txt_via_pad_diameter.Text) Then Exit Sub
        update_calculations()
    End Sub
    Private Sub txt_freqency_TextChanged(sender As Object, e As EventArgs) Handles txt_freqency.TextChanged
        txt_freqency.Text = txt_freqency.Text.Replace(",", ".")
        If txt_freqency.Text = "" Then Exit Sub 'allows blanking out box and replacing with calculated value
        If txt_freqency.Text = " " Then Exit Sub
        If txt_freqency.Text = "." Then Exit Sub
        If Not IsNumeric(txt_freqency.Text) Then Exit Sub
        ' evaluate_frequency runs before update_calculations here and for txt_er, so the
        ' recalculation sees the evaluated frequency.
        evaluate_frequency()
        update_calculations()
    End Sub
    Private Sub txt_er_TextChanged(sender As Object, e As EventArgs) Handles txt_er.TextChanged
        txt_er.Text = txt_er.Text.Replace(",", ".")
        If txt_er.Text = " " Then Exit Sub
        If txt_er.Text = "" Then Exit Sub  'allows blanking out the box
        If txt_er.Text = "." Then Exit Sub
        If Not IsNumeric(txt_er.Text) Then Exit Sub
        evaluate_frequency()
        update_calculations()
    End Sub
    Private Sub Cmd_add_trace_to_via_Click(sender As Object, e As EventArgs) Handles cmd_add_trace_to_via.Click
        ' The button is wired to add_trace_to_via_2, the routine that picks the direction from the
        ' board outline.
        add_trace_to_via_2()
    End Sub
    Private Sub chk_add_via_property_CheckedChanged(sender As Object, e As EventArgs) Handles chk_add_via_property.CheckedChanged
        If chk_add_via_property.Checked Then
            add_property_to_vias = True
        Else
            add_property_to_vias = False
        End If
        Debug.Print("add_property_to_vias is: " & add_property_to_vias)
    End Sub
    Private Sub cmd_add_new_property_Click(sender As Object, e As EventArgs) Handles cmd_add_new_property.Click
        get_new_via_property()
    End Sub
    Private Sub cbo_via_properties_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_via_properties.SelectedIndexChanged
        ' current_via_property takes the text exactly as shown, without the underscore and
        ' uppercase normalization done on Leave.
        current_via_property = cbo_via_properties.Text
    End Sub

    ''' <summary>
    ''' Typed text is normalized before the lookup, so "my prop" becomes "MY_PROP". It is passed to
    ''' set_new_via_property only when via_properties does not already hold it.
    ''' </summary>
    Private Sub cbo_via_properties_Leave(sender As Object, e As EventArgs) Handles cbo_via_properties.Leave
        'if user types in a new property into the combo box and then clicks off of it, this event handler will make sure that it gets added to the list of properties.
        Dim holder As String
        holder = cbo_via_properties.Text
        holder = holder.Replace(" ", "_")
        holder = UCase(holder)
        If Not via_properties.Contains(holder) Then
            set_new_via_property(holder)
        End If
    End Sub
    Private Sub cmd_delete_vias_with_property_Click(sender As Object, e As EventArgs) Handles cmd_delete_vias_with_property.Click
        delete_vias_with_property()
    End Sub
    Private Sub cmd_select_vias_with_property_Click(sender As Object, e As EventArgs) Handles cmd_select_vias_with_property.Click
        select_vias_with_property()
    End Sub
    Private Sub cmd_add_prop_to_existing_vias_Click(sender As Object, e As EventArgs) Handles cmd_add_prop_to_existing_vias.Click
        add_property_to_existing_vias()
    End Sub
    Private Sub cmd_add_vias_to_pad_Click(sender As Object, e As EventArgs) Handles cmd_add_vias_to_pad.Click
        fill_pad_with_vias()
    End Sub
    Private Sub chk_try_all_spans_CheckedChanged(sender As Object, e As EventArgs) Handles chk_try_all_spans.CheckedChanged
        If chk_try_all_spans.Checked Then
            try_all_spans = True
        Else
            try_all_spans = False
        End If
    End Sub
    Private Sub chk_cavity_loop_CheckedChanged(sender As Object, e As EventArgs) Handles chk_cavity_loop.CheckedChanged
        If chk_cavity_loop.Checked Then chk_via_loop.Checked = False
        setup_via_loop()
    End Sub
    ''' <summary>
    ''' Clearing go_run and setting quit tell the running loops to stop, and the mskeng reference is
    ''' released before the form goes away.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        go_run = False
        quit = True
        mskeng = Nothing
    End Sub
    Private Sub cmd_save_pcb_Click(sender As Object, e As EventArgs) Handles cmd_save_pcb.Click
        doc.Save()
    End Sub
    Private Sub txt_spacing_x_TextChanged(sender As Object, e As EventArgs) Handles txt_spacing_x.TextChanged
        ' Only the check is run and its result is ignored. Unlike the plane obstruct box, this
        ' handler removes no character. The same holds for the other spacing and offset boxes.
        verify_numeric_input(txt_spacing_x)
    End Sub
    Private Sub txt_spacing_y_TextChanged(sender As Object, e As EventArgs) Handles txt_spacing_y.TextChanged
        verify_numeric_input(txt_spacing_y)
    End Sub
    Private Sub txt_offset_x_TextChanged(sender As Object, e As EventArgs) Handles txt_offset_x.TextChanged
        verify_numeric_input(txt_offset_x)
    End Sub
    Private Sub txt_offset_y_TextChanged(sender As Object, e As EventArgs) Handles txt_offset_y.TextChanged
        verify_numeric_input(txt_offset_y)
    End Sub
    ''' <summary>
    ''' A value that CInt accepts becomes both loop_qty and the last good value. CInt rounds, so
    ''' "2.5" gives 2.
    ''' </summary>
    Private Sub txt_loop_qty_TextChanged(sender As Object, e As EventArgs) Handles txt_loop_qty.TextChanged
        'user changed value, 
        Try
            loop_qty = CInt(txt_loop_qty.Text)
            loop_qty_old = loop_qty
        Catch ex As Exception
            txt_loop_qty.Text = loop_qty_old
        End Try
    End Sub


    Private Sub chk_multiple_loops_CheckedChanged(sender As Object, e As EventArgs) Handles chk_multiple_loops.CheckedChanged
        ' The loop quantity and nested-loop controls are only usable while multiple loops are on,
        ' and multiple_loops mirrors the checkbox.
        If chk_multiple_loops.Checked Then
            lbl_loop_qty.Enabled = True
            txt_loop_qty.Enabled = True
            chk_nested_loops.Enabled = True
            multiple_loops = True
        Else
            lbl_loop_qty.Enabled = False
            txt_loop_qty.Enabled = False
            chk_nested_loops.Enabled = False
            multiple_loops = False
        End If
    End Sub

    Private Sub chk_nested_loops_CheckedChanged(sender As Object, e As EventArgs) Handles chk_nested_loops.CheckedChanged
        If chk_nested_loops.Checked Then
            nested_loops = True
        Else
            nested_loops = False
        End If
    End Sub
End Class
