' Loads the Add Shield Walls settings from a tab-separated setup file into form fields, scales the
' numeric ones into the open PCB document's unit, and shows them in the form's text boxes.
' load_comboboxes creates any user layer named in the setup that the document lacks, then collects
' every net name and user-layer name into lists. add_walls reads the smoothing factor from the
' form and hands off to one of two wall routines chosen by shield_mode. setup must run before
' load_comboboxes, because the layer names it checks come from the setup file, and an open
' document is needed because the conversion reads doc.CurrentUnit.
Imports MGCPCB

Partial Public Class Main_Form
    Inherits Form


    ''' <summary>
    ''' Parses the setup file line by line, then calls convert_units and fills the text boxes, so
    ''' the form shows values in the document's unit rather than the file's.
    ''' </summary>
    Public Sub setup()

        Dim setup_list As New ArrayList
        Dim setup_file, msg_txt As String
        Dim output_line As Integer
        Dim split_line As String()

        ' The file is looked up relative to the folder the executable started from, not the
        ' current working directory.
        setup_file = System.Windows.Forms.Application.StartupPath + "\setup_files\add_shield_walls_setup.txt"

        If Not System.IO.File.Exists(setup_file) Then
            msg_txt = "The setup file needed for Add Shield Walls is missing." + vbCrLf + vbCrLf
            msg_txt = msg_txt + "The file should be located at: " + vbCrLf + vbCrLf
            msg_txt = msg_txt + setup_file + vbCrLf + vbCrLf
            msg_txt = msg_txt + "Please correct this then try again. "
            MsgBox(msg_txt)
            System.Windows.Forms.Application.Exit()
        End If


        ' Each item of the returned list is tested below as one "key<TAB>value" line.
        setup_list = read_file(setup_file)

        ' Every line is checked against every key, so if a key appears twice, the later line's
        ' value is the one kept.
        For output_line = 0 To setup_list.Count - 1
            ' InStr returning 1 means the key sits at the very start of the line. Because this is
            ' prefix matching, a short key would also match longer keys that begin with it; see
            ' the tab-suffixed tests for rf_walls_clear_userlayer and wall_thickness.
            If InStr(setup_list.Item(output_line), "rf_walls_output_userlayer") = 1 Then
                ' The value is the second tab-separated field, and any further fields are ignored.
                ' A matching line with no tab yields a one-element array, so split_line(1) throws.
                split_line = Split(setup_list.Item(output_line), vbTab)
                rf_walls_output_userlayer = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "rf_walls_external_walls_source_userlayer") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                rf_walls_external_walls_source_userlayer = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "rf_walls_internal_walls_source_userlayer") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                rf_walls_internal_walls_source_userlayer = split_line(1)
            End If
            ' The trailing tab keeps this test from matching "rf_walls_clear_userlayer_1<TAB>..."
            ' or "_2", which begin with the same text.
            If InStr(setup_list.Item(output_line), "rf_walls_clear_userlayer" & vbTab) = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                rf_walls_clear_userlayer = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "rf_walls_clear_userlayer_1") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                rf_walls_clear_userlayer_1 = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "rf_walls_clear_userlayer_2") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                rf_walls_clear_userlayer_2 = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "unit") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                unit = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "wall_thickness_ext") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                wall_thickness_ext = split_line(1)
            End If
            ' As above, the tab stops "wall_thickness_ext<TAB>..." from also setting
            ' wall_thickness.
            If InStr(setup_list.Item(output_line), "wall_thickness" & vbTab) = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                wall_thickness = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "screw_mount_boss_diameter") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                screw_mount_boss_diameter = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "gate_opening") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                gate_opening = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "bend_radius") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                bend_radius = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "overall_gate_length") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                overall_gate_length = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "route_border_offset") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                route_border_offset = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "cutout_clearance") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                cutout_clearance = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "route_clearance") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                route_clearance = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "soldermask_clearance") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                soldermask_clearance = split_line(1)
            End If
            ' smoothing_factor is not scaled by convert_units or shown here; add_walls overwrites
            ' it from txt_smoothing_factor.
            If InStr(setup_list.Item(output_line), "smoothing_factor") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                smoothing_factor = split_line(1)
            End If
            If InStr(setup_list.Item(output_line), "mousehole_clearance") = 1 Then
                split_line = Split(setup_list.Item(output_line), vbTab)
                mousehole_clearance = split_line(1)
            End If
        Next

        'convert the setup file units to the document units
        convert_units()
        'populate the forms with the default values
        txt_wall_thickness_ext.Text = Math.Round(wall_thickness_ext, 3)
        ' Rounding to three decimals applies only to the displayed text; the fields keep full
        ' precision for later use.
        txt_wall_thickness.Text = Math.Round(wall_thickness, 3)
        txt_screw_mount_boss_diameter.Text = Math.Round(screw_mount_boss_diameter, 3)
        txt_gate_opening.Text = Math.Round(gate_opening, 3)
        txt_wall_bend_radius.Text = Math.Round(bend_radius, 3)
        txt_overall_gate_length.Text = Math.Round(overall_gate_length, 3)
        txt_route_border_offset.Text = Math.Round(route_border_offset, 3)
        ' The saved copies hold the rounded value, matching what the text box shows, not the
        ' unrounded field.
        route_border_offset_save = Math.Round(route_border_offset, 3)
        txt_wall_cutout_clearance.Text = Math.Round(cutout_clearance, 3)
        cutout_clearance_save = Math.Round(cutout_clearance, 3)
        txt_cutout_to_sm_clearance.Text = Math.Round(soldermask_clearance, 3)
        txt_cutout_to_route_clearance.Text = Math.Round(route_clearance, 3)
        txt_mousehole_clearance.Text = Math.Round(mousehole_clearance, 3)

    End Sub

    ''' <summary>
    ''' Converts in two stages, from the setup unit code to mils and then from mils to the document
    ''' unit, multiplying each field in place. It must run exactly once after parsing, or the values
    ''' are scaled again.
    ''' </summary>
    Public Sub convert_units()

        Dim uconv As Double
        ' convert the setup file values to mils
        Select Case unit
            ' Worked example: unit 3 with a value of 0.02 gives 0.02 × 1000 = 20 mils in this
            ' stage. A document in millimetres then gives 20 × 0.0254 = 0.508.
            Case 2
                uconv = 1
            Case 3
                uconv = 1000
            Case 4
                uconv = 39.37008
            Case 5
                uconv = 0.03937008
        End Select
        ' Only length values are scaled here; smoothing_factor is left as read.
        wall_thickness_ext = wall_thickness_ext * uconv
        wall_thickness = wall_thickness * uconv
        screw_mount_boss_diameter = screw_mount_boss_diameter * uconv
        gate_opening = gate_opening * uconv
        bend_radius = bend_radius * uconv
        overall_gate_length = overall_gate_length * uconv
        route_border_offset = route_border_offset * uconv
        cutout_clearance = cutout_clearance * uconv
        route_clearance = route_clearance * uconv
        soldermask_clearance = soldermask_clearance * uconv
        mousehole_clearance = mousehole_clearance * uconv

        ' The factor now maps mils to the unit the PCB document is currently displaying, so the
        ' form matches the editor.
        Select Case doc.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                uconv = 1
            Case EPcbUnit.epcbUnitInch
                uconv = 0.001
            Case EPcbUnit.epcbUnitMM
                uconv = 0.0254
            Case EPcbUnit.epcbUnitUM
                uconv = 25.4
        End Select
        wall_thickness_ext = wall_thickness_ext * uconv
        wall_thickness = wall_thickness * uconv
        screw_mount_boss_diameter = screw_mount_boss_diameter * uconv
        gate_opening = gate_opening * uconv
        bend_radius = bend_radius * uconv
        overall_gate_length = overall_gate_length * uconv
        route_border_offset = route_border_offset * uconv
        cutout_clearance = cutout_clearance * uconv
        route_clearance = route_clearance * uconv
        soldermask_clearance = soldermask_clearance * uconv
        mousehole_clearance = mousehole_clearance * uconv

    End Sub

    ''' <summary>
    ''' Gathers net names and ensures the six configured user layers exist. It then gathers all
    ''' user-layer names and marks loading as done.
    ''' </summary>
    Public Sub load_comboboxes()

        Dim nets As Nets
        ' Selects every net regardless of selection state, with "*" matching all names.
        nets = doc.Nets(EPcbSelectionType.epcbSelectAll, False, "*")
        Dim net As Net

        ' Cleared first, so calling this again does not duplicate names.
        nets_list.Clear()

        For Each net In nets
            nets_list.Add(net.Name)

        Next

        Dim my_layer As MGCPCB.UserLayer
        Dim my_layers As MGCPCB.UserLayers

        my_layer = Nothing
        ' FindUserLayer returns Nothing when no layer has that name, which triggers creation, so
        ' later steps can rely on each configured layer existing.
        my_layer = doc.FindUserLayer(rf_walls_output_userlayer)
        If my_layer Is Nothing Then
            CreateUserLayer(rf_walls_output_userlayer)
        End If
        my_layer = Nothing
        my_layer = doc.FindUserLayer(rf_walls_external_walls_source_userlayer)
        If my_layer Is Nothing Then
            CreateUserLayer(rf_walls_external_walls_source_userlayer)
        End If
        my_layer = Nothing
        my_layer = doc.FindUserLayer(rf_walls_internal_walls_source_userlayer)
        If my_layer Is Nothing Then
            CreateUserLayer(rf_walls_internal_walls_source_userlayer)
        End If
        my_layer = Nothing
        my_layer = doc.FindUserLayer(rf_walls_clear_userlayer)
        If my_layer Is Nothing Then
            CreateUserLayer(rf_walls_clear_userlayer)
        End If
        my_layer = Nothing
        my_layer = doc.FindUserLayer(rf_walls_clear_userlayer_1)
        If my_layer Is Nothing Then
            CreateUserLayer(rf_walls_clear_userlayer_1)
        End If
        my_layer = Nothing
        my_layer = doc.FindUserLayer(rf_walls_clear_userlayer_2)
        If my_layer Is Nothing Then
            CreateUserLayer(rf_walls_clear_userlayer_2)
        End If

        ' The layer list is built after the creation steps, so newly created layers are included.
        uls_list.Clear()
        my_layers = doc.UserLayers
        For Each my_layer In my_layers
            uls_list.Add(my_layer.Name)
        Next

        ' Flag set only after both lists are filled.
        nets_load_complete = True

        lbl_status.Text = "Loading PCB data is complete.  Ready to proceed. "

    End Sub

    ''' <summary>
    ''' Validates the smoothing factor, then runs the wall routine for the current mode.
    ''' </summary>
    Public Sub add_walls()

        Try
            ' Assigning the text converts it implicitly; empty or non-numeric input throws and is
            ' caught below. The 1–4 range in the message is not checked here.
            smoothing_factor = txt_smoothing_factor.Text
        Catch ex As Exception
            MessageBox.Show(Me, "Invalid Smoothing Factor value.  Please input an integer value (1-4) and try again.", "Invalid Smoothing Factor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try


        ' A shield_mode other than 0 or 1 matches no case, so nothing is added.
        Select Case shield_mode
            Case 0
                add_walls_without_cutout()
            Case 1
                add_walls_with_cutout()
        End Select

    End Sub

End Class
