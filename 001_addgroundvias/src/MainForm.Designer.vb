Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.dlg_open = New System.Windows.Forms.OpenFileDialog()
        Me.dlg_save = New System.Windows.Forms.SaveFileDialog()
        Me.dlg_folder = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmd_exit = New System.Windows.Forms.Button()
        Me.cmd_go = New System.Windows.Forms.Button()
        Me.chk_always_on_top = New System.Windows.Forms.CheckBox()
        Me.cmd_help = New System.Windows.Forms.Button()
        Me.lbl_status_title = New System.Windows.Forms.Label()
        Me.lbl_status = New System.Windows.Forms.Label()
        Me.lbl_y = New System.Windows.Forms.Label()
        Me.txt_y = New System.Windows.Forms.TextBox()
        Me.lbl_x = New System.Windows.Forms.Label()
        Me.txt_x = New System.Windows.Forms.TextBox()
        Me.lbl_target_net = New System.Windows.Forms.Label()
        Me.cbo_target_net = New System.Windows.Forms.ComboBox()
        Me.cbo_ground_plane_net = New System.Windows.Forms.ComboBox()
        Me.lbl_ground_plane_net = New System.Windows.Forms.Label()
        Me.lbl_units = New System.Windows.Forms.Label()
        Me.lbl_er = New System.Windows.Forms.Label()
        Me.txt_er = New System.Windows.Forms.TextBox()
        Me.lbl_frequency = New System.Windows.Forms.Label()
        Me.txt_freqency = New System.Windows.Forms.TextBox()
        Me.lbl_wavelength = New System.Windows.Forms.Label()
        Me.lbl_wavelength_value = New System.Windows.Forms.Label()
        Me.lbl_half_wave_value = New System.Windows.Forms.Label()
        Me.lbl_half_wave = New System.Windows.Forms.Label()
        Me.lbl_fifth_wave_value = New System.Windows.Forms.Label()
        Me.lbl_fifth_wave = New System.Windows.Forms.Label()
        Me.lbl_quarter_wave_value = New System.Windows.Forms.Label()
        Me.lbl_quarter_wave = New System.Windows.Forms.Label()
        Me.lbl_tenth_wave_value = New System.Windows.Forms.Label()
        Me.lbl_tenth_wave = New System.Windows.Forms.Label()
        Me.cbo_select_via = New System.Windows.Forms.ComboBox()
        Me.lbl_choose_via = New System.Windows.Forms.Label()
        Me.pic_via_spacing = New System.Windows.Forms.PictureBox()
        Me.txt_via_diameter = New System.Windows.Forms.TextBox()
        Me.lbl_via_diameter = New System.Windows.Forms.Label()
        Me.cbo_via_diameter_units = New System.Windows.Forms.ComboBox()
        Me.cbo_trace_width_units = New System.Windows.Forms.ComboBox()
        Me.lbl_trace_width = New System.Windows.Forms.Label()
        Me.txt_trace_width = New System.Windows.Forms.TextBox()
        Me.cbo_trace_plane_gap_units = New System.Windows.Forms.ComboBox()
        Me.lbl_trace_plane_gap = New System.Windows.Forms.Label()
        Me.txt_trace_plane_gap = New System.Windows.Forms.TextBox()
        Me.grp_spacing_calculator = New System.Windows.Forms.GroupBox()
        Me.txt_recommendation_results = New System.Windows.Forms.TextBox()
        Me.lbl_recommendations = New System.Windows.Forms.Label()
        Me.lbl_velocity = New System.Windows.Forms.Label()
        Me.lbl_velocity_label = New System.Windows.Forms.Label()
        Me.lbl_add_vias_to_pad = New System.Windows.Forms.Label()
        Me.cmd_add_vias_to_pad = New System.Windows.Forms.Button()
        Me.cbo_via_span = New System.Windows.Forms.ComboBox()
        Me.lbl_add_vias_to_route_border = New System.Windows.Forms.Label()
        Me.cmd_add_vias_to_route_border = New System.Windows.Forms.Button()
        Me.rb_drc_off = New System.Windows.Forms.RadioButton()
        Me.rb_drc_on = New System.Windows.Forms.RadioButton()
        Me.lbl_add_vias = New System.Windows.Forms.Label()
        Me.cmd_add_vias = New System.Windows.Forms.Button()
        Me.lbl_via_span = New System.Windows.Forms.Label()
        Me.grp_fill_shape = New System.Windows.Forms.GroupBox()
        Me.lbl_loop_offset = New System.Windows.Forms.Label()
        Me.txt_loop_offset = New System.Windows.Forms.TextBox()
        Me.chk_override_loop_offset = New System.Windows.Forms.CheckBox()
        Me.chk_nested_loops = New System.Windows.Forms.CheckBox()
        Me.lbl_loop_qty = New System.Windows.Forms.Label()
        Me.txt_loop_qty = New System.Windows.Forms.TextBox()
        Me.chk_multiple_loops = New System.Windows.Forms.CheckBox()
        Me.lbl_offset_x_X_y = New System.Windows.Forms.Label()
        Me.lbl_grid_offset_label = New System.Windows.Forms.Label()
        Me.txt_offset_y = New System.Windows.Forms.TextBox()
        Me.txt_offset_x = New System.Windows.Forms.TextBox()
        Me.chk_fill_cavity_interior = New System.Windows.Forms.CheckBox()
        Me.chk_cavity_loop = New System.Windows.Forms.CheckBox()
        Me.rb_inside_loop = New System.Windows.Forms.RadioButton()
        Me.rb_outside_loop = New System.Windows.Forms.RadioButton()
        Me.cmd_add_vias_to_shape = New System.Windows.Forms.Button()
        Me.chk_stagger_interior_vias = New System.Windows.Forms.CheckBox()
        Me.chk_fill_shape_interior = New System.Windows.Forms.CheckBox()
        Me.chk_via_loop = New System.Windows.Forms.CheckBox()
        Me.lbl_x_X_y = New System.Windows.Forms.Label()
        Me.lbl_via_spacing = New System.Windows.Forms.Label()
        Me.txt_spacing_y = New System.Windows.Forms.TextBox()
        Me.txt_spacing_x = New System.Windows.Forms.TextBox()
        Me.lbl_via_pad_diameter = New System.Windows.Forms.Label()
        Me.txt_via_pad_diameter = New System.Windows.Forms.TextBox()
        Me.lbl_add_sm_clearance_to_trace = New System.Windows.Forms.Label()
        Me.cmd_add_sm_clearance_to_trace = New System.Windows.Forms.Button()
        Me.cmd_add_plane_obstruct_to_trace = New System.Windows.Forms.Button()
        Me.cbo_add_plane_obstruct_to_trace_units = New System.Windows.Forms.ComboBox()
        Me.txt_add_plane_obstruct_to_trace = New System.Windows.Forms.TextBox()
        Me.lbl_add_plane_obstruct_to_trace = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmd_add_trace_to_via = New System.Windows.Forms.Button()
        Me.lbl_plane_obstruct_spacing_and_units = New System.Windows.Forms.Label()
        Me.chk_diff_pair_nets = New System.Windows.Forms.CheckBox()
        Me.lbl_diff_pair_nets = New System.Windows.Forms.Label()
        Me.cbo_second_target_net = New System.Windows.Forms.ComboBox()
        Me.pb_status = New System.Windows.Forms.ProgressBar()
        Me.cbo_via_properties = New System.Windows.Forms.ComboBox()
        Me.lbl_via_properties = New System.Windows.Forms.Label()
        Me.chk_add_via_property = New System.Windows.Forms.CheckBox()
        Me.cmd_add_new_property = New System.Windows.Forms.Button()
        Me.cmd_delete_vias_with_property = New System.Windows.Forms.Button()
        Me.cmd_add_prop_to_existing_vias = New System.Windows.Forms.Button()
        Me.lbl_add_prop_to_existing_vias = New System.Windows.Forms.Label()
        Me.lbl_select_vias_with_property = New System.Windows.Forms.Label()
        Me.cmd_select_vias_with_property = New System.Windows.Forms.Button()
        Me.chk_try_all_spans = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmd_save_pcb = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chk_max_via_density = New System.Windows.Forms.CheckBox()
        CType(Me.pic_via_spacing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grp_spacing_calculator.SuspendLayout()
        Me.grp_fill_shape.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dlg_open
        '
        Me.dlg_open.RestoreDirectory = True
        '
        'cmd_exit
        '
        Me.cmd_exit.BackColor = System.Drawing.Color.DarkRed
        Me.cmd_exit.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmd_exit.Location = New System.Drawing.Point(870, 584)
        Me.cmd_exit.Name = "cmd_exit"
        Me.cmd_exit.Size = New System.Drawing.Size(55, 20)
        Me.cmd_exit.TabIndex = 3
        Me.cmd_exit.Text = "E X I T"
        Me.cmd_exit.UseVisualStyleBackColor = False
        '
        'cmd_go
        '
        Me.cmd_go.Location = New System.Drawing.Point(10, 19)
        Me.cmd_go.Name = "cmd_go"
        Me.cmd_go.Size = New System.Drawing.Size(40, 20)
        Me.cmd_go.TabIndex = 11
        Me.cmd_go.UseVisualStyleBackColor = False
        '
        'chk_always_on_top
        '
        Me.chk_always_on_top.Location = New System.Drawing.Point(803, 584)
        Me.chk_always_on_top.Name = "chk_always_on_top"
        Me.chk_always_on_top.Size = New System.Drawing.Size(65, 20)
        Me.chk_always_on_top.TabIndex = 12
        Me.chk_always_on_top.Text = "On Top"
        Me.chk_always_on_top.UseVisualStyleBackColor = True
        '
        'cmd_help
        '
        Me.cmd_help.BackColor = System.Drawing.Color.Blue
        Me.cmd_help.ForeColor = System.Drawing.Color.White
        Me.cmd_help.Location = New System.Drawing.Point(933, 584)
        Me.cmd_help.Name = "cmd_help"
        Me.cmd_help.Size = New System.Drawing.Size(20, 20)
        Me.cmd_help.TabIndex = 13
        Me.cmd_help.Text = "?"
        Me.cmd_help.UseVisualStyleBackColor = False
        '
        'lbl_status_title
        '
        Me.lbl_status_title.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_status_title.Location = New System.Drawing.Point(19, 612)
        Me.lbl_status_title.Name = "lbl_status_title"
        Me.lbl_status_title.Size = New System.Drawing.Size(58, 13)
        Me.lbl_status_title.TabIndex = 30
        Me.lbl_status_title.Text = "Status:"
        Me.lbl_status_title.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'lbl_status
        '
        Me.lbl_status.BackColor = System.Drawing.Color.Gainsboro
        Me.lbl_status.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_status.Location = New System.Drawing.Point(81, 612)
        Me.lbl_status.Name = "lbl_status"
        Me.lbl_status.Size = New System.Drawing.Size(888, 16)
        Me.lbl_status.TabIndex = 31
        Me.lbl_status.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lbl_y
        '
        Me.lbl_y.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_y.Location = New System.Drawing.Point(58, 265)
        Me.lbl_y.Name = "lbl_y"
        Me.lbl_y.Size = New System.Drawing.Size(173, 19)
        Me.lbl_y.TabIndex = 39
        Me.lbl_y.Text = "Crosswise Via Separation (y)"
        Me.lbl_y.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_y
        '
        Me.txt_y.Location = New System.Drawing.Point(236, 264)
        Me.txt_y.Name = "txt_y"
        Me.txt_y.Size = New System.Drawing.Size(85, 20)
        Me.txt_y.TabIndex = 38
        '
        'lbl_x
        '
        Me.lbl_x.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_x.Location = New System.Drawing.Point(55, 239)
        Me.lbl_x.Name = "lbl_x"
        Me.lbl_x.Size = New System.Drawing.Size(176, 14)
        Me.lbl_x.TabIndex = 37
        Me.lbl_x.Text = "Lengthwise Via Separation (x)"
        Me.lbl_x.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_x
        '
        Me.txt_x.Location = New System.Drawing.Point(236, 236)
        Me.txt_x.Name = "txt_x"
        Me.txt_x.Size = New System.Drawing.Size(85, 20)
        Me.txt_x.TabIndex = 36
        '
        'lbl_target_net
        '
        Me.lbl_target_net.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_target_net.Location = New System.Drawing.Point(51, 21)
        Me.lbl_target_net.Name = "lbl_target_net"
        Me.lbl_target_net.Size = New System.Drawing.Size(180, 14)
        Me.lbl_target_net.TabIndex = 40
        Me.lbl_target_net.Text = "Acquire or Select Net to Follow:"
        Me.lbl_target_net.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbo_target_net
        '
        Me.cbo_target_net.FormattingEnabled = True
        Me.cbo_target_net.Location = New System.Drawing.Point(236, 20)
        Me.cbo_target_net.Name = "cbo_target_net"
        Me.cbo_target_net.Size = New System.Drawing.Size(246, 21)
        Me.cbo_target_net.TabIndex = 41
        '
        'cbo_ground_plane_net
        '
        Me.cbo_ground_plane_net.FormattingEnabled = True
        Me.cbo_ground_plane_net.Location = New System.Drawing.Point(236, 77)
        Me.cbo_ground_plane_net.Name = "cbo_ground_plane_net"
        Me.cbo_ground_plane_net.Size = New System.Drawing.Size(246, 21)
        Me.cbo_ground_plane_net.TabIndex = 43
        '
        'lbl_ground_plane_net
        '
        Me.lbl_ground_plane_net.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_ground_plane_net.Location = New System.Drawing.Point(116, 77)
        Me.lbl_ground_plane_net.Name = "lbl_ground_plane_net"
        Me.lbl_ground_plane_net.Size = New System.Drawing.Size(115, 14)
        Me.lbl_ground_plane_net.TabIndex = 42
        Me.lbl_ground_plane_net.Text = "Select Net for Vias"
        Me.lbl_ground_plane_net.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl_units
        '
        Me.lbl_units.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_units.Location = New System.Drawing.Point(361, 571)
        Me.lbl_units.Name = "lbl_units"
        Me.lbl_units.Size = New System.Drawing.Size(176, 28)
        Me.lbl_units.TabIndex = 45
        Me.lbl_units.Text = "Current Design Units: "
        Me.lbl_units.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_er
        '
        Me.lbl_er.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_er.Location = New System.Drawing.Point(83, 60)
        Me.lbl_er.Name = "lbl_er"
        Me.lbl_er.Size = New System.Drawing.Size(136, 14)
        Me.lbl_er.TabIndex = 49
        Me.lbl_er.Text = "Dielectric Constant (Er)"
        Me.lbl_er.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_er
        '
        Me.txt_er.Location = New System.Drawing.Point(16, 56)
        Me.txt_er.Name = "txt_er"
        Me.txt_er.Size = New System.Drawing.Size(58, 20)
        Me.txt_er.TabIndex = 48
        '
        'lbl_frequency
        '
        Me.lbl_frequency.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_frequency.Location = New System.Drawing.Point(80, 32)
        Me.lbl_frequency.Name = "lbl_frequency"
        Me.lbl_frequency.Size = New System.Drawing.Size(139, 14)
        Me.lbl_frequency.TabIndex = 47
        Me.lbl_frequency.Text = "Freqency (MHz)"
        Me.lbl_frequency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_freqency
        '
        Me.txt_freqency.Location = New System.Drawing.Point(16, 27)
        Me.txt_freqency.Name = "txt_freqency"
        Me.txt_freqency.Size = New System.Drawing.Size(58, 20)
        Me.txt_freqency.TabIndex = 46
        '
        'lbl_wavelength
        '
        Me.lbl_wavelength.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_wavelength.Location = New System.Drawing.Point(352, 26)
        Me.lbl_wavelength.Name = "lbl_wavelength"
        Me.lbl_wavelength.Size = New System.Drawing.Size(100, 14)
        Me.lbl_wavelength.TabIndex = 50
        Me.lbl_wavelength.Text = "Wavelength"
        Me.lbl_wavelength.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_wavelength_value
        '
        Me.lbl_wavelength_value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_wavelength_value.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_wavelength_value.Location = New System.Drawing.Point(243, 26)
        Me.lbl_wavelength_value.Name = "lbl_wavelength_value"
        Me.lbl_wavelength_value.Size = New System.Drawing.Size(105, 15)
        Me.lbl_wavelength_value.TabIndex = 51
        Me.lbl_wavelength_value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_half_wave_value
        '
        Me.lbl_half_wave_value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_half_wave_value.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_half_wave_value.Location = New System.Drawing.Point(243, 112)
        Me.lbl_half_wave_value.Name = "lbl_half_wave_value"
        Me.lbl_half_wave_value.Size = New System.Drawing.Size(105, 15)
        Me.lbl_half_wave_value.TabIndex = 53
        Me.lbl_half_wave_value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_half_wave
        '
        Me.lbl_half_wave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_half_wave.Location = New System.Drawing.Point(352, 112)
        Me.lbl_half_wave.Name = "lbl_half_wave"
        Me.lbl_half_wave.Size = New System.Drawing.Size(100, 14)
        Me.lbl_half_wave.TabIndex = 52
        Me.lbl_half_wave.Text = "1/20 Wavelength"
        Me.lbl_half_wave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_fifth_wave_value
        '
        Me.lbl_fifth_wave_value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_fifth_wave_value.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_fifth_wave_value.Location = New System.Drawing.Point(243, 68)
        Me.lbl_fifth_wave_value.Name = "lbl_fifth_wave_value"
        Me.lbl_fifth_wave_value.Size = New System.Drawing.Size(105, 15)
        Me.lbl_fifth_wave_value.TabIndex = 57
        Me.lbl_fifth_wave_value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_fifth_wave
        '
        Me.lbl_fifth_wave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_fifth_wave.Location = New System.Drawing.Point(352, 68)
        Me.lbl_fifth_wave.Name = "lbl_fifth_wave"
        Me.lbl_fifth_wave.Size = New System.Drawing.Size(100, 14)
        Me.lbl_fifth_wave.TabIndex = 56
        Me.lbl_fifth_wave.Text = "1/5 Wavelength"
        Me.lbl_fifth_wave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_quarter_wave_value
        '
        Me.lbl_quarter_wave_value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_quarter_wave_value.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_quarter_wave_value.Location = New System.Drawing.Point(243, 48)
        Me.lbl_quarter_wave_value.Name = "lbl_quarter_wave_value"
        Me.lbl_quarter_wave_value.Size = New System.Drawing.Size(105, 15)
        Me.lbl_quarter_wave_value.TabIndex = 55
        Me.lbl_quarter_wave_value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_quarter_wave
        '
        Me.lbl_quarter_wave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_quarter_wave.Location = New System.Drawing.Point(352, 48)
        Me.lbl_quarter_wave.Name = "lbl_quarter_wave"
        Me.lbl_quarter_wave.Size = New System.Drawing.Size(100, 14)
        Me.lbl_quarter_wave.TabIndex = 54
        Me.lbl_quarter_wave.Text = "1/4 Wavelength"
        Me.lbl_quarter_wave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_tenth_wave_value
        '
        Me.lbl_tenth_wave_value.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_tenth_wave_value.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_tenth_wave_value.Location = New System.Drawing.Point(243, 90)
        Me.lbl_tenth_wave_value.Name = "lbl_tenth_wave_value"
        Me.lbl_tenth_wave_value.Size = New System.Drawing.Size(105, 15)
        Me.lbl_tenth_wave_value.TabIndex = 59
        Me.lbl_tenth_wave_value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_tenth_wave
        '
        Me.lbl_tenth_wave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_tenth_wave.Location = New System.Drawing.Point(352, 90)
        Me.lbl_tenth_wave.Name = "lbl_tenth_wave"
        Me.lbl_tenth_wave.Size = New System.Drawing.Size(100, 14)
        Me.lbl_tenth_wave.TabIndex = 58
        Me.lbl_tenth_wave.Text = "1/10 Wavelength"
        Me.lbl_tenth_wave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbo_select_via
        '
        Me.cbo_select_via.FormattingEnabled = True
        Me.cbo_select_via.Location = New System.Drawing.Point(236, 103)
        Me.cbo_select_via.Name = "cbo_select_via"
        Me.cbo_select_via.Size = New System.Drawing.Size(194, 21)
        Me.cbo_select_via.TabIndex = 62
        '
        'lbl_choose_via
        '
        Me.lbl_choose_via.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_choose_via.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl_choose_via.Location = New System.Drawing.Point(160, 104)
        Me.lbl_choose_via.Name = "lbl_choose_via"
        Me.lbl_choose_via.Size = New System.Drawing.Size(71, 14)
        Me.lbl_choose_via.TabIndex = 61
        Me.lbl_choose_via.Text = "Select Via"
        Me.lbl_choose_via.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pic_via_spacing
        '
        Me.pic_via_spacing.Image = CType(resources.GetObject("pic_via_spacing.Image"), System.Drawing.Image)
        Me.pic_via_spacing.Location = New System.Drawing.Point(22, 310)
        Me.pic_via_spacing.Name = "pic_via_spacing"
        Me.pic_via_spacing.Size = New System.Drawing.Size(300, 175)
        Me.pic_via_spacing.TabIndex = 63
        Me.pic_via_spacing.TabStop = False
        '
        'txt_via_diameter
        '
        Me.txt_via_diameter.Location = New System.Drawing.Point(236, 130)
        Me.txt_via_diameter.Name = "txt_via_diameter"
        Me.txt_via_diameter.Size = New System.Drawing.Size(48, 20)
        Me.txt_via_diameter.TabIndex = 64
        '
        'lbl_via_diameter
        '
        Me.lbl_via_diameter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_via_diameter.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl_via_diameter.Location = New System.Drawing.Point(113, 131)
        Me.lbl_via_diameter.Name = "lbl_via_diameter"
        Me.lbl_via_diameter.Size = New System.Drawing.Size(118, 14)
        Me.lbl_via_diameter.TabIndex = 65
        Me.lbl_via_diameter.Text = "Via Hole Diameter"
        Me.lbl_via_diameter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbo_via_diameter_units
        '
        Me.cbo_via_diameter_units.FormattingEnabled = True
        Me.cbo_via_diameter_units.Items.AddRange(New Object() {"th", "in", "mm", "uM"})
        Me.cbo_via_diameter_units.Location = New System.Drawing.Point(293, 130)
        Me.cbo_via_diameter_units.Name = "cbo_via_diameter_units"
        Me.cbo_via_diameter_units.Size = New System.Drawing.Size(50, 21)
        Me.cbo_via_diameter_units.TabIndex = 66
        '
        'cbo_trace_width_units
        '
        Me.cbo_trace_width_units.FormattingEnabled = True
        Me.cbo_trace_width_units.Items.AddRange(New Object() {"th", "in", "mm", "uM"})
        Me.cbo_trace_width_units.Location = New System.Drawing.Point(293, 156)
        Me.cbo_trace_width_units.Name = "cbo_trace_width_units"
        Me.cbo_trace_width_units.Size = New System.Drawing.Size(50, 21)
        Me.cbo_trace_width_units.TabIndex = 69
        '
        'lbl_trace_width
        '
        Me.lbl_trace_width.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_trace_width.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl_trace_width.Location = New System.Drawing.Point(148, 157)
        Me.lbl_trace_width.Name = "lbl_trace_width"
        Me.lbl_trace_width.Size = New System.Drawing.Size(83, 14)
        Me.lbl_trace_width.TabIndex = 68
        Me.lbl_trace_width.Text = "Trace Width"
        Me.lbl_trace_width.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_trace_width
        '
        Me.txt_trace_width.Location = New System.Drawing.Point(236, 156)
        Me.txt_trace_width.Name = "txt_trace_width"
        Me.txt_trace_width.Size = New System.Drawing.Size(48, 20)
        Me.txt_trace_width.TabIndex = 67
        '
        'cbo_trace_plane_gap_units
        '
        Me.cbo_trace_plane_gap_units.FormattingEnabled = True
        Me.cbo_trace_plane_gap_units.Items.AddRange(New Object() {"th", "in", "mm", "uM"})
        Me.cbo_trace_plane_gap_units.Location = New System.Drawing.Point(293, 182)
        Me.cbo_trace_plane_gap_units.Name = "cbo_trace_plane_gap_units"
        Me.cbo_trace_plane_gap_units.Size = New System.Drawing.Size(50, 21)
        Me.cbo_trace_plane_gap_units.TabIndex = 72
        '
        'lbl_trace_plane_gap
        '
        Me.lbl_trace_plane_gap.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_trace_plane_gap.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl_trace_plane_gap.Location = New System.Drawing.Point(111, 183)
        Me.lbl_trace_plane_gap.Name = "lbl_trace_plane_gap"
        Me.lbl_trace_plane_gap.Size = New System.Drawing.Size(120, 14)
        Me.lbl_trace_plane_gap.TabIndex = 71
        Me.lbl_trace_plane_gap.Text = "Trace to Plane Gap"
        Me.lbl_trace_plane_gap.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_trace_plane_gap
        '
        Me.txt_trace_plane_gap.Location = New System.Drawing.Point(236, 182)
        Me.txt_trace_plane_gap.Name = "txt_trace_plane_gap"
        Me.txt_trace_plane_gap.Size = New System.Drawing.Size(48, 20)
        Me.txt_trace_plane_gap.TabIndex = 70
        '
        'grp_spacing_calculator
        '
        Me.grp_spacing_calculator.BackColor = System.Drawing.Color.Gainsboro
        Me.grp_spacing_calculator.Controls.Add(Me.txt_recommendation_results)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_recommendations)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_velocity)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_velocity_label)
        Me.grp_spacing_calculator.Controls.Add(Me.txt_freqency)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_frequency)
        Me.grp_spacing_calculator.Controls.Add(Me.txt_er)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_er)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_wavelength)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_wavelength_value)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_half_wave)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_quarter_wave)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_quarter_wave_value)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_half_wave_value)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_fifth_wave)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_fifth_wave_value)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_tenth_wave)
        Me.grp_spacing_calculator.Controls.Add(Me.lbl_tenth_wave_value)
        Me.grp_spacing_calculator.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.grp_spacing_calculator.Location = New System.Drawing.Point(506, 20)
        Me.grp_spacing_calculator.Name = "grp_spacing_calculator"
        Me.grp_spacing_calculator.Size = New System.Drawing.Size(463, 263)
        Me.grp_spacing_calculator.TabIndex = 73
        Me.grp_spacing_calculator.TabStop = False
        Me.grp_spacing_calculator.Text = "Spacing Calculator"
        '
        'txt_recommendation_results
        '
        Me.txt_recommendation_results.BackColor = System.Drawing.Color.Gainsboro
        Me.txt_recommendation_results.ForeColor = System.Drawing.Color.DarkRed
        Me.txt_recommendation_results.Location = New System.Drawing.Point(12, 134)
        Me.txt_recommendation_results.Multiline = True
        Me.txt_recommendation_results.Name = "txt_recommendation_results"
        Me.txt_recommendation_results.ReadOnly = True
        Me.txt_recommendation_results.Size = New System.Drawing.Size(445, 123)
        Me.txt_recommendation_results.TabIndex = 62
        '
        'lbl_recommendations
        '
        Me.lbl_recommendations.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_recommendations.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_recommendations.Location = New System.Drawing.Point(9, 117)
        Me.lbl_recommendations.Name = "lbl_recommendations"
        Me.lbl_recommendations.Size = New System.Drawing.Size(133, 14)
        Me.lbl_recommendations.TabIndex = 49
        Me.lbl_recommendations.Text = "Recommendations:"
        Me.lbl_recommendations.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_velocity
        '
        Me.lbl_velocity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_velocity.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_velocity.Location = New System.Drawing.Point(139, 84)
        Me.lbl_velocity.Name = "lbl_velocity"
        Me.lbl_velocity.Size = New System.Drawing.Size(86, 16)
        Me.lbl_velocity.TabIndex = 61
        Me.lbl_velocity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_velocity_label
        '
        Me.lbl_velocity_label.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_velocity_label.Location = New System.Drawing.Point(0, 85)
        Me.lbl_velocity_label.Name = "lbl_velocity_label"
        Me.lbl_velocity_label.Size = New System.Drawing.Size(136, 14)
        Me.lbl_velocity_label.TabIndex = 60
        Me.lbl_velocity_label.Text = "Velocity of Propagation:"
        Me.lbl_velocity_label.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl_add_vias_to_pad
        '
        Me.lbl_add_vias_to_pad.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_vias_to_pad.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_add_vias_to_pad.Location = New System.Drawing.Point(406, 310)
        Me.lbl_add_vias_to_pad.Name = "lbl_add_vias_to_pad"
        Me.lbl_add_vias_to_pad.Size = New System.Drawing.Size(92, 21)
        Me.lbl_add_vias_to_pad.TabIndex = 205
        Me.lbl_add_vias_to_pad.Text = "Add Vias to Pad"
        Me.lbl_add_vias_to_pad.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_add_vias_to_pad
        '
        Me.cmd_add_vias_to_pad.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_add_vias_to_pad.Location = New System.Drawing.Point(360, 310)
        Me.cmd_add_vias_to_pad.Name = "cmd_add_vias_to_pad"
        Me.cmd_add_vias_to_pad.Size = New System.Drawing.Size(40, 21)
        Me.cmd_add_vias_to_pad.TabIndex = 204
        Me.cmd_add_vias_to_pad.UseVisualStyleBackColor = False
        '
        'cbo_via_span
        '
        Me.cbo_via_span.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbo_via_span.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbo_via_span.FormattingEnabled = True
        Me.cbo_via_span.Location = New System.Drawing.Point(236, 208)
        Me.cbo_via_span.Margin = New System.Windows.Forms.Padding(2)
        Me.cbo_via_span.Name = "cbo_via_span"
        Me.cbo_via_span.Size = New System.Drawing.Size(85, 21)
        Me.cbo_via_span.TabIndex = 203
        '
        'lbl_add_vias_to_route_border
        '
        Me.lbl_add_vias_to_route_border.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_vias_to_route_border.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_add_vias_to_route_border.Location = New System.Drawing.Point(406, 360)
        Me.lbl_add_vias_to_route_border.Name = "lbl_add_vias_to_route_border"
        Me.lbl_add_vias_to_route_border.Size = New System.Drawing.Size(197, 21)
        Me.lbl_add_vias_to_route_border.TabIndex = 54
        Me.lbl_add_vias_to_route_border.Text = "Add Stitching Vias to Route Border"
        Me.lbl_add_vias_to_route_border.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_add_vias_to_route_border
        '
        Me.cmd_add_vias_to_route_border.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_add_vias_to_route_border.Location = New System.Drawing.Point(360, 361)
        Me.cmd_add_vias_to_route_border.Name = "cmd_add_vias_to_route_border"
        Me.cmd_add_vias_to_route_border.Size = New System.Drawing.Size(40, 20)
        Me.cmd_add_vias_to_route_border.TabIndex = 53
        Me.cmd_add_vias_to_route_border.UseVisualStyleBackColor = False
        '
        'rb_drc_off
        '
        Me.rb_drc_off.Location = New System.Drawing.Point(899, 351)
        Me.rb_drc_off.Name = "rb_drc_off"
        Me.rb_drc_off.Size = New System.Drawing.Size(75, 20)
        Me.rb_drc_off.TabIndex = 52
        Me.rb_drc_off.TabStop = True
        Me.rb_drc_off.Text = "DRC off"
        Me.rb_drc_off.UseVisualStyleBackColor = True
        '
        'rb_drc_on
        '
        Me.rb_drc_on.Location = New System.Drawing.Point(899, 321)
        Me.rb_drc_on.Name = "rb_drc_on"
        Me.rb_drc_on.Size = New System.Drawing.Size(75, 20)
        Me.rb_drc_on.TabIndex = 51
        Me.rb_drc_on.TabStop = True
        Me.rb_drc_on.Text = "DRC on"
        Me.rb_drc_on.UseVisualStyleBackColor = True
        '
        'lbl_add_vias
        '
        Me.lbl_add_vias.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_vias.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_add_vias.Location = New System.Drawing.Point(406, 336)
        Me.lbl_add_vias.Name = "lbl_add_vias"
        Me.lbl_add_vias.Size = New System.Drawing.Size(156, 21)
        Me.lbl_add_vias.TabIndex = 48
        Me.lbl_add_vias.Text = "Add Stitching Vias to Trace"
        Me.lbl_add_vias.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_add_vias
        '
        Me.cmd_add_vias.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_add_vias.Location = New System.Drawing.Point(360, 336)
        Me.cmd_add_vias.Name = "cmd_add_vias"
        Me.cmd_add_vias.Size = New System.Drawing.Size(40, 21)
        Me.cmd_add_vias.TabIndex = 47
        Me.cmd_add_vias.UseVisualStyleBackColor = False
        '
        'lbl_via_span
        '
        Me.lbl_via_span.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_via_span.Location = New System.Drawing.Point(170, 211)
        Me.lbl_via_span.Name = "lbl_via_span"
        Me.lbl_via_span.Size = New System.Drawing.Size(61, 14)
        Me.lbl_via_span.TabIndex = 37
        Me.lbl_via_span.Text = "Via Span"
        Me.lbl_via_span.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grp_fill_shape
        '
        Me.grp_fill_shape.BackColor = System.Drawing.Color.Gainsboro
        Me.grp_fill_shape.Controls.Add(Me.lbl_loop_offset)
        Me.grp_fill_shape.Controls.Add(Me.txt_loop_offset)
        Me.grp_fill_shape.Controls.Add(Me.chk_override_loop_offset)
        Me.grp_fill_shape.Controls.Add(Me.chk_nested_loops)
        Me.grp_fill_shape.Controls.Add(Me.lbl_loop_qty)
        Me.grp_fill_shape.Controls.Add(Me.txt_loop_qty)
        Me.grp_fill_shape.Controls.Add(Me.chk_multiple_loops)
        Me.grp_fill_shape.Controls.Add(Me.lbl_offset_x_X_y)
        Me.grp_fill_shape.Controls.Add(Me.lbl_grid_offset_label)
        Me.grp_fill_shape.Controls.Add(Me.txt_offset_y)
        Me.grp_fill_shape.Controls.Add(Me.txt_offset_x)
        Me.grp_fill_shape.Controls.Add(Me.chk_fill_cavity_interior)
        Me.grp_fill_shape.Controls.Add(Me.chk_cavity_loop)
        Me.grp_fill_shape.Controls.Add(Me.rb_inside_loop)
        Me.grp_fill_shape.Controls.Add(Me.rb_outside_loop)
        Me.grp_fill_shape.Controls.Add(Me.cmd_add_vias_to_shape)
        Me.grp_fill_shape.Controls.Add(Me.chk_stagger_interior_vias)
        Me.grp_fill_shape.Controls.Add(Me.chk_fill_shape_interior)
        Me.grp_fill_shape.Controls.Add(Me.chk_via_loop)
        Me.grp_fill_shape.Controls.Add(Me.lbl_x_X_y)
        Me.grp_fill_shape.Controls.Add(Me.lbl_via_spacing)
        Me.grp_fill_shape.Controls.Add(Me.txt_spacing_y)
        Me.grp_fill_shape.Controls.Add(Me.txt_spacing_x)
        Me.grp_fill_shape.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.grp_fill_shape.Location = New System.Drawing.Point(360, 396)
        Me.grp_fill_shape.Name = "grp_fill_shape"
        Me.grp_fill_shape.Size = New System.Drawing.Size(609, 164)
        Me.grp_fill_shape.TabIndex = 55
        Me.grp_fill_shape.TabStop = False
        Me.grp_fill_shape.Text = "Fill Planes, Shapes, Obstructs, and Polygons"
        '
        'lbl_loop_offset
        '
        Me.lbl_loop_offset.Location = New System.Drawing.Point(324, 58)
        Me.lbl_loop_offset.Name = "lbl_loop_offset"
        Me.lbl_loop_offset.Size = New System.Drawing.Size(94, 20)
        Me.lbl_loop_offset.TabIndex = 217
        Me.lbl_loop_offset.Text = "Loop Offset"
        Me.lbl_loop_offset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_loop_offset
        '
        Me.txt_loop_offset.Location = New System.Drawing.Point(421, 59)
        Me.txt_loop_offset.Name = "txt_loop_offset"
        Me.txt_loop_offset.Size = New System.Drawing.Size(51, 20)
        Me.txt_loop_offset.TabIndex = 216
        Me.txt_loop_offset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_override_loop_offset
        '
        Me.chk_override_loop_offset.Location = New System.Drawing.Point(74, 60)
        Me.chk_override_loop_offset.Name = "chk_override_loop_offset"
        Me.chk_override_loop_offset.Size = New System.Drawing.Size(251, 20)
        Me.chk_override_loop_offset.TabIndex = 215
        Me.chk_override_loop_offset.Text = "Override Loop Offset (default is pad diameter)"
        Me.chk_override_loop_offset.UseVisualStyleBackColor = True
        '
        'chk_nested_loops
        '
        Me.chk_nested_loops.Location = New System.Drawing.Point(325, 36)
        Me.chk_nested_loops.Name = "chk_nested_loops"
        Me.chk_nested_loops.Size = New System.Drawing.Size(106, 20)
        Me.chk_nested_loops.TabIndex = 214
        Me.chk_nested_loops.Text = "Nested Loops"
        Me.chk_nested_loops.UseVisualStyleBackColor = True
        '
        'lbl_loop_qty
        '
        Me.lbl_loop_qty.Location = New System.Drawing.Point(161, 37)
        Me.lbl_loop_qty.Name = "lbl_loop_qty"
        Me.lbl_loop_qty.Size = New System.Drawing.Size(94, 20)
        Me.lbl_loop_qty.TabIndex = 213
        Me.lbl_loop_qty.Text = "How many loops?"
        Me.lbl_loop_qty.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_loop_qty
        '
        Me.txt_loop_qty.Location = New System.Drawing.Point(260, 36)
        Me.txt_loop_qty.Name = "txt_loop_qty"
        Me.txt_loop_qty.Size = New System.Drawing.Size(51, 20)
        Me.txt_loop_qty.TabIndex = 212
        Me.txt_loop_qty.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_multiple_loops
        '
        Me.chk_multiple_loops.Location = New System.Drawing.Point(49, 39)
        Me.chk_multiple_loops.Name = "chk_multiple_loops"
        Me.chk_multiple_loops.Size = New System.Drawing.Size(106, 20)
        Me.chk_multiple_loops.TabIndex = 211
        Me.chk_multiple_loops.Text = "Multiple Loops"
        Me.chk_multiple_loops.UseVisualStyleBackColor = True
        '
        'lbl_offset_x_X_y
        '
        Me.lbl_offset_x_X_y.Location = New System.Drawing.Point(480, 135)
        Me.lbl_offset_x_X_y.Name = "lbl_offset_x_X_y"
        Me.lbl_offset_x_X_y.Size = New System.Drawing.Size(14, 20)
        Me.lbl_offset_x_X_y.TabIndex = 210
        Me.lbl_offset_x_X_y.Text = "X"
        Me.lbl_offset_x_X_y.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_grid_offset_label
        '
        Me.lbl_grid_offset_label.Location = New System.Drawing.Point(331, 137)
        Me.lbl_grid_offset_label.Name = "lbl_grid_offset_label"
        Me.lbl_grid_offset_label.Size = New System.Drawing.Size(87, 20)
        Me.lbl_grid_offset_label.TabIndex = 209
        Me.lbl_grid_offset_label.Text = "Via Grid Offset"
        Me.lbl_grid_offset_label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_offset_y
        '
        Me.txt_offset_y.Location = New System.Drawing.Point(500, 135)
        Me.txt_offset_y.Name = "txt_offset_y"
        Me.txt_offset_y.Size = New System.Drawing.Size(51, 20)
        Me.txt_offset_y.TabIndex = 208
        Me.txt_offset_y.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_offset_x
        '
        Me.txt_offset_x.Location = New System.Drawing.Point(423, 135)
        Me.txt_offset_x.Name = "txt_offset_x"
        Me.txt_offset_x.Size = New System.Drawing.Size(51, 20)
        Me.txt_offset_x.TabIndex = 207
        Me.txt_offset_x.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_fill_cavity_interior
        '
        Me.chk_fill_cavity_interior.Location = New System.Drawing.Point(17, 135)
        Me.chk_fill_cavity_interior.Name = "chk_fill_cavity_interior"
        Me.chk_fill_cavity_interior.Size = New System.Drawing.Size(203, 20)
        Me.chk_fill_cavity_interior.TabIndex = 202
        Me.chk_fill_cavity_interior.Text = "Fill Shape Cutout Interior with Vias"
        Me.chk_fill_cavity_interior.UseVisualStyleBackColor = True
        '
        'chk_cavity_loop
        '
        Me.chk_cavity_loop.Location = New System.Drawing.Point(18, 82)
        Me.chk_cavity_loop.Name = "chk_cavity_loop"
        Me.chk_cavity_loop.Size = New System.Drawing.Size(290, 20)
        Me.chk_cavity_loop.TabIndex = 201
        Me.chk_cavity_loop.Text = "Place Vias in a Loop around shape cutout perimeter"
        Me.chk_cavity_loop.UseVisualStyleBackColor = True
        '
        'rb_inside_loop
        '
        Me.rb_inside_loop.Location = New System.Drawing.Point(437, 18)
        Me.rb_inside_loop.Name = "rb_inside_loop"
        Me.rb_inside_loop.Size = New System.Drawing.Size(90, 20)
        Me.rb_inside_loop.TabIndex = 200
        Me.rb_inside_loop.TabStop = True
        Me.rb_inside_loop.Text = "Inside Shape"
        Me.rb_inside_loop.UseVisualStyleBackColor = True
        '
        'rb_outside_loop
        '
        Me.rb_outside_loop.Location = New System.Drawing.Point(437, 38)
        Me.rb_outside_loop.Name = "rb_outside_loop"
        Me.rb_outside_loop.Size = New System.Drawing.Size(96, 20)
        Me.rb_outside_loop.TabIndex = 199
        Me.rb_outside_loop.TabStop = True
        Me.rb_outside_loop.Text = "Outside Shape"
        Me.rb_outside_loop.UseVisualStyleBackColor = True
        '
        'cmd_add_vias_to_shape
        '
        Me.cmd_add_vias_to_shape.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_add_vias_to_shape.Location = New System.Drawing.Point(558, 10)
        Me.cmd_add_vias_to_shape.Name = "cmd_add_vias_to_shape"
        Me.cmd_add_vias_to_shape.Size = New System.Drawing.Size(40, 21)
        Me.cmd_add_vias_to_shape.TabIndex = 198
        Me.cmd_add_vias_to_shape.Text = "G O"
        Me.cmd_add_vias_to_shape.UseVisualStyleBackColor = False
        '
        'chk_stagger_interior_vias
        '
        Me.chk_stagger_interior_vias.Location = New System.Drawing.Point(183, 110)
        Me.chk_stagger_interior_vias.Name = "chk_stagger_interior_vias"
        Me.chk_stagger_interior_vias.Size = New System.Drawing.Size(125, 20)
        Me.chk_stagger_interior_vias.TabIndex = 197
        Me.chk_stagger_interior_vias.Text = "Stagger Interior Vias"
        Me.chk_stagger_interior_vias.UseVisualStyleBackColor = True
        '
        'chk_fill_shape_interior
        '
        Me.chk_fill_shape_interior.Location = New System.Drawing.Point(17, 110)
        Me.chk_fill_shape_interior.Name = "chk_fill_shape_interior"
        Me.chk_fill_shape_interior.Size = New System.Drawing.Size(160, 20)
        Me.chk_fill_shape_interior.TabIndex = 196
        Me.chk_fill_shape_interior.Text = "Fill Shape Interior with Vias"
        Me.chk_fill_shape_interior.UseVisualStyleBackColor = True
        '
        'chk_via_loop
        '
        Me.chk_via_loop.Location = New System.Drawing.Point(18, 18)
        Me.chk_via_loop.Name = "chk_via_loop"
        Me.chk_via_loop.Size = New System.Drawing.Size(245, 20)
        Me.chk_via_loop.TabIndex = 195
        Me.chk_via_loop.Text = "Place Vias in a Loop around shape perimeter"
        Me.chk_via_loop.UseVisualStyleBackColor = True
        '
        'lbl_x_X_y
        '
        Me.lbl_x_X_y.Location = New System.Drawing.Point(480, 107)
        Me.lbl_x_X_y.Name = "lbl_x_X_y"
        Me.lbl_x_X_y.Size = New System.Drawing.Size(14, 20)
        Me.lbl_x_X_y.TabIndex = 194
        Me.lbl_x_X_y.Text = "X"
        Me.lbl_x_X_y.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_via_spacing
        '
        Me.lbl_via_spacing.Location = New System.Drawing.Point(331, 109)
        Me.lbl_via_spacing.Name = "lbl_via_spacing"
        Me.lbl_via_spacing.Size = New System.Drawing.Size(87, 20)
        Me.lbl_via_spacing.TabIndex = 193
        Me.lbl_via_spacing.Text = "Via Grid Spacing"
        Me.lbl_via_spacing.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_spacing_y
        '
        Me.txt_spacing_y.Location = New System.Drawing.Point(500, 107)
        Me.txt_spacing_y.Name = "txt_spacing_y"
        Me.txt_spacing_y.Size = New System.Drawing.Size(51, 20)
        Me.txt_spacing_y.TabIndex = 192
        Me.txt_spacing_y.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_spacing_x
        '
        Me.txt_spacing_x.Location = New System.Drawing.Point(423, 107)
        Me.txt_spacing_x.Name = "txt_spacing_x"
        Me.txt_spacing_x.Size = New System.Drawing.Size(51, 20)
        Me.txt_spacing_x.TabIndex = 191
        Me.txt_spacing_x.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_via_pad_diameter
        '
        Me.lbl_via_pad_diameter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_via_pad_diameter.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl_via_pad_diameter.Location = New System.Drawing.Point(345, 131)
        Me.lbl_via_pad_diameter.Name = "lbl_via_pad_diameter"
        Me.lbl_via_pad_diameter.Size = New System.Drawing.Size(86, 14)
        Me.lbl_via_pad_diameter.TabIndex = 76
        Me.lbl_via_pad_diameter.Text = "Pad Diameter"
        Me.lbl_via_pad_diameter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txt_via_pad_diameter
        '
        Me.txt_via_pad_diameter.Location = New System.Drawing.Point(434, 131)
        Me.txt_via_pad_diameter.Name = "txt_via_pad_diameter"
        Me.txt_via_pad_diameter.Size = New System.Drawing.Size(48, 20)
        Me.txt_via_pad_diameter.TabIndex = 75
        '
        'lbl_add_sm_clearance_to_trace
        '
        Me.lbl_add_sm_clearance_to_trace.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_sm_clearance_to_trace.Location = New System.Drawing.Point(56, 31)
        Me.lbl_add_sm_clearance_to_trace.Name = "lbl_add_sm_clearance_to_trace"
        Me.lbl_add_sm_clearance_to_trace.Size = New System.Drawing.Size(215, 14)
        Me.lbl_add_sm_clearance_to_trace.TabIndex = 78
        Me.lbl_add_sm_clearance_to_trace.Text = "Add Soldermask Clearance to Trace"
        Me.lbl_add_sm_clearance_to_trace.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_add_sm_clearance_to_trace
        '
        Me.cmd_add_sm_clearance_to_trace.Location = New System.Drawing.Point(15, 29)
        Me.cmd_add_sm_clearance_to_trace.Name = "cmd_add_sm_clearance_to_trace"
        Me.cmd_add_sm_clearance_to_trace.Size = New System.Drawing.Size(40, 20)
        Me.cmd_add_sm_clearance_to_trace.TabIndex = 77
        Me.cmd_add_sm_clearance_to_trace.UseVisualStyleBackColor = False
        '
        'cmd_add_plane_obstruct_to_trace
        '
        Me.cmd_add_plane_obstruct_to_trace.Location = New System.Drawing.Point(245, 80)
        Me.cmd_add_plane_obstruct_to_trace.Name = "cmd_add_plane_obstruct_to_trace"
        Me.cmd_add_plane_obstruct_to_trace.Size = New System.Drawing.Size(40, 20)
        Me.cmd_add_plane_obstruct_to_trace.TabIndex = 79
        Me.cmd_add_plane_obstruct_to_trace.Text = "G O"
        Me.cmd_add_plane_obstruct_to_trace.UseVisualStyleBackColor = False
        '
        'cbo_add_plane_obstruct_to_trace_units
        '
        Me.cbo_add_plane_obstruct_to_trace_units.FormattingEnabled = True
        Me.cbo_add_plane_obstruct_to_trace_units.Items.AddRange(New Object() {"th", "in", "mm", "uM"})
        Me.cbo_add_plane_obstruct_to_trace_units.Location = New System.Drawing.Point(189, 79)
        Me.cbo_add_plane_obstruct_to_trace_units.Name = "cbo_add_plane_obstruct_to_trace_units"
        Me.cbo_add_plane_obstruct_to_trace_units.Size = New System.Drawing.Size(50, 21)
        Me.cbo_add_plane_obstruct_to_trace_units.TabIndex = 82
        '
        'txt_add_plane_obstruct_to_trace
        '
        Me.txt_add_plane_obstruct_to_trace.Location = New System.Drawing.Point(134, 79)
        Me.txt_add_plane_obstruct_to_trace.Name = "txt_add_plane_obstruct_to_trace"
        Me.txt_add_plane_obstruct_to_trace.Size = New System.Drawing.Size(48, 20)
        Me.txt_add_plane_obstruct_to_trace.TabIndex = 81
        '
        'lbl_add_plane_obstruct_to_trace
        '
        Me.lbl_add_plane_obstruct_to_trace.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_add_plane_obstruct_to_trace.Location = New System.Drawing.Point(5, 56)
        Me.lbl_add_plane_obstruct_to_trace.Name = "lbl_add_plane_obstruct_to_trace"
        Me.lbl_add_plane_obstruct_to_trace.Size = New System.Drawing.Size(170, 20)
        Me.lbl_add_plane_obstruct_to_trace.TabIndex = 83
        Me.lbl_add_plane_obstruct_to_trace.Text = "Add Plane Obstruct to Trace;"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.cmd_add_trace_to_via)
        Me.GroupBox1.Controls.Add(Me.lbl_plane_obstruct_spacing_and_units)
        Me.GroupBox1.Controls.Add(Me.cmd_add_sm_clearance_to_trace)
        Me.GroupBox1.Controls.Add(Me.cbo_add_plane_obstruct_to_trace_units)
        Me.GroupBox1.Controls.Add(Me.lbl_add_plane_obstruct_to_trace)
        Me.GroupBox1.Controls.Add(Me.txt_add_plane_obstruct_to_trace)
        Me.GroupBox1.Controls.Add(Me.lbl_add_sm_clearance_to_trace)
        Me.GroupBox1.Controls.Add(Me.cmd_add_plane_obstruct_to_trace)
        Me.GroupBox1.Location = New System.Drawing.Point(22, 491)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(300, 108)
        Me.GroupBox1.TabIndex = 84
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Add Trace Features"
        '
        'cmd_add_trace_to_via
        '
        Me.cmd_add_trace_to_via.Location = New System.Drawing.Point(223, 56)
        Me.cmd_add_trace_to_via.Name = "cmd_add_trace_to_via"
        Me.cmd_add_trace_to_via.Size = New System.Drawing.Size(40, 17)
        Me.cmd_add_trace_to_via.TabIndex = 85
        Me.cmd_add_trace_to_via.UseVisualStyleBackColor = False
        Me.cmd_add_trace_to_via.Visible = False
        '
        'lbl_plane_obstruct_spacing_and_units
        '
        Me.lbl_plane_obstruct_spacing_and_units.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_plane_obstruct_spacing_and_units.Location = New System.Drawing.Point(13, 80)
        Me.lbl_plane_obstruct_spacing_and_units.Name = "lbl_plane_obstruct_spacing_and_units"
        Me.lbl_plane_obstruct_spacing_and_units.Size = New System.Drawing.Size(115, 20)
        Me.lbl_plane_obstruct_spacing_and_units.TabIndex = 84
        Me.lbl_plane_obstruct_spacing_and_units.Text = "Spacing and Units:"
        '
        'chk_diff_pair_nets
        '
        Me.chk_diff_pair_nets.AutoSize = True
        Me.chk_diff_pair_nets.Location = New System.Drawing.Point(213, 51)
        Me.chk_diff_pair_nets.Name = "chk_diff_pair_nets"
        Me.chk_diff_pair_nets.Size = New System.Drawing.Size(15, 14)
        Me.chk_diff_pair_nets.TabIndex = 85
        Me.chk_diff_pair_nets.UseVisualStyleBackColor = True
        '
        'lbl_diff_pair_nets
        '
        Me.lbl_diff_pair_nets.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_diff_pair_nets.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl_diff_pair_nets.Location = New System.Drawing.Point(66, 51)
        Me.lbl_diff_pair_nets.Name = "lbl_diff_pair_nets"
        Me.lbl_diff_pair_nets.Size = New System.Drawing.Size(144, 14)
        Me.lbl_diff_pair_nets.TabIndex = 86
        Me.lbl_diff_pair_nets.Text = "Differential Pair Nets"
        Me.lbl_diff_pair_nets.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbo_second_target_net
        '
        Me.cbo_second_target_net.FormattingEnabled = True
        Me.cbo_second_target_net.Location = New System.Drawing.Point(236, 47)
        Me.cbo_second_target_net.Name = "cbo_second_target_net"
        Me.cbo_second_target_net.Size = New System.Drawing.Size(246, 21)
        Me.cbo_second_target_net.TabIndex = 87
        '
        'pb_status
        '
        Me.pb_status.Location = New System.Drawing.Point(22, 632)
        Me.pb_status.Name = "pb_status"
        Me.pb_status.Size = New System.Drawing.Size(947, 8)
        Me.pb_status.TabIndex = 88
        '
        'cbo_via_properties
        '
        Me.cbo_via_properties.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbo_via_properties.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbo_via_properties.FormattingEnabled = True
        Me.cbo_via_properties.Location = New System.Drawing.Point(340, 235)
        Me.cbo_via_properties.Margin = New System.Windows.Forms.Padding(2)
        Me.cbo_via_properties.Name = "cbo_via_properties"
        Me.cbo_via_properties.Size = New System.Drawing.Size(157, 21)
        Me.cbo_via_properties.TabIndex = 56
        '
        'lbl_via_properties
        '
        Me.lbl_via_properties.Location = New System.Drawing.Point(343, 215)
        Me.lbl_via_properties.Name = "lbl_via_properties"
        Me.lbl_via_properties.Size = New System.Drawing.Size(72, 13)
        Me.lbl_via_properties.TabIndex = 201
        Me.lbl_via_properties.Text = "Via Property"
        Me.lbl_via_properties.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk_add_via_property
        '
        Me.chk_add_via_property.Location = New System.Drawing.Point(340, 266)
        Me.chk_add_via_property.Name = "chk_add_via_property"
        Me.chk_add_via_property.Size = New System.Drawing.Size(147, 20)
        Me.chk_add_via_property.TabIndex = 202
        Me.chk_add_via_property.Text = "Add Property to New Vias"
        Me.chk_add_via_property.UseVisualStyleBackColor = True
        '
        'cmd_add_new_property
        '
        Me.cmd_add_new_property.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_add_new_property.Location = New System.Drawing.Point(418, 211)
        Me.cmd_add_new_property.Name = "cmd_add_new_property"
        Me.cmd_add_new_property.Size = New System.Drawing.Size(79, 19)
        Me.cmd_add_new_property.TabIndex = 89
        Me.cmd_add_new_property.Text = "New Property"
        Me.cmd_add_new_property.UseVisualStyleBackColor = False
        '
        'cmd_delete_vias_with_property
        '
        Me.cmd_delete_vias_with_property.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_delete_vias_with_property.Location = New System.Drawing.Point(680, 312)
        Me.cmd_delete_vias_with_property.Name = "cmd_delete_vias_with_property"
        Me.cmd_delete_vias_with_property.Size = New System.Drawing.Size(40, 21)
        Me.cmd_delete_vias_with_property.TabIndex = 203
        Me.cmd_delete_vias_with_property.UseVisualStyleBackColor = False
        '
        'cmd_add_prop_to_existing_vias
        '
        Me.cmd_add_prop_to_existing_vias.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_add_prop_to_existing_vias.Location = New System.Drawing.Point(680, 340)
        Me.cmd_add_prop_to_existing_vias.Name = "cmd_add_prop_to_existing_vias"
        Me.cmd_add_prop_to_existing_vias.Size = New System.Drawing.Size(40, 21)
        Me.cmd_add_prop_to_existing_vias.TabIndex = 204
        Me.cmd_add_prop_to_existing_vias.UseVisualStyleBackColor = False
        '
        'lbl_add_prop_to_existing_vias
        '
        Me.lbl_add_prop_to_existing_vias.Location = New System.Drawing.Point(726, 344)
        Me.lbl_add_prop_to_existing_vias.Name = "lbl_add_prop_to_existing_vias"
        Me.lbl_add_prop_to_existing_vias.Size = New System.Drawing.Size(147, 13)
        Me.lbl_add_prop_to_existing_vias.TabIndex = 205
        Me.lbl_add_prop_to_existing_vias.Text = "Add Property to Existing Vias"
        Me.lbl_add_prop_to_existing_vias.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_select_vias_with_property
        '
        Me.lbl_select_vias_with_property.Location = New System.Drawing.Point(726, 371)
        Me.lbl_select_vias_with_property.Name = "lbl_select_vias_with_property"
        Me.lbl_select_vias_with_property.Size = New System.Drawing.Size(127, 13)
        Me.lbl_select_vias_with_property.TabIndex = 207
        Me.lbl_select_vias_with_property.Text = "Select Vias with Property"
        Me.lbl_select_vias_with_property.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_select_vias_with_property
        '
        Me.cmd_select_vias_with_property.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmd_select_vias_with_property.Location = New System.Drawing.Point(680, 367)
        Me.cmd_select_vias_with_property.Name = "cmd_select_vias_with_property"
        Me.cmd_select_vias_with_property.Size = New System.Drawing.Size(40, 21)
        Me.cmd_select_vias_with_property.TabIndex = 206
        Me.cmd_select_vias_with_property.UseVisualStyleBackColor = False
        '
        'chk_try_all_spans
        '
        Me.chk_try_all_spans.Location = New System.Drawing.Point(502, 313)
        Me.chk_try_all_spans.Name = "chk_try_all_spans"
        Me.chk_try_all_spans.Size = New System.Drawing.Size(92, 20)
        Me.chk_try_all_spans.TabIndex = 208
        Me.chk_try_all_spans.Text = "Try All Spans"
        Me.chk_try_all_spans.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(726, 311)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(149, 21)
        Me.Label1.TabIndex = 209
        Me.Label1.Text = "Delete Vias with Property"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_save_pcb
        '
        Me.cmd_save_pcb.Location = New System.Drawing.Point(608, 576)
        Me.cmd_save_pcb.Name = "cmd_save_pcb"
        Me.cmd_save_pcb.Size = New System.Drawing.Size(40, 21)
        Me.cmd_save_pcb.TabIndex = 210
        Me.cmd_save_pcb.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(654, 578)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 21)
        Me.Label2.TabIndex = 211
        Me.Label2.Text = "Save PCB"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk_max_via_density
        '
        Me.chk_max_via_density.Location = New System.Drawing.Point(589, 313)
        Me.chk_max_via_density.Name = "chk_max_via_density"
        Me.chk_max_via_density.Size = New System.Drawing.Size(90, 20)
        Me.chk_max_via_density.TabIndex = 212
        Me.chk_max_via_density.Text = "Max Density"
        Me.chk_max_via_density.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(981, 644)
        Me.Controls.Add(Me.chk_max_via_density)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmd_save_pcb)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chk_try_all_spans)
        Me.Controls.Add(Me.rb_drc_off)
        Me.Controls.Add(Me.lbl_add_vias_to_pad)
        Me.Controls.Add(Me.rb_drc_on)
        Me.Controls.Add(Me.lbl_select_vias_with_property)
        Me.Controls.Add(Me.cmd_add_vias_to_pad)
        Me.Controls.Add(Me.cmd_select_vias_with_property)
        Me.Controls.Add(Me.cbo_via_span)
        Me.Controls.Add(Me.lbl_add_prop_to_existing_vias)
        Me.Controls.Add(Me.lbl_add_vias_to_route_border)
        Me.Controls.Add(Me.cmd_add_prop_to_existing_vias)
        Me.Controls.Add(Me.cmd_add_vias_to_route_border)
        Me.Controls.Add(Me.cmd_delete_vias_with_property)
        Me.Controls.Add(Me.grp_fill_shape)
        Me.Controls.Add(Me.cmd_add_new_property)
        Me.Controls.Add(Me.pb_status)
        Me.Controls.Add(Me.chk_add_via_property)
        Me.Controls.Add(Me.lbl_add_vias)
        Me.Controls.Add(Me.cbo_second_target_net)
        Me.Controls.Add(Me.cmd_add_vias)
        Me.Controls.Add(Me.lbl_via_properties)
        Me.Controls.Add(Me.txt_x)
        Me.Controls.Add(Me.lbl_via_span)
        Me.Controls.Add(Me.lbl_diff_pair_nets)
        Me.Controls.Add(Me.lbl_x)
        Me.Controls.Add(Me.cbo_via_properties)
        Me.Controls.Add(Me.txt_y)
        Me.Controls.Add(Me.chk_diff_pair_nets)
        Me.Controls.Add(Me.lbl_y)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lbl_via_pad_diameter)
        Me.Controls.Add(Me.txt_via_pad_diameter)
        Me.Controls.Add(Me.grp_spacing_calculator)
        Me.Controls.Add(Me.cbo_trace_plane_gap_units)
        Me.Controls.Add(Me.lbl_trace_plane_gap)
        Me.Controls.Add(Me.txt_trace_plane_gap)
        Me.Controls.Add(Me.cbo_trace_width_units)
        Me.Controls.Add(Me.lbl_trace_width)
        Me.Controls.Add(Me.txt_trace_width)
        Me.Controls.Add(Me.cbo_via_diameter_units)
        Me.Controls.Add(Me.lbl_via_diameter)
        Me.Controls.Add(Me.txt_via_diameter)
        Me.Controls.Add(Me.pic_via_spacing)
        Me.Controls.Add(Me.cbo_select_via)
        Me.Controls.Add(Me.lbl_choose_via)
        Me.Controls.Add(Me.lbl_units)
        Me.Controls.Add(Me.cbo_ground_plane_net)
        Me.Controls.Add(Me.lbl_ground_plane_net)
        Me.Controls.Add(Me.cbo_target_net)
        Me.Controls.Add(Me.lbl_target_net)
        Me.Controls.Add(Me.lbl_status)
        Me.Controls.Add(Me.lbl_status_title)
        Me.Controls.Add(Me.cmd_help)
        Me.Controls.Add(Me.chk_always_on_top)
        Me.Controls.Add(Me.cmd_go)
        Me.Controls.Add(Me.cmd_exit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add Ground Vias v1.04"
        CType(Me.pic_via_spacing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grp_spacing_calculator.ResumeLayout(False)
        Me.grp_spacing_calculator.PerformLayout()
        Me.grp_fill_shape.ResumeLayout(False)
        Me.grp_fill_shape.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
