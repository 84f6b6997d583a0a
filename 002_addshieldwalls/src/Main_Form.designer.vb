Partial Class Main_Form
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main_Form))
        Me.dlg_save = New System.Windows.Forms.SaveFileDialog()
        Me.dlg_open = New System.Windows.Forms.OpenFileDialog()
        Me.dlg_folder = New System.Windows.Forms.FolderBrowserDialog()
        Me.PollTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cmd_quit = New System.Windows.Forms.Button()
        Me.textBox2 = New System.Windows.Forms.TextBox()
        Me.lbl_status = New System.Windows.Forms.Label()
        Me.chk_topmost = New System.Windows.Forms.CheckBox()
        Me.lbl_wall_thickness = New System.Windows.Forms.Label()
        Me.txt_wall_thickness = New System.Windows.Forms.TextBox()
        Me.cmd_add_wall = New System.Windows.Forms.Button()
        Me.lbl_add_wall = New System.Windows.Forms.Label()
        Me.lbl_wall_cutout_clearance = New System.Windows.Forms.Label()
        Me.txt_wall_cutout_clearance = New System.Windows.Forms.TextBox()
        Me.lbl_cutout_to_route_clearance = New System.Windows.Forms.Label()
        Me.txt_cutout_to_route_clearance = New System.Windows.Forms.TextBox()
        Me.lbl_cutout_to_sm_clearance = New System.Windows.Forms.Label()
        Me.txt_cutout_to_sm_clearance = New System.Windows.Forms.TextBox()
        Me.lbl_screw_mount_boss_diameter = New System.Windows.Forms.Label()
        Me.txt_screw_mount_boss_diameter = New System.Windows.Forms.TextBox()
        Me.lbl_status_label = New System.Windows.Forms.Label()
        Me.lbl_wall_bend_radius = New System.Windows.Forms.Label()
        Me.txt_wall_bend_radius = New System.Windows.Forms.TextBox()
        Me.lbl_gate_opening = New System.Windows.Forms.Label()
        Me.txt_gate_opening = New System.Windows.Forms.TextBox()
        Me.lbl_gate_layer_instruction = New System.Windows.Forms.Label()
        Me.lbl_remove_gates = New System.Windows.Forms.Label()
        Me.grp_gate_removal = New System.Windows.Forms.GroupBox()
        Me.txt_overall_gate_length = New System.Windows.Forms.TextBox()
        Me.lbl_overall_gate_length = New System.Windows.Forms.Label()
        Me.cmd_remove_gates = New System.Windows.Forms.Button()
        Me.cmd_add_curves_to_path = New System.Windows.Forms.Button()
        Me.lbl_add_curves_to_path = New System.Windows.Forms.Label()
        Me.lbl_smoothing_factor = New System.Windows.Forms.Label()
        Me.txt_smoothing_factor = New System.Windows.Forms.TextBox()
        Me.lbl_route_border_offset = New System.Windows.Forms.Label()
        Me.txt_route_border_offset = New System.Windows.Forms.TextBox()
        Me.lbl_units = New System.Windows.Forms.Label()
        Me.chk_sm_board_outine = New System.Windows.Forms.CheckBox()
        Me.lbl_save_board_outline = New System.Windows.Forms.Label()
        Me.cmd_save_board_outline = New System.Windows.Forms.Button()
        Me.lbl_restore_board_outline = New System.Windows.Forms.Label()
        Me.cmd_restore_board_outline = New System.Windows.Forms.Button()
        Me.rb_top_shield = New System.Windows.Forms.RadioButton()
        Me.rb_bottom_shield = New System.Windows.Forms.RadioButton()
        Me.lbl_select_side = New System.Windows.Forms.Label()
        Me.grp_mode = New System.Windows.Forms.GroupBox()
        Me.cbo_rf_walls_clear_userlayer_2 = New System.Windows.Forms.ComboBox()
        Me.lbl_rf_walls_clear_userlayer_2 = New System.Windows.Forms.Label()
        Me.cbo_rf_walls_clear_userlayer_1 = New System.Windows.Forms.ComboBox()
        Me.cbo_rf_walls_clear_userlayer = New System.Windows.Forms.ComboBox()
        Me.lbl_rf_walls_clear_userlayer_1 = New System.Windows.Forms.Label()
        Me.lbl_rf_walls_clear_userlayer = New System.Windows.Forms.Label()
        Me.cbo_rf_walls_output_userlayer = New System.Windows.Forms.ComboBox()
        Me.lbl_rf_walls_output_userlayer = New System.Windows.Forms.Label()
        Me.cbo_external_walls_boss_source = New System.Windows.Forms.ComboBox()
        Me.lbl_external_walls_boss_source = New System.Windows.Forms.Label()
        Me.cbo_internal_walls_source = New System.Windows.Forms.ComboBox()
        Me.lbl_internal_walls_source = New System.Windows.Forms.Label()
        Me.cbo_select_chassis_net = New System.Windows.Forms.ComboBox()
        Me.lbl_select_chassis_net = New System.Windows.Forms.Label()
        Me.rb_shields_touch = New System.Windows.Forms.RadioButton()
        Me.rb_shields_go_through = New System.Windows.Forms.RadioButton()
        Me.cmd_add_touch_shields_to_board_outline = New System.Windows.Forms.Button()
        Me.lbl_add_touch_shields_to_board_outline = New System.Windows.Forms.Label()
        Me.pb_status = New System.Windows.Forms.ProgressBar()
        Me.cmd_combine_shapes = New System.Windows.Forms.Button()
        Me.lbl_combine_shapes = New System.Windows.Forms.Label()
        Me.lbl_wall_thickness_external = New System.Windows.Forms.Label()
        Me.txt_wall_thickness_ext = New System.Windows.Forms.TextBox()
        Me.lbl_delete_shield_objects = New System.Windows.Forms.Label()
        Me.cmd_delete_shield_objects = New System.Windows.Forms.Button()
        Me.chk_disable_trace_removal = New System.Windows.Forms.CheckBox()
        Me.lbl_save_pcb = New System.Windows.Forms.Label()
        Me.cmd_save_pcb = New System.Windows.Forms.Button()
        Me.lbl_mousehole_clearance = New System.Windows.Forms.Label()
        Me.txt_mousehole_clearance = New System.Windows.Forms.TextBox()
        Me.chk_disable_via_removal = New System.Windows.Forms.CheckBox()
        Me.lbl_clear_mtg_holes = New System.Windows.Forms.Label()
        Me.cmd_clear_mtg_holes = New System.Windows.Forms.Button()
        Me.grp_gate_removal.SuspendLayout()
        Me.grp_mode.SuspendLayout()
        Me.SuspendLayout()
        '
        'dlg_open
        '
        Me.dlg_open.RestoreDirectory = True
        '
        'PollTimer
        '
        Me.PollTimer.Interval = 200
        '
        'cmd_quit
        '
        Me.cmd_quit.BackColor = System.Drawing.Color.DarkRed
        Me.cmd_quit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_quit.ForeColor = System.Drawing.Color.White
        Me.cmd_quit.Location = New System.Drawing.Point(551, 676)
        Me.cmd_quit.Name = "cmd_quit"
        Me.cmd_quit.Size = New System.Drawing.Size(65, 25)
        Me.cmd_quit.TabIndex = 7
        Me.cmd_quit.Text = "E X I T"
        Me.cmd_quit.UseVisualStyleBackColor = False
        '
        'textBox2
        '
        Me.textBox2.BackColor = System.Drawing.Color.DarkRed
        Me.textBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.textBox2.Location = New System.Drawing.Point(7, 245)
        Me.textBox2.Multiline = True
        Me.textBox2.Name = "textBox2"
        Me.textBox2.Size = New System.Drawing.Size(620, 2)
        Me.textBox2.TabIndex = 26
        '
        'lbl_status
        '
        Me.lbl_status.BackColor = System.Drawing.SystemColors.Control
        Me.lbl_status.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbl_status.Location = New System.Drawing.Point(11, 706)
        Me.lbl_status.Name = "lbl_status"
        Me.lbl_status.Size = New System.Drawing.Size(610, 53)
        Me.lbl_status.TabIndex = 29
        Me.lbl_status.Text = "Status:"
        Me.lbl_status.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chk_topmost
        '
        Me.chk_topmost.Location = New System.Drawing.Point(456, 681)
        Me.chk_topmost.Name = "chk_topmost"
        Me.chk_topmost.Size = New System.Drawing.Size(95, 20)
        Me.chk_topmost.TabIndex = 34
        Me.chk_topmost.Text = "Keep on Top"
        Me.chk_topmost.UseVisualStyleBackColor = True
        '
        'lbl_wall_thickness
        '
        Me.lbl_wall_thickness.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_wall_thickness.Location = New System.Drawing.Point(61, 321)
        Me.lbl_wall_thickness.Name = "lbl_wall_thickness"
        Me.lbl_wall_thickness.Size = New System.Drawing.Size(155, 15)
        Me.lbl_wall_thickness.TabIndex = 40
        Me.lbl_wall_thickness.Text = "Internal Wall Thickness"
        '
        'txt_wall_thickness
        '
        Me.txt_wall_thickness.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_wall_thickness.Location = New System.Drawing.Point(11, 316)
        Me.txt_wall_thickness.Name = "txt_wall_thickness"
        Me.txt_wall_thickness.Size = New System.Drawing.Size(45, 22)
        Me.txt_wall_thickness.TabIndex = 8
        '
        'cmd_add_wall
        '
        Me.cmd_add_wall.BackColor = System.Drawing.Color.SteelBlue
        Me.cmd_add_wall.Location = New System.Drawing.Point(16, 624)
        Me.cmd_add_wall.Name = "cmd_add_wall"
        Me.cmd_add_wall.Size = New System.Drawing.Size(25, 25)
        Me.cmd_add_wall.TabIndex = 21
        Me.cmd_add_wall.UseVisualStyleBackColor = False
        '
        'lbl_add_wall
        '
        Me.lbl_add_wall.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_wall.ForeColor = System.Drawing.Color.DarkBlue
        Me.lbl_add_wall.Location = New System.Drawing.Point(46, 629)
        Me.lbl_add_wall.Name = "lbl_add_wall"
        Me.lbl_add_wall.Size = New System.Drawing.Size(225, 15)
        Me.lbl_add_wall.TabIndex = 45
        Me.lbl_add_wall.Text = "Add Internal Walls"
        '
        'lbl_wall_cutout_clearance
        '
        Me.lbl_wall_cutout_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbl_wall_cutout_clearance.Location = New System.Drawing.Point(61, 351)
        Me.lbl_wall_cutout_clearance.Name = "lbl_wall_cutout_clearance"
        Me.lbl_wall_cutout_clearance.Size = New System.Drawing.Size(155, 15)
        Me.lbl_wall_cutout_clearance.TabIndex = 51
        Me.lbl_wall_cutout_clearance.Text = "Cutout Clearance"
        '
        'txt_wall_cutout_clearance
        '
        Me.txt_wall_cutout_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_wall_cutout_clearance.Location = New System.Drawing.Point(11, 346)
        Me.txt_wall_cutout_clearance.Name = "txt_wall_cutout_clearance"
        Me.txt_wall_cutout_clearance.Size = New System.Drawing.Size(45, 22)
        Me.txt_wall_cutout_clearance.TabIndex = 9
        '
        'lbl_cutout_to_route_clearance
        '
        Me.lbl_cutout_to_route_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_cutout_to_route_clearance.Location = New System.Drawing.Point(61, 380)
        Me.lbl_cutout_to_route_clearance.Name = "lbl_cutout_to_route_clearance"
        Me.lbl_cutout_to_route_clearance.Size = New System.Drawing.Size(185, 15)
        Me.lbl_cutout_to_route_clearance.TabIndex = 53
        Me.lbl_cutout_to_route_clearance.Text = "Route Clearance"
        '
        'txt_cutout_to_route_clearance
        '
        Me.txt_cutout_to_route_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_cutout_to_route_clearance.Location = New System.Drawing.Point(11, 376)
        Me.txt_cutout_to_route_clearance.Name = "txt_cutout_to_route_clearance"
        Me.txt_cutout_to_route_clearance.Size = New System.Drawing.Size(45, 22)
        Me.txt_cutout_to_route_clearance.TabIndex = 10
        '
        'lbl_cutout_to_sm_clearance
        '
        Me.lbl_cutout_to_sm_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_cutout_to_sm_clearance.Location = New System.Drawing.Point(61, 410)
        Me.lbl_cutout_to_sm_clearance.Name = "lbl_cutout_to_sm_clearance"
        Me.lbl_cutout_to_sm_clearance.Size = New System.Drawing.Size(210, 15)
        Me.lbl_cutout_to_sm_clearance.TabIndex = 55
        Me.lbl_cutout_to_sm_clearance.Text = "Solder Mask Clearance"
        '
        'txt_cutout_to_sm_clearance
        '
        Me.txt_cutout_to_sm_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_cutout_to_sm_clearance.Location = New System.Drawing.Point(11, 406)
        Me.txt_cutout_to_sm_clearance.Name = "txt_cutout_to_sm_clearance"
        Me.txt_cutout_to_sm_clearance.Size = New System.Drawing.Size(45, 22)
        Me.txt_cutout_to_sm_clearance.TabIndex = 11
        '
        'lbl_screw_mount_boss_diameter
        '
        Me.lbl_screw_mount_boss_diameter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_screw_mount_boss_diameter.Location = New System.Drawing.Point(61, 440)
        Me.lbl_screw_mount_boss_diameter.Name = "lbl_screw_mount_boss_diameter"
        Me.lbl_screw_mount_boss_diameter.Size = New System.Drawing.Size(210, 15)
        Me.lbl_screw_mount_boss_diameter.TabIndex = 57
        Me.lbl_screw_mount_boss_diameter.Text = "Screw Mount Boss Diameter"
        '
        'txt_screw_mount_boss_diameter
        '
        Me.txt_screw_mount_boss_diameter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_screw_mount_boss_diameter.Location = New System.Drawing.Point(11, 436)
        Me.txt_screw_mount_boss_diameter.Name = "txt_screw_mount_boss_diameter"
        Me.txt_screw_mount_boss_diameter.Size = New System.Drawing.Size(45, 22)
        Me.txt_screw_mount_boss_diameter.TabIndex = 12
        '
        'lbl_status_label
        '
        Me.lbl_status_label.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbl_status_label.ForeColor = System.Drawing.Color.DarkBlue
        Me.lbl_status_label.Location = New System.Drawing.Point(11, 686)
        Me.lbl_status_label.Name = "lbl_status_label"
        Me.lbl_status_label.Size = New System.Drawing.Size(58, 15)
        Me.lbl_status_label.TabIndex = 58
        Me.lbl_status_label.Text = "Status:"
        '
        'lbl_wall_bend_radius
        '
        Me.lbl_wall_bend_radius.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_wall_bend_radius.Location = New System.Drawing.Point(406, 437)
        Me.lbl_wall_bend_radius.Name = "lbl_wall_bend_radius"
        Me.lbl_wall_bend_radius.Size = New System.Drawing.Size(210, 15)
        Me.lbl_wall_bend_radius.TabIndex = 60
        Me.lbl_wall_bend_radius.Text = "Wall Bend Radius"
        '
        'txt_wall_bend_radius
        '
        Me.txt_wall_bend_radius.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_wall_bend_radius.Location = New System.Drawing.Point(356, 432)
        Me.txt_wall_bend_radius.Name = "txt_wall_bend_radius"
        Me.txt_wall_bend_radius.Size = New System.Drawing.Size(45, 22)
        Me.txt_wall_bend_radius.TabIndex = 17
        '
        'lbl_gate_opening
        '
        Me.lbl_gate_opening.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_gate_opening.Location = New System.Drawing.Point(70, 30)
        Me.lbl_gate_opening.Name = "lbl_gate_opening"
        Me.lbl_gate_opening.Size = New System.Drawing.Size(210, 15)
        Me.lbl_gate_opening.TabIndex = 62
        Me.lbl_gate_opening.Text = "Metal to Metal Gate Opening"
        '
        'txt_gate_opening
        '
        Me.txt_gate_opening.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_gate_opening.Location = New System.Drawing.Point(20, 25)
        Me.txt_gate_opening.Name = "txt_gate_opening"
        Me.txt_gate_opening.Size = New System.Drawing.Size(45, 22)
        Me.txt_gate_opening.TabIndex = 15
        '
        'lbl_gate_layer_instruction
        '
        Me.lbl_gate_layer_instruction.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_gate_layer_instruction.Location = New System.Drawing.Point(20, 81)
        Me.lbl_gate_layer_instruction.Name = "lbl_gate_layer_instruction"
        Me.lbl_gate_layer_instruction.Size = New System.Drawing.Size(255, 35)
        Me.lbl_gate_layer_instruction.TabIndex = 65
        Me.lbl_gate_layer_instruction.Text = "* put circles on user layer in center of gate location"
        '
        'lbl_remove_gates
        '
        Me.lbl_remove_gates.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_remove_gates.Location = New System.Drawing.Point(55, 130)
        Me.lbl_remove_gates.Name = "lbl_remove_gates"
        Me.lbl_remove_gates.Size = New System.Drawing.Size(230, 15)
        Me.lbl_remove_gates.TabIndex = 66
        Me.lbl_remove_gates.Text = "Remove Gates from Selected Lines"
        '
        'grp_gate_removal
        '
        Me.grp_gate_removal.Controls.Add(Me.txt_overall_gate_length)
        Me.grp_gate_removal.Controls.Add(Me.lbl_overall_gate_length)
        Me.grp_gate_removal.Controls.Add(Me.cmd_remove_gates)
        Me.grp_gate_removal.Controls.Add(Me.txt_gate_opening)
        Me.grp_gate_removal.Controls.Add(Me.lbl_gate_opening)
        Me.grp_gate_removal.Controls.Add(Me.lbl_remove_gates)
        Me.grp_gate_removal.Controls.Add(Me.lbl_gate_layer_instruction)
        Me.grp_gate_removal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grp_gate_removal.ForeColor = System.Drawing.Color.DarkBlue
        Me.grp_gate_removal.Location = New System.Drawing.Point(331, 255)
        Me.grp_gate_removal.Name = "grp_gate_removal"
        Me.grp_gate_removal.Size = New System.Drawing.Size(295, 170)
        Me.grp_gate_removal.TabIndex = 68
        Me.grp_gate_removal.TabStop = False
        Me.grp_gate_removal.Text = "Gate Removal"
        '
        'txt_overall_gate_length
        '
        Me.txt_overall_gate_length.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_overall_gate_length.Location = New System.Drawing.Point(20, 50)
        Me.txt_overall_gate_length.Name = "txt_overall_gate_length"
        Me.txt_overall_gate_length.Size = New System.Drawing.Size(45, 22)
        Me.txt_overall_gate_length.TabIndex = 16
        '
        'lbl_overall_gate_length
        '
        Me.lbl_overall_gate_length.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_overall_gate_length.Location = New System.Drawing.Point(70, 55)
        Me.lbl_overall_gate_length.Name = "lbl_overall_gate_length"
        Me.lbl_overall_gate_length.Size = New System.Drawing.Size(210, 15)
        Me.lbl_overall_gate_length.TabIndex = 69
        Me.lbl_overall_gate_length.Text = "Overall Gate Length"
        '
        'cmd_remove_gates
        '
        Me.cmd_remove_gates.Location = New System.Drawing.Point(25, 125)
        Me.cmd_remove_gates.Name = "cmd_remove_gates"
        Me.cmd_remove_gates.Size = New System.Drawing.Size(25, 25)
        Me.cmd_remove_gates.TabIndex = 67
        Me.cmd_remove_gates.UseVisualStyleBackColor = True
        '
        'cmd_add_curves_to_path
        '
        Me.cmd_add_curves_to_path.Location = New System.Drawing.Point(356, 461)
        Me.cmd_add_curves_to_path.Name = "cmd_add_curves_to_path"
        Me.cmd_add_curves_to_path.Size = New System.Drawing.Size(25, 25)
        Me.cmd_add_curves_to_path.TabIndex = 69
        Me.cmd_add_curves_to_path.UseVisualStyleBackColor = True
        '
        'lbl_add_curves_to_path
        '
        Me.lbl_add_curves_to_path.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_curves_to_path.Location = New System.Drawing.Point(381, 466)
        Me.lbl_add_curves_to_path.Name = "lbl_add_curves_to_path"
        Me.lbl_add_curves_to_path.Size = New System.Drawing.Size(135, 15)
        Me.lbl_add_curves_to_path.TabIndex = 70
        Me.lbl_add_curves_to_path.Text = "Add Bends to Path"
        '
        'lbl_smoothing_factor
        '
        Me.lbl_smoothing_factor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_smoothing_factor.Location = New System.Drawing.Point(61, 472)
        Me.lbl_smoothing_factor.Name = "lbl_smoothing_factor"
        Me.lbl_smoothing_factor.Size = New System.Drawing.Size(155, 22)
        Me.lbl_smoothing_factor.TabIndex = 72
        Me.lbl_smoothing_factor.Text = "Smoothing Factor ( 1 - 4 )"
        '
        'txt_smoothing_factor
        '
        Me.txt_smoothing_factor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_smoothing_factor.Location = New System.Drawing.Point(11, 466)
        Me.txt_smoothing_factor.Name = "txt_smoothing_factor"
        Me.txt_smoothing_factor.Size = New System.Drawing.Size(45, 22)
        Me.txt_smoothing_factor.TabIndex = 13
        '
        'lbl_route_border_offset
        '
        Me.lbl_route_border_offset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbl_route_border_offset.Location = New System.Drawing.Point(61, 501)
        Me.lbl_route_border_offset.Name = "lbl_route_border_offset"
        Me.lbl_route_border_offset.Size = New System.Drawing.Size(155, 15)
        Me.lbl_route_border_offset.TabIndex = 74
        Me.lbl_route_border_offset.Text = "Route Border Clearance"
        '
        'txt_route_border_offset
        '
        Me.txt_route_border_offset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_route_border_offset.Location = New System.Drawing.Point(11, 496)
        Me.txt_route_border_offset.Name = "txt_route_border_offset"
        Me.txt_route_border_offset.Size = New System.Drawing.Size(45, 22)
        Me.txt_route_border_offset.TabIndex = 14
        '
        'lbl_units
        '
        Me.lbl_units.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbl_units.ForeColor = System.Drawing.Color.DarkBlue
        Me.lbl_units.Location = New System.Drawing.Point(11, 256)
        Me.lbl_units.Name = "lbl_units"
        Me.lbl_units.Size = New System.Drawing.Size(135, 15)
        Me.lbl_units.TabIndex = 75
        Me.lbl_units.Text = "Design units are in"
        '
        'chk_sm_board_outine
        '
        Me.chk_sm_board_outine.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_sm_board_outine.Location = New System.Drawing.Point(291, 624)
        Me.chk_sm_board_outine.Name = "chk_sm_board_outine"
        Me.chk_sm_board_outine.Size = New System.Drawing.Size(197, 25)
        Me.chk_sm_board_outine.TabIndex = 76
        Me.chk_sm_board_outine.Text = "Add Solder Mask Clearance"
        Me.chk_sm_board_outine.UseVisualStyleBackColor = True
        '
        'lbl_save_board_outline
        '
        Me.lbl_save_board_outline.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_save_board_outline.Location = New System.Drawing.Point(381, 496)
        Me.lbl_save_board_outline.Name = "lbl_save_board_outline"
        Me.lbl_save_board_outline.Size = New System.Drawing.Size(185, 15)
        Me.lbl_save_board_outline.TabIndex = 78
        Me.lbl_save_board_outline.Text = "Save Board Outline to a File"
        '
        'cmd_save_board_outline
        '
        Me.cmd_save_board_outline.Location = New System.Drawing.Point(356, 491)
        Me.cmd_save_board_outline.Name = "cmd_save_board_outline"
        Me.cmd_save_board_outline.Size = New System.Drawing.Size(25, 25)
        Me.cmd_save_board_outline.TabIndex = 77
        Me.cmd_save_board_outline.UseVisualStyleBackColor = True
        '
        'lbl_restore_board_outline
        '
        Me.lbl_restore_board_outline.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_restore_board_outline.Location = New System.Drawing.Point(381, 526)
        Me.lbl_restore_board_outline.Name = "lbl_restore_board_outline"
        Me.lbl_restore_board_outline.Size = New System.Drawing.Size(220, 15)
        Me.lbl_restore_board_outline.TabIndex = 80
        Me.lbl_restore_board_outline.Text = "Restore Board Outline from a File"
        '
        'cmd_restore_board_outline
        '
        Me.cmd_restore_board_outline.Location = New System.Drawing.Point(356, 521)
        Me.cmd_restore_board_outline.Name = "cmd_restore_board_outline"
        Me.cmd_restore_board_outline.Size = New System.Drawing.Size(25, 25)
        Me.cmd_restore_board_outline.TabIndex = 79
        Me.cmd_restore_board_outline.UseVisualStyleBackColor = True
        '
        'rb_top_shield
        '
        Me.rb_top_shield.AutoSize = True
        Me.rb_top_shield.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.rb_top_shield.Location = New System.Drawing.Point(14, 568)
        Me.rb_top_shield.Name = "rb_top_shield"
        Me.rb_top_shield.Size = New System.Drawing.Size(109, 20)
        Me.rb_top_shield.TabIndex = 18
        Me.rb_top_shield.TabStop = True
        Me.rb_top_shield.Text = "Shield on Top"
        Me.rb_top_shield.UseVisualStyleBackColor = True
        '
        'rb_bottom_shield
        '
        Me.rb_bottom_shield.AutoSize = True
        Me.rb_bottom_shield.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.rb_bottom_shield.Location = New System.Drawing.Point(159, 568)
        Me.rb_bottom_shield.Name = "rb_bottom_shield"
        Me.rb_bottom_shield.Size = New System.Drawing.Size(126, 20)
        Me.rb_bottom_shield.TabIndex = 19
        Me.rb_bottom_shield.TabStop = True
        Me.rb_bottom_shield.Text = "Shield on Bottom"
        Me.rb_bottom_shield.UseVisualStyleBackColor = True
        '
        'lbl_select_side
        '
        Me.lbl_select_side.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_select_side.ForeColor = System.Drawing.Color.DarkBlue
        Me.lbl_select_side.Location = New System.Drawing.Point(11, 549)
        Me.lbl_select_side.Name = "lbl_select_side"
        Me.lbl_select_side.Size = New System.Drawing.Size(178, 18)
        Me.lbl_select_side.TabIndex = 84
        Me.lbl_select_side.Text = "Select Side for Shield Walls:"
        '
        'grp_mode
        '
        Me.grp_mode.Controls.Add(Me.cbo_rf_walls_clear_userlayer_2)
        Me.grp_mode.Controls.Add(Me.lbl_rf_walls_clear_userlayer_2)
        Me.grp_mode.Controls.Add(Me.cbo_rf_walls_clear_userlayer_1)
        Me.grp_mode.Controls.Add(Me.cbo_rf_walls_clear_userlayer)
        Me.grp_mode.Controls.Add(Me.lbl_rf_walls_clear_userlayer_1)
        Me.grp_mode.Controls.Add(Me.lbl_rf_walls_clear_userlayer)
        Me.grp_mode.Controls.Add(Me.cbo_rf_walls_output_userlayer)
        Me.grp_mode.Controls.Add(Me.lbl_rf_walls_output_userlayer)
        Me.grp_mode.Controls.Add(Me.cbo_external_walls_boss_source)
        Me.grp_mode.Controls.Add(Me.lbl_external_walls_boss_source)
        Me.grp_mode.Controls.Add(Me.cbo_internal_walls_source)
        Me.grp_mode.Controls.Add(Me.lbl_internal_walls_source)
        Me.grp_mode.Controls.Add(Me.cbo_select_chassis_net)
        Me.grp_mode.Controls.Add(Me.lbl_select_chassis_net)
        Me.grp_mode.Controls.Add(Me.rb_shields_touch)
        Me.grp_mode.Controls.Add(Me.rb_shields_go_through)
        Me.grp_mode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.grp_mode.Location = New System.Drawing.Point(14, 11)
        Me.grp_mode.Name = "grp_mode"
        Me.grp_mode.Size = New System.Drawing.Size(625, 228)
        Me.grp_mode.TabIndex = 86
        Me.grp_mode.TabStop = False
        Me.grp_mode.Text = "Add Shield Walls Method:"
        '
        'cbo_rf_walls_clear_userlayer_2
        '
        Me.cbo_rf_walls_clear_userlayer_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_rf_walls_clear_userlayer_2.FormattingEnabled = True
        Me.cbo_rf_walls_clear_userlayer_2.Location = New System.Drawing.Point(352, 199)
        Me.cbo_rf_walls_clear_userlayer_2.Name = "cbo_rf_walls_clear_userlayer_2"
        Me.cbo_rf_walls_clear_userlayer_2.Size = New System.Drawing.Size(219, 23)
        Me.cbo_rf_walls_clear_userlayer_2.TabIndex = 6
        '
        'lbl_rf_walls_clear_userlayer_2
        '
        Me.lbl_rf_walls_clear_userlayer_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_rf_walls_clear_userlayer_2.Location = New System.Drawing.Point(352, 179)
        Me.lbl_rf_walls_clear_userlayer_2.Name = "lbl_rf_walls_clear_userlayer_2"
        Me.lbl_rf_walls_clear_userlayer_2.Size = New System.Drawing.Size(219, 15)
        Me.lbl_rf_walls_clear_userlayer_2.TabIndex = 100
        Me.lbl_rf_walls_clear_userlayer_2.Text = "RF Walls Clear Userlayer Bottom"
        '
        'cbo_rf_walls_clear_userlayer_1
        '
        Me.cbo_rf_walls_clear_userlayer_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_rf_walls_clear_userlayer_1.FormattingEnabled = True
        Me.cbo_rf_walls_clear_userlayer_1.Location = New System.Drawing.Point(352, 145)
        Me.cbo_rf_walls_clear_userlayer_1.Name = "cbo_rf_walls_clear_userlayer_1"
        Me.cbo_rf_walls_clear_userlayer_1.Size = New System.Drawing.Size(219, 23)
        Me.cbo_rf_walls_clear_userlayer_1.TabIndex = 5
        '
        'cbo_rf_walls_clear_userlayer
        '
        Me.cbo_rf_walls_clear_userlayer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_rf_walls_clear_userlayer.FormattingEnabled = True
        Me.cbo_rf_walls_clear_userlayer.Location = New System.Drawing.Point(10, 199)
        Me.cbo_rf_walls_clear_userlayer.Name = "cbo_rf_walls_clear_userlayer"
        Me.cbo_rf_walls_clear_userlayer.Size = New System.Drawing.Size(219, 23)
        Me.cbo_rf_walls_clear_userlayer.TabIndex = 4
        '
        'lbl_rf_walls_clear_userlayer_1
        '
        Me.lbl_rf_walls_clear_userlayer_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_rf_walls_clear_userlayer_1.Location = New System.Drawing.Point(352, 125)
        Me.lbl_rf_walls_clear_userlayer_1.Name = "lbl_rf_walls_clear_userlayer_1"
        Me.lbl_rf_walls_clear_userlayer_1.Size = New System.Drawing.Size(219, 15)
        Me.lbl_rf_walls_clear_userlayer_1.TabIndex = 98
        Me.lbl_rf_walls_clear_userlayer_1.Text = "RF Walls Clear Userlayer Top"
        '
        'lbl_rf_walls_clear_userlayer
        '
        Me.lbl_rf_walls_clear_userlayer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_rf_walls_clear_userlayer.Location = New System.Drawing.Point(10, 179)
        Me.lbl_rf_walls_clear_userlayer.Name = "lbl_rf_walls_clear_userlayer"
        Me.lbl_rf_walls_clear_userlayer.Size = New System.Drawing.Size(184, 15)
        Me.lbl_rf_walls_clear_userlayer.TabIndex = 96
        Me.lbl_rf_walls_clear_userlayer.Text = "RF Walls Clear Userlayer"
        '
        'cbo_rf_walls_output_userlayer
        '
        Me.cbo_rf_walls_output_userlayer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_rf_walls_output_userlayer.FormattingEnabled = True
        Me.cbo_rf_walls_output_userlayer.Location = New System.Drawing.Point(10, 145)
        Me.cbo_rf_walls_output_userlayer.Name = "cbo_rf_walls_output_userlayer"
        Me.cbo_rf_walls_output_userlayer.Size = New System.Drawing.Size(219, 23)
        Me.cbo_rf_walls_output_userlayer.TabIndex = 3
        '
        'lbl_rf_walls_output_userlayer
        '
        Me.lbl_rf_walls_output_userlayer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_rf_walls_output_userlayer.Location = New System.Drawing.Point(10, 125)
        Me.lbl_rf_walls_output_userlayer.Name = "lbl_rf_walls_output_userlayer"
        Me.lbl_rf_walls_output_userlayer.Size = New System.Drawing.Size(184, 15)
        Me.lbl_rf_walls_output_userlayer.TabIndex = 94
        Me.lbl_rf_walls_output_userlayer.Text = "RF Walls Output User Layer"
        '
        'cbo_external_walls_boss_source
        '
        Me.cbo_external_walls_boss_source.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_external_walls_boss_source.FormattingEnabled = True
        Me.cbo_external_walls_boss_source.Location = New System.Drawing.Point(355, 95)
        Me.cbo_external_walls_boss_source.Name = "cbo_external_walls_boss_source"
        Me.cbo_external_walls_boss_source.Size = New System.Drawing.Size(219, 23)
        Me.cbo_external_walls_boss_source.TabIndex = 2
        '
        'lbl_external_walls_boss_source
        '
        Me.lbl_external_walls_boss_source.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_external_walls_boss_source.Location = New System.Drawing.Point(355, 75)
        Me.lbl_external_walls_boss_source.Name = "lbl_external_walls_boss_source"
        Me.lbl_external_walls_boss_source.Size = New System.Drawing.Size(269, 15)
        Me.lbl_external_walls_boss_source.TabIndex = 92
        Me.lbl_external_walls_boss_source.Text = "External Walls Mtg Boss Source Userlayer"
        '
        'cbo_internal_walls_source
        '
        Me.cbo_internal_walls_source.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_internal_walls_source.FormattingEnabled = True
        Me.cbo_internal_walls_source.Location = New System.Drawing.Point(355, 40)
        Me.cbo_internal_walls_source.Name = "cbo_internal_walls_source"
        Me.cbo_internal_walls_source.Size = New System.Drawing.Size(219, 23)
        Me.cbo_internal_walls_source.TabIndex = 0
        '
        'lbl_internal_walls_source
        '
        Me.lbl_internal_walls_source.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_internal_walls_source.Location = New System.Drawing.Point(355, 20)
        Me.lbl_internal_walls_source.Name = "lbl_internal_walls_source"
        Me.lbl_internal_walls_source.Size = New System.Drawing.Size(216, 15)
        Me.lbl_internal_walls_source.TabIndex = 90
        Me.lbl_internal_walls_source.Text = "Internal Walls Source Userlayer"
        '
        'cbo_select_chassis_net
        '
        Me.cbo_select_chassis_net.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbo_select_chassis_net.FormattingEnabled = True
        Me.cbo_select_chassis_net.Location = New System.Drawing.Point(10, 95)
        Me.cbo_select_chassis_net.Name = "cbo_select_chassis_net"
        Me.cbo_select_chassis_net.Size = New System.Drawing.Size(219, 23)
        Me.cbo_select_chassis_net.TabIndex = 1
        '
        'lbl_select_chassis_net
        '
        Me.lbl_select_chassis_net.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_select_chassis_net.Location = New System.Drawing.Point(10, 75)
        Me.lbl_select_chassis_net.Name = "lbl_select_chassis_net"
        Me.lbl_select_chassis_net.Size = New System.Drawing.Size(184, 15)
        Me.lbl_select_chassis_net.TabIndex = 88
        Me.lbl_select_chassis_net.Text = "Select Chassis GND Net"
        '
        'rb_shields_touch
        '
        Me.rb_shields_touch.AutoSize = True
        Me.rb_shields_touch.Location = New System.Drawing.Point(8, 20)
        Me.rb_shields_touch.Name = "rb_shields_touch"
        Me.rb_shields_touch.Size = New System.Drawing.Size(336, 20)
        Me.rb_shields_touch.TabIndex = 87
        Me.rb_shields_touch.TabStop = True
        Me.rb_shields_touch.Text = "Shields touch the board surface on one or both sides"
        Me.rb_shields_touch.UseVisualStyleBackColor = True
        '
        'rb_shields_go_through
        '
        Me.rb_shields_go_through.AutoSize = True
        Me.rb_shields_go_through.Location = New System.Drawing.Point(8, 45)
        Me.rb_shields_go_through.Name = "rb_shields_go_through"
        Me.rb_shields_go_through.Size = New System.Drawing.Size(254, 20)
        Me.rb_shields_go_through.TabIndex = 86
        Me.rb_shields_go_through.TabStop = True
        Me.rb_shields_go_through.Text = "Shields go through cutouts in the board"
        Me.rb_shields_go_through.UseVisualStyleBackColor = True
        '
        'cmd_add_touch_shields_to_board_outline
        '
        Me.cmd_add_touch_shields_to_board_outline.BackColor = System.Drawing.Color.SteelBlue
        Me.cmd_add_touch_shields_to_board_outline.Location = New System.Drawing.Point(16, 655)
        Me.cmd_add_touch_shields_to_board_outline.Name = "cmd_add_touch_shields_to_board_outline"
        Me.cmd_add_touch_shields_to_board_outline.Size = New System.Drawing.Size(25, 25)
        Me.cmd_add_touch_shields_to_board_outline.TabIndex = 22
        Me.cmd_add_touch_shields_to_board_outline.UseVisualStyleBackColor = False
        '
        'lbl_add_touch_shields_to_board_outline
        '
        Me.lbl_add_touch_shields_to_board_outline.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_touch_shields_to_board_outline.ForeColor = System.Drawing.Color.DarkBlue
        Me.lbl_add_touch_shields_to_board_outline.Location = New System.Drawing.Point(46, 661)
        Me.lbl_add_touch_shields_to_board_outline.Name = "lbl_add_touch_shields_to_board_outline"
        Me.lbl_add_touch_shields_to_board_outline.Size = New System.Drawing.Size(366, 21)
        Me.lbl_add_touch_shields_to_board_outline.TabIndex = 87
        Me.lbl_add_touch_shields_to_board_outline.Text = "Add External Walls (to Board Outline)"
        '
        'pb_status
        '
        Me.pb_status.ForeColor = System.Drawing.Color.SpringGreen
        Me.pb_status.Location = New System.Drawing.Point(11, 762)
        Me.pb_status.Name = "pb_status"
        Me.pb_status.Size = New System.Drawing.Size(610, 16)
        Me.pb_status.TabIndex = 89
        '
        'cmd_combine_shapes
        '
        Me.cmd_combine_shapes.BackColor = System.Drawing.Color.SteelBlue
        Me.cmd_combine_shapes.Location = New System.Drawing.Point(389, 655)
        Me.cmd_combine_shapes.Name = "cmd_combine_shapes"
        Me.cmd_combine_shapes.Size = New System.Drawing.Size(25, 25)
        Me.cmd_combine_shapes.TabIndex = 23
        Me.cmd_combine_shapes.UseVisualStyleBackColor = False
        '
        'lbl_combine_shapes
        '
        Me.lbl_combine_shapes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_combine_shapes.ForeColor = System.Drawing.Color.DarkBlue
        Me.lbl_combine_shapes.Location = New System.Drawing.Point(419, 661)
        Me.lbl_combine_shapes.Name = "lbl_combine_shapes"
        Me.lbl_combine_shapes.Size = New System.Drawing.Size(126, 21)
        Me.lbl_combine_shapes.TabIndex = 90
        Me.lbl_combine_shapes.Text = "Combine Shapes"
        '
        'lbl_wall_thickness_external
        '
        Me.lbl_wall_thickness_external.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_wall_thickness_external.Location = New System.Drawing.Point(61, 291)
        Me.lbl_wall_thickness_external.Name = "lbl_wall_thickness_external"
        Me.lbl_wall_thickness_external.Size = New System.Drawing.Size(155, 15)
        Me.lbl_wall_thickness_external.TabIndex = 93
        Me.lbl_wall_thickness_external.Text = "External Wall Thickness"
        '
        'txt_wall_thickness_ext
        '
        Me.txt_wall_thickness_ext.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_wall_thickness_ext.Location = New System.Drawing.Point(11, 288)
        Me.txt_wall_thickness_ext.Name = "txt_wall_thickness_ext"
        Me.txt_wall_thickness_ext.Size = New System.Drawing.Size(45, 22)
        Me.txt_wall_thickness_ext.TabIndex = 7
        '
        'lbl_delete_shield_objects
        '
        Me.lbl_delete_shield_objects.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_delete_shield_objects.Location = New System.Drawing.Point(381, 557)
        Me.lbl_delete_shield_objects.Name = "lbl_delete_shield_objects"
        Me.lbl_delete_shield_objects.Size = New System.Drawing.Size(150, 15)
        Me.lbl_delete_shield_objects.TabIndex = 95
        Me.lbl_delete_shield_objects.Text = "Delete Shield Objects"
        '
        'cmd_delete_shield_objects
        '
        Me.cmd_delete_shield_objects.Location = New System.Drawing.Point(356, 552)
        Me.cmd_delete_shield_objects.Name = "cmd_delete_shield_objects"
        Me.cmd_delete_shield_objects.Size = New System.Drawing.Size(25, 25)
        Me.cmd_delete_shield_objects.TabIndex = 94
        Me.cmd_delete_shield_objects.UseVisualStyleBackColor = True
        '
        'chk_disable_trace_removal
        '
        Me.chk_disable_trace_removal.AutoSize = True
        Me.chk_disable_trace_removal.Location = New System.Drawing.Point(366, 587)
        Me.chk_disable_trace_removal.Name = "chk_disable_trace_removal"
        Me.chk_disable_trace_removal.Size = New System.Drawing.Size(137, 17)
        Me.chk_disable_trace_removal.TabIndex = 96
        Me.chk_disable_trace_removal.Text = "Disable Trace Removal"
        Me.chk_disable_trace_removal.UseVisualStyleBackColor = True
        '
        'lbl_save_pcb
        '
        Me.lbl_save_pcb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_save_pcb.Location = New System.Drawing.Point(545, 584)
        Me.lbl_save_pcb.Name = "lbl_save_pcb"
        Me.lbl_save_pcb.Size = New System.Drawing.Size(84, 15)
        Me.lbl_save_pcb.TabIndex = 98
        Me.lbl_save_pcb.Text = "Save PCB"
        '
        'cmd_save_pcb
        '
        Me.cmd_save_pcb.Location = New System.Drawing.Point(520, 579)
        Me.cmd_save_pcb.Name = "cmd_save_pcb"
        Me.cmd_save_pcb.Size = New System.Drawing.Size(25, 25)
        Me.cmd_save_pcb.TabIndex = 97
        Me.cmd_save_pcb.UseVisualStyleBackColor = True
        '
        'lbl_mousehole_clearance
        '
        Me.lbl_mousehole_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lbl_mousehole_clearance.Location = New System.Drawing.Point(61, 531)
        Me.lbl_mousehole_clearance.Name = "lbl_mousehole_clearance"
        Me.lbl_mousehole_clearance.Size = New System.Drawing.Size(155, 15)
        Me.lbl_mousehole_clearance.TabIndex = 100
        Me.lbl_mousehole_clearance.Text = "Mousehole Clearance"
        '
        'txt_mousehole_clearance
        '
        Me.txt_mousehole_clearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_mousehole_clearance.Location = New System.Drawing.Point(11, 526)
        Me.txt_mousehole_clearance.Name = "txt_mousehole_clearance"
        Me.txt_mousehole_clearance.Size = New System.Drawing.Size(45, 22)
        Me.txt_mousehole_clearance.TabIndex = 99
        '
        'chk_disable_via_removal
        '
        Me.chk_disable_via_removal.AutoSize = True
        Me.chk_disable_via_removal.Location = New System.Drawing.Point(366, 607)
        Me.chk_disable_via_removal.Name = "chk_disable_via_removal"
        Me.chk_disable_via_removal.Size = New System.Drawing.Size(124, 17)
        Me.chk_disable_via_removal.TabIndex = 101
        Me.chk_disable_via_removal.Text = "Disable Via Removal"
        Me.chk_disable_via_removal.UseVisualStyleBackColor = True
        '
        'lbl_clear_mtg_holes
        '
        Me.lbl_clear_mtg_holes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_clear_mtg_holes.Location = New System.Drawing.Point(516, 624)
        Me.lbl_clear_mtg_holes.Name = "lbl_clear_mtg_holes"
        Me.lbl_clear_mtg_holes.Size = New System.Drawing.Size(122, 15)
        Me.lbl_clear_mtg_holes.TabIndex = 103
        Me.lbl_clear_mtg_holes.Text = "Clear MTG Holes"
        '
        'cmd_clear_mtg_holes
        '
        Me.cmd_clear_mtg_holes.Location = New System.Drawing.Point(491, 619)
        Me.cmd_clear_mtg_holes.Name = "cmd_clear_mtg_holes"
        Me.cmd_clear_mtg_holes.Size = New System.Drawing.Size(25, 25)
        Me.cmd_clear_mtg_holes.TabIndex = 102
        Me.cmd_clear_mtg_holes.UseVisualStyleBackColor = True
        '
        'Main_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(641, 782)
        Me.Controls.Add(Me.lbl_clear_mtg_holes)
        Me.Controls.Add(Me.cmd_clear_mtg_holes)
        Me.Controls.Add(Me.chk_disable_via_removal)
        Me.Controls.Add(Me.lbl_mousehole_clearance)
        Me.Controls.Add(Me.txt_mousehole_clearance)
        Me.Controls.Add(Me.lbl_save_pcb)
        Me.Controls.Add(Me.cmd_save_pcb)
        Me.Controls.Add(Me.chk_disable_trace_removal)
        Me.Controls.Add(Me.lbl_delete_shield_objects)
        Me.Controls.Add(Me.cmd_delete_shield_objects)
        Me.Controls.Add(Me.lbl_wall_thickness_external)
        Me.Controls.Add(Me.txt_wall_thickness_ext)
        Me.Controls.Add(Me.cmd_combine_shapes)
        Me.Controls.Add(Me.lbl_combine_shapes)
        Me.Controls.Add(Me.pb_status)
        Me.Controls.Add(Me.cmd_add_touch_shields_to_board_outline)
        Me.Controls.Add(Me.lbl_add_touch_shields_to_board_outline)
        Me.Controls.Add(Me.grp_mode)
        Me.Controls.Add(Me.lbl_select_side)
        Me.Controls.Add(Me.rb_bottom_shield)
        Me.Controls.Add(Me.rb_top_shield)
        Me.Controls.Add(Me.lbl_restore_board_outline)
        Me.Controls.Add(Me.cmd_restore_board_outline)
        Me.Controls.Add(Me.lbl_save_board_outline)
        Me.Controls.Add(Me.cmd_save_board_outline)
        Me.Controls.Add(Me.chk_sm_board_outine)
        Me.Controls.Add(Me.lbl_units)
        Me.Controls.Add(Me.lbl_route_border_offset)
        Me.Controls.Add(Me.txt_route_border_offset)
        Me.Controls.Add(Me.lbl_smoothing_factor)
        Me.Controls.Add(Me.txt_smoothing_factor)
        Me.Controls.Add(Me.lbl_add_curves_to_path)
        Me.Controls.Add(Me.cmd_add_curves_to_path)
        Me.Controls.Add(Me.grp_gate_removal)
        Me.Controls.Add(Me.lbl_wall_bend_radius)
        Me.Controls.Add(Me.txt_wall_bend_radius)
        Me.Controls.Add(Me.lbl_status_label)
        Me.Controls.Add(Me.lbl_screw_mount_boss_diameter)
        Me.Controls.Add(Me.txt_screw_mount_boss_diameter)
        Me.Controls.Add(Me.lbl_cutout_to_sm_clearance)
        Me.Controls.Add(Me.txt_cutout_to_sm_clearance)
        Me.Controls.Add(Me.lbl_cutout_to_route_clearance)
        Me.Controls.Add(Me.txt_cutout_to_route_clearance)
        Me.Controls.Add(Me.lbl_wall_cutout_clearance)
        Me.Controls.Add(Me.txt_wall_cutout_clearance)
        Me.Controls.Add(Me.cmd_add_wall)
        Me.Controls.Add(Me.lbl_add_wall)
        Me.Controls.Add(Me.lbl_wall_thickness)
        Me.Controls.Add(Me.txt_wall_thickness)
        Me.Controls.Add(Me.chk_topmost)
        Me.Controls.Add(Me.lbl_status)
        Me.Controls.Add(Me.textBox2)
        Me.Controls.Add(Me.cmd_quit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Main_Form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add Shield Walls v1.02"
        Me.grp_gate_removal.ResumeLayout(False)
        Me.grp_gate_removal.PerformLayout()
        Me.grp_mode.ResumeLayout(False)
        Me.grp_mode.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
