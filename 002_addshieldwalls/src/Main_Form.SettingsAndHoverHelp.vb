' Keeps the form's design settings in step with its text boxes, check boxes and radio buttons,
' runs the shield and outline commands from their buttons, and shows hover help in the status
' label. Each numeric box's TextChanged handler parses valid input into a shared field that the
' drawing routines read. A lone "." or an empty box leaves the field at its last value, and
' invalid text is blanked. clear_mounting_holes builds a mask-engine outline of every mounting
' hole, grows it, and cuts that outline out of the conductive areas it overlaps. PollTimer waits
' for the net and userlayer lists to finish loading, then fills the drop-downs once. The hover
' handlers share the status field: Enter saves the label text into it and Leave puts it back.
Imports MGCPCB
Imports MGCPCBAutomation
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports System.Runtime.InteropServices

Partial Public Class Main_Form
    Inherits Form

    ''' <summary>
    ''' A lone "." or an empty box returns without touching bend_radius, so the user can clear the
    ''' box or start typing ".5" without the old value being lost. For ".5", the "." event is
    ''' skipped and the next event stores 0.5.
    ''' </summary>
    Public Sub Txt_wall_bend_radiusTextChanged(sender As Object, e As EventArgs) Handles txt_wall_bend_radius.TextChanged
        If txt_wall_bend_radius.Text = "." Then
            Exit Sub
        ElseIf txt_wall_bend_radius.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_wall_bend_radius) Then
                bend_radius = CDbl(txt_wall_bend_radius.Text)
            Else
                ' Blanking the box raises TextChanged again. That nested call sees "" and exits,
                ' so bend_radius keeps its last valid value instead of becoming zero.
                txt_wall_bend_radius.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' Passes straight to remove_gates, which works from the current settings fields.
    ''' </summary>
    Public Sub Cmd_remove_gatesClick(sender As Object, e As EventArgs) Handles cmd_remove_gates.Click
        remove_gates()
    End Sub

    ''' <summary>
    ''' gate_opening uses the same rule as the bend radius: "." and "" are ignored, and text that
    ''' fails verify_numeric_input is blanked while the stored value stays.
    ''' </summary>
    Public Sub Txt_gate_openingTextChanged(sender As Object, e As EventArgs) Handles txt_gate_opening.TextChanged
        If txt_gate_opening.Text = "." Then
            Exit Sub
        ElseIf txt_gate_opening.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_gate_opening) Then
                gate_opening = CDbl(txt_gate_opening.Text)
            Else
                txt_gate_opening.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the wall thickness used for the walls around the board outline, kept apart from
    ''' wall_thickness, which the internal-walls box sets.
    ''' </summary>
    Private Sub txt_wall_thickness_ext_TextChanged(sender As Object, e As EventArgs) Handles txt_wall_thickness_ext.TextChanged
        If txt_wall_thickness_ext.Text = "." Then
            Exit Sub
        ElseIf txt_wall_thickness_ext.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_wall_thickness_ext) Then
                wall_thickness_ext = CDbl(txt_wall_thickness_ext.Text)
            Else
                txt_wall_thickness_ext.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets wall_thickness for internal walls, under the same ignore-"."-and-empty rule as the
    ''' other numeric boxes.
    ''' </summary>
    Public Sub Txt_wall_thicknessTextChanged(sender As Object, e As EventArgs) Handles txt_wall_thickness.TextChanged
        If txt_wall_thickness.Text = "." Then
            Exit Sub
        ElseIf txt_wall_thickness.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_wall_thickness) Then
                wall_thickness = CDbl(txt_wall_thickness.Text)
            Else
                txt_wall_thickness.Text = ""
            End If

        End If
    End Sub


    ''' <summary>
    ''' A lone "." is erased here rather than kept, because this box holds a whole number. The erase
    ''' raises TextChanged again, and both calls then stop at the empty check.
    ''' </summary>
    Public Sub Txt_smoothing_factorTextChanged(sender As Object, e As EventArgs) Handles txt_smoothing_factor.TextChanged
        If txt_smoothing_factor.Text = "." Then
            txt_smoothing_factor.Text = ""
        End If
        If txt_smoothing_factor.Text = "" Then Exit Sub
        If verify_numeric_input(txt_smoothing_factor) Then
            ' CInt rounds a fractional entry to the nearest integer, with halves going to the even
            ' neighbour, so "2.5" stores 2 and "3.5" stores 4.
            smoothing_factor = CInt(txt_smoothing_factor.Text)
        Else
            txt_smoothing_factor.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Like the smoothing box, a lone "." is erased, but the value is kept as a Double, so "0.25"
    ''' stores 0.25.
    ''' </summary>
    Public Sub txt_mousehole_clearanceTextChanged(sender As Object, e As EventArgs) Handles txt_mousehole_clearance.TextChanged
        If txt_mousehole_clearance.Text = "." Then
            txt_mousehole_clearance.Text = ""
        End If
        If txt_mousehole_clearance.Text = "" Then Exit Sub
        If verify_numeric_input(txt_mousehole_clearance) Then
            mousehole_clearance = CDbl(txt_mousehole_clearance.Text)
        Else
            txt_mousehole_clearance.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' overall_gate_length keeps its previous value while the box is empty or holds only ".".
    ''' </summary>
    Public Sub Txt_overall_gate_lengthTextChanged(sender As Object, e As EventArgs) Handles txt_overall_gate_length.TextChanged
        If txt_overall_gate_length.Text = "." Then
            Exit Sub
        ElseIf txt_overall_gate_length.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_overall_gate_length) Then
                overall_gate_length = CDbl(txt_overall_gate_length.Text)
            Else
                txt_overall_gate_length.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' Stores route_border_offset from the box under the same parse-or-blank rule.
    ''' </summary>
    Public Sub Txt_route_border_offsetTextChanged(sender As Object, e As EventArgs) Handles txt_route_border_offset.TextChanged
        If txt_route_border_offset.Text = "." Then
            Exit Sub
        ElseIf txt_route_border_offset.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_route_border_offset) Then
                route_border_offset = CDbl(txt_route_border_offset.Text)
            Else
                txt_route_border_offset.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' The value goes into cutout_clearance, the gap between the wall surface and the board cutout
    ''' around it.
    ''' </summary>
    Public Sub Txt_wall_cutout_clearanceTextChanged(sender As Object, e As EventArgs) Handles txt_wall_cutout_clearance.TextChanged
        If txt_wall_cutout_clearance.Text = "." Then
            Exit Sub
        ElseIf txt_wall_cutout_clearance.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_wall_cutout_clearance) Then
                cutout_clearance = CDbl(txt_wall_cutout_clearance.Text)
            Else
                txt_wall_cutout_clearance.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' The value goes into route_clearance, the distance of the route obstruct from the cutouts.
    ''' </summary>
    Public Sub Txt_cutout_to_route_clearanceTextChanged(sender As Object, e As EventArgs) Handles txt_cutout_to_route_clearance.TextChanged
        If txt_cutout_to_route_clearance.Text = "." Then
            Exit Sub
        ElseIf txt_cutout_to_route_clearance.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_cutout_to_route_clearance) Then
                route_clearance = CDbl(txt_cutout_to_route_clearance.Text)
            Else
                txt_cutout_to_route_clearance.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' The value goes into soldermask_clearance, the amount solder mask is pulled back from the
    ''' cutouts.
    ''' </summary>
    Public Sub Txt_cutout_to_sm_clearanceTextChanged(sender As Object, e As EventArgs) Handles txt_cutout_to_sm_clearance.TextChanged
        If txt_cutout_to_sm_clearance.Text = "." Then
            Exit Sub
        ElseIf txt_cutout_to_sm_clearance.Text = "" Then
            Exit Sub
        Else
            If verify_numeric_input(txt_cutout_to_sm_clearance) Then
                soldermask_clearance = CDbl(txt_cutout_to_sm_clearance.Text)
            Else
                txt_cutout_to_sm_clearance.Text = ""
            End If

        End If
    End Sub

    Public Sub Chk_sm_board_outineCheckedChanged(sender As Object, e As EventArgs) Handles chk_sm_board_outine.CheckedChanged
        ' bo_sm_clearance always mirrors the check box state.
        If chk_sm_board_outine.Checked Then
            bo_sm_clearance = True
        Else
            bo_sm_clearance = False
        End If
    End Sub

    Public Sub Cmd_save_board_outlineClick(sender As Object, e As EventArgs) Handles cmd_save_board_outline.Click
        save_board_outline()
    End Sub

    Public Sub Cmd_restore_board_outlineClick(sender As Object, e As EventArgs) Handles cmd_restore_board_outline.Click
        restore_board_outline()
    End Sub


    ''' <summary>
    ''' CheckedChanged fires when a button is cleared as well as when it is set. Only the button
    ''' being set runs set_shield_mode, so one switch saves or restores the clearances once.
    ''' </summary>
    Private Sub rb_shields_go_through_CheckedChanged(sender As Object, e As EventArgs) Handles rb_shields_go_through.CheckedChanged
        ' The go-through and touch buttons both use this checked-only guard, so switching between
        ' them calls set_shield_mode exactly once.
        If rb_shields_go_through.Checked Then set_shield_mode()
    End Sub

    Private Sub rb_top_shield_CheckedChanged(sender As Object, e As EventArgs) Handles rb_top_shield.CheckedChanged
        ' No Checked test here, so set_shield_side_mode runs when this button is cleared as well
        ' as when it is set.
        set_shield_side_mode()
    End Sub

    Private Sub cmd_test_Click(sender As Object, e As EventArgs)
        test_draw_sharp_corner()
    End Sub

    Private Sub cmd_add_touch_shields_to_board_outline_Click(sender As Object, e As EventArgs) Handles cmd_add_touch_shields_to_board_outline.Click
        Dim mbx As Windows.Forms.DialogResult
        ' The save prompt comes first so the user can keep a copy of the design before walls are
        ' added. The wall routine runs whether the answer is Yes or No.
        mbx = MessageBox.Show(Me, "Do you want to save the PCB?", "Save?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If mbx = Windows.Forms.DialogResult.Yes Then
            lbl_status.Text = "Saving PCB . . ."
            ' DoEvents lets the label repaint before doc.Save holds the UI thread.
            System.Windows.Forms.Application.DoEvents()
            doc.Save()
        End If
        add_wall_for_shield_around_board_outline()
        Return
    End Sub

    ' remove conductive areas inside mounting hole circles that are applied to mounting hole objects in the board
    Public Sub clear_mounting_holes()

        ' The mask engine is first created by its plain ProgID, then by the ProgID with prog_id
        ' appended. Its resolution is set to 10 nm, and its unit follows the document's unit, so
        ' point arrays pass between the two without conversion.
        Try
            mskeng = CreateObject("MGCPCBEngines.MaskEngine")
            mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit10nm
            mskeng.CurrentUnit = doc.CurrentUnit
        Catch ex As Exception
            Try
                mskeng = CreateObject("MGCPCBEngines.MaskEngine." & prog_id.ToString)
                mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit10nm
                mskeng.CurrentUnit = doc.CurrentUnit
            Catch ex2 As Exception
                ' Only the first failure's message is reported. End then stops the whole
                ' application, so nothing after this point runs without an engine.
                mask_engine_error(ex.Message)
                End
            End Try
        End Try

        Dim msa As Shape
        Dim MyMask As Mask

        ' One mask gathers every mounting-hole shape, so a single oversize step and one pass over
        ' its shapes cover them all.
        MyMask = mskeng.Masks.Add

        Dim minimum_mask_sizing As Double

        ' These values are about the same length in each unit: 20 mils equals 0.02 inch, and 0.5
        ' mm equals 500 um, about 19.7 mils. Any other unit leaves the sizing at 0, so the
        ' oversize step adds nothing.
        Select Case doc.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                minimum_mask_sizing = 20
            Case EPcbUnit.epcbUnitInch
                minimum_mask_sizing = 0.02
            Case EPcbUnit.epcbUnitMM
                minimum_mask_sizing = 0.5
            Case EPcbUnit.epcbUnitUM
                minimum_mask_sizing = 500
        End Select



        Dim mh As MountingHole
        Dim mhs As MountingHoles
        mhs = doc.MountingHoles(EPcbSelectionType.epcbSelectAll)
        Dim mh_h As Hole
        Dim mh_hs As Holes
        Dim circ_coords As Object
        Dim mh_x, mh_y, mh_dia As Double
        Dim sides As Integer
        ' For each hole of each mounting hole, a circle of the hole's diameter is added at the
        ' mounting hole's position, followed by each of the hole's geometries.
        For Each mh In mhs
            mh_x = mh.PositionX
            mh_y = mh.PositionY
            mh_hs = mh.Holes
            For Each mh_h In mh_hs
                mh_dia = mh_h.Diameter
                circ_coords = app.Utility.CreateCircleXYR(mh_x, mh_y, mh_dia / 2)
                ' Point arrays are indexed (coordinate row, point), so the upper bound of
                ' dimension 2 plus one is the number of points passed to the mask.
                sides = UBound(circ_coords, 2) + 1
                MyMask.Shapes.AddByPointsArray(sides, circ_coords, True)
                Dim mh_geoms As Geometries
                Dim mh_geom As Geometry
                mh_geoms = mh_h.Geometries
                For Each mh_geom In mh_geoms
                    circ_coords = mh_geom.Points
                    sides = UBound(circ_coords, 2) + 1
                    ' Open geometries are added as paths stroked at their own line width with
                    ' round ends, giving them area. Closed geometries are added as filled
                    ' polygons.
                    If Not mh_geom.IsClosed Then
                        Dim line_width As Double
                        line_width = mh_geom.LineWidth
                        MyMask.Shapes.AddByPath(sides, circ_coords, line_width, True, EMaskEngineOversizeType.emeOversizeTypeRound)
                    Else
                        MyMask.Shapes.AddByPointsArray(sides, circ_coords, True)
                    End If

                Next
            Next
        Next

        ' Grows every gathered shape outward by minimum_mask_sizing with rounded corners, so the
        ' copper cleared extends that far beyond each hole and its geometries.
        MyMask.Oversize(minimum_mask_sizing, EMaskEngineOversizeType.emeOversizeTypeRound)

        lbl_status.Text = "Clearing conductive areas"
        System.Windows.Forms.Application.DoEvents()

        Dim layer_obj, new_obj As Object

        ' All cutouts go into one transaction with DRC off. If TransactionStart returns False, no
        ' copper is cut, yet the label still reports done.
        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            pb_status.Maximum = MyMask.Shapes.Count
            pb_status.Step = 1
            For Each msa In MyMask.Shapes
                ' Each shape's second point gives the centre: rows 0 and 1 hold x and y, and row 2
                ' is read as the radius. A centre (100, 200) with radius 30 gives a pick box from
                ' x 70 to 130 and y 170 to 230.
                circ_coords = msa.Points(EMaskEngineUnit.emeUnitCurrent)
                mh_x = circ_coords(0, 1)
                mh_y = circ_coords(1, 1)
                Dim mh_rad As Double
                mh_rad = circ_coords(2, 1)
                Dim mh_rad_x_l, mh_rad_y_l, mh_rad_x_g, mh_rad_y_g As Double
                mh_rad_x_l = mh_x - mh_rad
                mh_rad_x_g = mh_x + mh_rad
                mh_rad_y_l = mh_y - mh_rad
                mh_rad_y_g = mh_y + mh_rad
                ' Only conductor-layer graphics inside that square are picked. The type2 check
                ' below confirms each object's class before it is treated as a ConductiveArea.
                layer_obj = doc.Pick(mh_rad_x_l, mh_rad_y_l, mh_rad_x_g, mh_rad_y_g, EPcbObjectClassType.epcbObjectClassConductorLayerGfx, , False, True, EPcbUnit.epcbUnitCurrent)
                For Each new_obj In layer_obj
                    If new_obj.type2 = EPcbObjectClassType.epcbObjectClassConductorLayerGfx Then
                        Dim cutout_condArea As ConductiveArea
                        cutout_condArea = new_obj
                        Debug.Print("found conductive area on layer " & cutout_condArea.Layer & " and net: " & cutout_condArea.Net.Name)
                        ' The whole grown mask outline is cut out of every conductive area found,
                        ' on whatever layer and net it lies.
                        cutout_condArea.Geometry.PutCutout(circ_coords, EPcbUnit.epcbUnitCurrent)
                    End If
                Next
                ' The progress bar counts one step per mask shape, because its maximum was set to
                ' the shape count. It is reset to zero once all shapes are done.
                pb_status.PerformStep()
            Next
            pb_status.Value = 0
            doc.TransactionEnd(True)
        End If
        lbl_status.Text = "Done clearing conductive areas"
        System.Windows.Forms.Application.DoEvents()
        ' Drops the mask and engine references so the next call builds a fresh engine.
        MyMask = Nothing
        mskeng = Nothing
        Return
    End Sub


    ''' <summary>
    ''' The timer keeps ticking until nets_load_complete is set. The tick that sees it filled
    ''' disables the timer, so the combo boxes are filled only once.
    ''' </summary>
    Private Sub t1_Tick(sender As Object, e As EventArgs) Handles PollTimer.Tick
        If nets_load_complete Then
            Dim a As String
            cbo_select_chassis_net.Items.Clear()
            For Each a In nets_list
                cbo_select_chassis_net.Items.Add(a)
            Next
            Dim ic As Integer
            Dim gnd_chassis As Integer
            ' The default chassis net is the last item containing "GND", unless an item equals
            ' "GND" exactly, which wins and ends the search. For AGND, CHASSIS_GND, GND, VCC the
            ' loop picks index 2. With no match, index 0 is selected.
            For ic = 0 To (cbo_select_chassis_net.Items.Count - 1)
                a = cbo_select_chassis_net.Items(ic).ToString
                If InStr(a, "GND") > 0 Then
                    gnd_chassis = ic
                End If
                If a = "GND" Then
                    gnd_chassis = ic
                    Exit For
                End If
            Next
            cbo_select_chassis_net.SelectedIndex = gnd_chassis
            Dim b As String
            cbo_external_walls_boss_source.Items.Clear()
            cbo_internal_walls_source.Items.Clear()
            cbo_rf_walls_clear_userlayer.Items.Clear()
            cbo_rf_walls_output_userlayer.Items.Clear()
            ' The same userlayer names feed all six userlayer drop-downs, so every source, clear
            ' and output choice comes from one list.
            For Each b In uls_list
                cbo_external_walls_boss_source.Items.Add(b)
                cbo_internal_walls_source.Items.Add(b)
                cbo_rf_walls_clear_userlayer.Items.Add(b)
                cbo_rf_walls_clear_userlayer_1.Items.Add(b)
                cbo_rf_walls_clear_userlayer_2.Items.Add(b)
                cbo_rf_walls_output_userlayer.Items.Add(b)
            Next
            ' Setting Sorted after the items are added sorts the items already in each box.
            cbo_external_walls_boss_source.Sorted = True
            cbo_internal_walls_source.Sorted = True
            cbo_rf_walls_clear_userlayer.Sorted = True
            cbo_rf_walls_clear_userlayer_1.Sorted = True
            cbo_rf_walls_clear_userlayer_2.Sorted = True
            cbo_rf_walls_output_userlayer.Sorted = True
            ' SelectedText replaces the selected part of each box's edit text with the stored
            ' userlayer name for that role.
            cbo_external_walls_boss_source.SelectedText = rf_walls_external_walls_source_userlayer
            cbo_internal_walls_source.SelectedText = rf_walls_internal_walls_source_userlayer
            Debug.Print("rf_walls_clear_userlayer is " & rf_walls_clear_userlayer)
            cbo_rf_walls_clear_userlayer.SelectedText = rf_walls_clear_userlayer
            cbo_rf_walls_clear_userlayer_1.SelectedText = rf_walls_clear_userlayer_1
            cbo_rf_walls_clear_userlayer_2.SelectedText = rf_walls_clear_userlayer_2
            cbo_rf_walls_output_userlayer.SelectedText = rf_walls_output_userlayer
            ' Disabling the timer here is what limits the population to a single run.
            PollTimer.Enabled = False
        End If
    End Sub

    Private Sub rb_shields_touch_CheckedChanged(sender As Object, e As EventArgs) Handles rb_shields_touch.CheckedChanged
        If rb_shields_touch.Checked Then set_shield_mode()
    End Sub

    Private Sub cmd_combine_shapes_Click(sender As Object, e As EventArgs) Handles cmd_combine_shapes.Click
        combine_shapes()
    End Sub

    Private Sub cmd_delete_shield_objects_Click(sender As Object, e As EventArgs) Handles cmd_delete_shield_objects.Click
        delete_shield_objects()
    End Sub

    Private Sub chk_disable_trace_removal_CheckedChanged(sender As Object, e As EventArgs) Handles chk_disable_trace_removal.CheckedChanged
        ' trace_removal is always the opposite of the check box, so checking the box turns trace
        ' removal off.
        If chk_disable_trace_removal.Checked Then
            trace_removal = False
        Else
            trace_removal = True
        End If
    End Sub

#Region "Mouse Enter/Leave events"
    ''' <summary>
    ''' Each Enter handler saves the current status text into the shared status field before showing
    ''' help. The matching Leave handler writes it back, so progress messages return once the
    ''' pointer moves away.
    ''' </summary>
    Private Sub lbl_select_chassis_net_MouseEnter(sender As Object, e As EventArgs) Handles lbl_select_chassis_net.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Select the board's chassis ground net from this drop-down list."
    End Sub

    Private Sub lbl_select_chassis_net_MouseLeave(sender As Object, e As EventArgs) Handles lbl_select_chassis_net.MouseLeave
        lbl_status.Text = status
    End Sub

    ''' <summary>
    ''' The label and its drop-down show identical help, so hovering over either one explains the
    ''' same setting.
    ''' </summary>
    Private Sub cbo_select_chassis_net_MouseEnter(sender As Object, e As EventArgs) Handles cbo_select_chassis_net.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Select the board's chassis ground net from this drop-down list."
    End Sub

    Private Sub cbo_select_chassis_net_MouseLeave(sender As Object, e As EventArgs) Handles cbo_select_chassis_net.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_rf_walls_output_userlayer_MouseEnter(sender As Object, e As EventArgs) Handles lbl_rf_walls_output_userlayer.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Select a userlayer for RF walls to be drawn at actual size."
    End Sub

    Private Sub lbl_rf_walls_output_userlayer_MouseLeave(sender As Object, e As EventArgs) Handles lbl_rf_walls_output_userlayer.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub cbo_rf_walls_output_userlayer_MouseEnter(sender As Object, e As EventArgs) Handles cbo_rf_walls_output_userlayer.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Select a userlayer for RF walls to be drawn at actual size."
    End Sub

    Private Sub cbo_rf_walls_output_userlayer_MouseLeave(sender As Object, e As EventArgs) Handles cbo_rf_walls_output_userlayer.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_internal_walls_source_MouseEnter(sender As Object, e As EventArgs) Handles lbl_internal_walls_source.MouseEnter
        status = lbl_status.Text
        ' The help text tells the user what the internal-wall source layer must hold: lines for
        ' walls and circles for bosses, with line width and circle size ignored.
        lbl_status.Text = "Select a userlayer which has internal wall source objects. Lines for walls and circles for mounting hole bosses. Line width and circle diamter don't matter. Don't include any mounting hole circles that are too far away from walls to be connected to the walls."

    End Sub

    Private Sub lbl_internal_walls_source_MouseLeave(sender As Object, e As EventArgs) Handles lbl_internal_walls_source.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub cbo_internal_walls_source_MouseEnter(sender As Object, e As EventArgs) Handles cbo_internal_walls_source.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Select a userlayer which has internal wall source objects. Lines for walls and circles for mounting hole bosses. Line width and circle diamter don't matter. Don't include any mounting hole circles that are too far away from walls to be connected to the walls."

    End Sub

    Private Sub cbo_internal_walls_source_MouseLeave(sender As Object, e As EventArgs) Handles cbo_internal_walls_source.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_external_walls_boss_source_MouseEnter(sender As Object, e As EventArgs) Handles lbl_external_walls_boss_source.MouseEnter
        status = lbl_status.Text
        ' External walls come from the board outline, so this layer only needs the boss circles
        ' near that outline.
        lbl_status.Text = "Select a userlayer which has external wall source objects. Only include circles that are close enough to the board outline to be connected to the outer walls.  No need to create or select outer wall objects - the board outline will be used for that."
    End Sub

    Private Sub lbl_external_walls_boss_source_MouseLeave(sender As Object, e As EventArgs) Handles lbl_external_walls_boss_source.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub cbo_external_walls_boss_source_MouseEnter(sender As Object, e As EventArgs) Handles cbo_external_walls_boss_source.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Select a userlayer which has external wall source objects. Only include circles that are close enough to the board outline to be connected to the outer walls.  No need to create or select outer wall objects - the board outline will be used for that."
    End Sub

    Private Sub cbo_external_walls_boss_source_MouseLeave(sender As Object, e As EventArgs) Handles cbo_external_walls_boss_source.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_rf_walls_clear_userlayer_MouseEnter(sender As Object, e As EventArgs) Handles lbl_rf_walls_clear_userlayer.MouseEnter
        status = lbl_status.Text
        ' Polygons on this layer mark areas to be kept free of all RF wall objects.
        lbl_status.Text = "Select a userlayer which has polygons in areas to be completely free of all RF wall objects."
    End Sub

    Private Sub lbl_rf_walls_clear_userlayer_MouseLeave(sender As Object, e As EventArgs) Handles lbl_rf_walls_clear_userlayer.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub cbo_rf_walls_clear_userlayer_MouseEnter(sender As Object, e As EventArgs) Handles cbo_rf_walls_clear_userlayer.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Select a userlayer which has polygons in areas to be completely free of all RF wall objects."
    End Sub

    Private Sub cbo_rf_walls_clear_userlayer_MouseLeave(sender As Object, e As EventArgs) Handles cbo_rf_walls_clear_userlayer.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub rb_shields_touch_MouseEnter(sender As Object, e As EventArgs) Handles rb_shields_touch.MouseEnter
        status = lbl_status.Text
        ' The touch method gets help stating that no through-board cutouts are made. Its
        ' counterpart below describes walls passing through cutouts.
        lbl_status.Text = "Method: Shields will touch the board surface.  No cutouts will be made going through the board."
    End Sub

    Private Sub rb_shields_touch_MouseLeave(sender As Object, e As EventArgs) Handles rb_shields_touch.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub rb_shields_go_through_MouseEnter(sender As Object, e As EventArgs) Handles rb_shields_go_through.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Method: Shields will go through cutouts in the board."
    End Sub

    Private Sub rb_shields_go_through_MouseLeave(sender As Object, e As EventArgs) Handles rb_shields_go_through.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_wall_thickness_external_MouseEnter(sender As Object, e As EventArgs) Handles lbl_wall_thickness_external.MouseEnter
        status = lbl_status.Text
        ' External and internal wall thickness have separate help, matching the two fields
        ' wall_thickness_ext and wall_thickness.
        lbl_status.Text = "Thickness of shield walls that will be added around the board outline."
    End Sub

    Private Sub lbl_wall_thickness_external_MouseLeave(sender As Object, e As EventArgs) Handles lbl_wall_thickness_external.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub txt_wall_thickness_ext_MouseEnter(sender As Object, e As EventArgs) Handles txt_wall_thickness_ext.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Thickness of shield walls that will be added around the board outline."
    End Sub

    Private Sub txt_wall_thickness_ext_MouseLeave(sender As Object, e As EventArgs) Handles txt_wall_thickness_ext.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_wall_thickness_MouseEnter(sender As Object, e As EventArgs) Handles lbl_wall_thickness.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Thickness of shield walls in the internal areas of the board."
    End Sub

    Private Sub lbl_wall_thickness_MouseLeave(sender As Object, e As EventArgs) Handles lbl_wall_thickness.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub txt_wall_thickness_MouseEnter(sender As Object, e As EventArgs) Handles txt_wall_thickness.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Thickness of shield walls in the internal areas of the board."
    End Sub

    Private Sub txt_wall_thickness_MouseLeave(sender As Object, e As EventArgs) Handles txt_wall_thickness.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_wall_cutout_clearance_MouseEnter(sender As Object, e As EventArgs) Handles lbl_wall_cutout_clearance.MouseEnter
        status = lbl_status.Text
        ' The help for each clearance box names the two features it spaces apart, matching the
        ' field its TextChanged handler sets.
        lbl_status.Text = "Clearance between the wall surface and the cutout in the board around it."
    End Sub

    Private Sub lbl_wall_cutout_clearance_MouseLeave(sender As Object, e As EventArgs) Handles lbl_wall_cutout_clearance.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub txt_wall_cutout_clearance_MouseEnter(sender As Object, e As EventArgs) Handles txt_wall_cutout_clearance.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Clearance between the wall surface and the cutout in the board around it."
    End Sub

    Private Sub txt_wall_cutout_clearance_MouseLeave(sender As Object, e As EventArgs) Handles txt_wall_cutout_clearance.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_cutout_to_route_clearance_MouseEnter(sender As Object, e As EventArgs) Handles lbl_cutout_to_route_clearance.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Clearance between the board cutouts and any copper features that are near them. A Route Obstruct will be placed at this distance from the cutouts."
    End Sub

    Private Sub lbl_cutout_to_route_clearance_MouseLeave(sender As Object, e As EventArgs) Handles lbl_cutout_to_route_clearance.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub txt_cutout_to_route_clearance_MouseEnter(sender As Object, e As EventArgs) Handles txt_cutout_to_route_clearance.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Clearance between the board cutouts and any copper features that are near them. A Route Obstruct will be placed at this distance from the cutouts."
    End Sub

    Private Sub txt_cutout_to_route_clearance_MouseLeave(sender As Object, e As EventArgs) Handles txt_cutout_to_route_clearance.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub lbl_cutout_to_sm_clearance_MouseEnter(sender As Object, e As EventArgs) Handles lbl_cutout_to_sm_clearance.MouseEnter
        status = lbl_status.Text
        ' Solder-mask clearance help states the pull-back direction: away from the cutouts by the
        ' entered amount.
        lbl_status.Text = "Clearance betweeen the board cutouts and Solder Mask. Solder Mask will be pulled back away from the board cutouts by this amount."
    End Sub

    Private Sub lbl_cutout_to_sm_clearance_MouseLeave(sender As Object, e As EventArgs) Handles lbl_cutout_to_sm_clearance.MouseLeave
        lbl_status.Text = status
    End Sub

    Private Sub txt_cutout_to_sm_clearance_MouseEnter(sender As Object, e As EventArgs) Handles txt_cutout_to_sm_clearance.MouseEnter
        status = lbl_status.Text
        lbl_status.Text = "Clearance betweeen the board cutouts and Solder Mask. Solder Mask will be pulled back away from the board cutouts by this amount."
    End Sub

    ''' <summary>
    ''' Restores the text saved on Enter, the last handler of the save-and-restore pairs.
    ''' </summary>
    Private Sub txt_cutout_to_sm_clearance_MouseLeave(sender As Object, e As EventArgs) Handles txt_cutout_to_sm_clearance.MouseLeave
        lbl_status.Text = status
    End Sub
#End Region

End Class
