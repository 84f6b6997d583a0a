Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace place_designators
Partial Public Class Main_Form
	Inherits System.Windows.Forms.Form
	
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main_Form))
        Me.dlg_open_files = New System.Windows.Forms.OpenFileDialog()
        Me.imageList1 = New System.Windows.Forms.ImageList(Me._components)
        Me.dlg_save = New System.Windows.Forms.SaveFileDialog()
        Me.cmd_quit = New System.Windows.Forms.Button()
        Me.cmd_place_assy_refdes = New System.Windows.Forms.Button()
        Me._statusLabel = New System.Windows.Forms.Label()
        Me.pb_status = New System.Windows.Forms.ProgressBar()
        Me.grp_place_assy_refdes = New System.Windows.Forms.GroupBox()
        Me.chk_assy_hide_managed_block_names = New System.Windows.Forms.CheckBox()
        Me.cmd_stop_assy = New System.Windows.Forms.Button()
        Me.cmd_setup_assy = New System.Windows.Forms.Button()
        Me.cmd_interactive = New System.Windows.Forms.Button()
        Me._captionLabel9 = New System.Windows.Forms.Label()
        Me._captionLabel8 = New System.Windows.Forms.Label()
        Me.txt_assyplace_h_factor = New System.Windows.Forms.TextBox()
        Me.txt_assyplace_l_factor = New System.Windows.Forms.TextBox()
        Me._captionLabel7 = New System.Windows.Forms.Label()
        Me._captionLabel6 = New System.Windows.Forms.Label()
        Me._captionLabel10 = New System.Windows.Forms.Label()
        Me.txt_assylfactor = New System.Windows.Forms.TextBox()
        Me._captionLabel19 = New System.Windows.Forms.Label()
        Me._captionLabel18 = New System.Windows.Forms.Label()
        Me._captionLabel17 = New System.Windows.Forms.Label()
        Me.lst_assy_fonts = New System.Windows.Forms.ComboBox()
        Me._minRefdesHeightBox = New System.Windows.Forms.TextBox()
        Me.txt_assy_refdes_ht_start = New System.Windows.Forms.TextBox()
        Me.rb_selected_designators = New System.Windows.Forms.RadioButton()
        Me.rb_all_designators = New System.Windows.Forms.RadioButton()
        Me.grp_silk_refdes = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.chk_on_failure_use_defaults = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmd_unlock_all = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmd_unlock_selected = New System.Windows.Forms.Button()
        Me.chk_lock_when_placed = New System.Windows.Forms.CheckBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.lbl_lock_seleted = New System.Windows.Forms.Label()
        Me.cmd_lock_selected = New System.Windows.Forms.Button()
        Me.chk_ignore_if_good = New System.Windows.Forms.CheckBox()
        Me.chklist_net_classes = New System.Windows.Forms.CheckedListBox()
        Me.lbl_net_classes_to_avoid = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lbl_lbl_text_aspect_ratio = New System.Windows.Forms.Label()
        Me.txt_aspect_ratio = New System.Windows.Forms.TextBox()
        Me.chk_preserve_chk_all = New System.Windows.Forms.CheckBox()
        Me.chklst_preserve = New System.Windows.Forms.CheckedListBox()
        Me.lbl_preserve = New System.Windows.Forms.Label()
        Me.lbl_scan_steps = New System.Windows.Forms.Label()
        Me.ctrl_scan_steps = New System.Windows.Forms.NumericUpDown()
        Me.chk_quadrants_only = New System.Windows.Forms.CheckBox()
        Me.lbl_put_tp_and_net_names_on_userlayer = New System.Windows.Forms.Label()
        Me.lbl_rpt_tp_refs_and_nets = New System.Windows.Forms.Label()
        Me.cmd_rpt_tp_refs_and_nets = New System.Windows.Forms.Button()
        Me.cmd_put_tp_and_net_names_on_userlayer = New System.Windows.Forms.Button()
        Me.chk_start_with_selected_refdes = New System.Windows.Forms.CheckBox()
        Me.lbl_delete_refs_with_hidden_blk_names = New System.Windows.Forms.Label()
        Me.cmd_delete_refs_with_hidden_blk_names = New System.Windows.Forms.Button()
        Me.chk_silk_hide_managed_block_names = New System.Windows.Forms.CheckBox()
        Me.lbl_stroke_width_factor_2 = New System.Windows.Forms.Label()
        Me._captionLabel2 = New System.Windows.Forms.Label()
        Me.lbl_stroke_factor = New System.Windows.Forms.Label()
        Me._captionLabel1 = New System.Windows.Forms.Label()
        Me.txt_silklfactor = New System.Windows.Forms.TextBox()
        Me.txt_stroke_factor = New System.Windows.Forms.TextBox()
        Me.cmd_stop_silk = New System.Windows.Forms.Button()
        Me._captionLabel5 = New System.Windows.Forms.Label()
        Me.cmd_interactive_silk = New System.Windows.Forms.Button()
        Me.chk_move_check_all = New System.Windows.Forms.CheckBox()
        Me._captionLabel4 = New System.Windows.Forms.Label()
        Me.chklst_move = New System.Windows.Forms.CheckedListBox()
        Me._captionLabel11 = New System.Windows.Forms.Label()
        Me.txt_silkplace_h_factor = New System.Windows.Forms.TextBox()
        Me._captionLabel16 = New System.Windows.Forms.Label()
        Me._captionLabel15 = New System.Windows.Forms.Label()
        Me.txt_silkplace_l_factor = New System.Windows.Forms.TextBox()
        Me._captionLabel14 = New System.Windows.Forms.Label()
        Me.lst_silk_fonts = New System.Windows.Forms.ComboBox()
        Me._captionLabel3 = New System.Windows.Forms.Label()
        Me.MinSilkRefdesHeightBox = New System.Windows.Forms.TextBox()
        Me.txt_silk_refdes_ht_start = New System.Windows.Forms.TextBox()
        Me.cmd_setup_layers_for_silk = New System.Windows.Forms.Button()
        Me.rb_silk_selected_refdes = New System.Windows.Forms.RadioButton()
        Me.rb_silk_all_refdes = New System.Windows.Forms.RadioButton()
        Me.cmd_place_silk_refdes = New System.Windows.Forms.Button()
        Me._captionLabel12 = New System.Windows.Forms.Label()
        Me._captionLabel13 = New System.Windows.Forms.Label()
        Me.DistPastPartEdgeBox = New System.Windows.Forms.TextBox()
        Me.MaxCrossDistBox = New System.Windows.Forms.TextBox()
        Me.bx_cross_dist = New System.Windows.Forms.PictureBox()
        Me.bx_dist_past_part = New System.Windows.Forms.PictureBox()
        Me.cmd_mark_as_fixed = New System.Windows.Forms.Button()
        Me.lbl_mark_as_fixed = New System.Windows.Forms.Label()
        Me.lbl_load_error_list = New System.Windows.Forms.Label()
        Me.cmd_load_error_list = New System.Windows.Forms.Button()
        Me.lbl_save_error_list = New System.Windows.Forms.Label()
        Me.cmd_save_error_list = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.chk_keep_on_top = New System.Windows.Forms.CheckBox()
        Me.lbl_try_placing_selected_part = New System.Windows.Forms.Label()
        Me.cmd_try_placing_selected_part = New System.Windows.Forms.Button()
        Me.lst_need_to_fix = New System.Windows.Forms.ListView()
        Me.cmd_select_comps_from_designators = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.grp_place_assy_refdes.SuspendLayout()
        Me.grp_silk_refdes.SuspendLayout()
        CType(Me.ctrl_scan_steps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bx_cross_dist, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bx_dist_past_part, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dlg_open_files
        '
        Me.dlg_open_files.FileName = "Layer_object_text_sorted*.scr"
        Me.dlg_open_files.Multiselect = True
        '
        'imageList1
        '
        Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.imageList1.Images.SetKeyName(0, "")
        Me.imageList1.Images.SetKeyName(1, "")
        Me.imageList1.Images.SetKeyName(2, "")
        '
        'cmd_quit
        '
        Me.cmd_quit.BackColor = System.Drawing.Color.DarkRed
        Me.cmd_quit.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_quit.ForeColor = System.Drawing.Color.White
        Me.cmd_quit.Location = New System.Drawing.Point(979, 507)
        Me.cmd_quit.Name = "cmd_quit"
        Me.cmd_quit.Size = New System.Drawing.Size(65, 30)
        Me.cmd_quit.TabIndex = 14
        Me.cmd_quit.Text = "QUIT"
        Me.cmd_quit.UseVisualStyleBackColor = False
        '
        'cmd_place_assy_refdes
        '
        Me.cmd_place_assy_refdes.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_place_assy_refdes.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_place_assy_refdes.ForeColor = System.Drawing.Color.DarkGreen
        Me.cmd_place_assy_refdes.Location = New System.Drawing.Point(420, 130)
        Me.cmd_place_assy_refdes.Name = "cmd_place_assy_refdes"
        Me.cmd_place_assy_refdes.Size = New System.Drawing.Size(128, 29)
        Me.cmd_place_assy_refdes.TabIndex = 19
        Me.cmd_place_assy_refdes.Text = "PUT THEM IN"
        Me.cmd_place_assy_refdes.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me._statusLabel.Location = New System.Drawing.Point(-1, 623)
        Me._statusLabel.Name = "Label1"
        Me._statusLabel.Size = New System.Drawing.Size(1045, 18)
        Me._statusLabel.TabIndex = 21
        '
        'pb_status
        '
        Me.pb_status.Location = New System.Drawing.Point(-1, 640)
        Me.pb_status.Name = "pb_status"
        Me.pb_status.Size = New System.Drawing.Size(1045, 12)
        Me.pb_status.TabIndex = 22
        '
        'grp_place_assy_refdes
        '
        Me.grp_place_assy_refdes.Controls.Add(Me.chk_assy_hide_managed_block_names)
        Me.grp_place_assy_refdes.Controls.Add(Me.cmd_stop_assy)
        Me.grp_place_assy_refdes.Controls.Add(Me.cmd_setup_assy)
        Me.grp_place_assy_refdes.Controls.Add(Me.cmd_interactive)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel9)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel8)
        Me.grp_place_assy_refdes.Controls.Add(Me.txt_assyplace_h_factor)
        Me.grp_place_assy_refdes.Controls.Add(Me.txt_assyplace_l_factor)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel7)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel6)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel10)
        Me.grp_place_assy_refdes.Controls.Add(Me.txt_assylfactor)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel19)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel18)
        Me.grp_place_assy_refdes.Controls.Add(Me._captionLabel17)
        Me.grp_place_assy_refdes.Controls.Add(Me.lst_assy_fonts)
        Me.grp_place_assy_refdes.Controls.Add(Me._minRefdesHeightBox)
        Me.grp_place_assy_refdes.Controls.Add(Me.txt_assy_refdes_ht_start)
        Me.grp_place_assy_refdes.Controls.Add(Me.rb_selected_designators)
        Me.grp_place_assy_refdes.Controls.Add(Me.rb_all_designators)
        Me.grp_place_assy_refdes.Controls.Add(Me.cmd_place_assy_refdes)
        Me.grp_place_assy_refdes.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.grp_place_assy_refdes.Font = New System.Drawing.Font("Arial Narrow", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grp_place_assy_refdes.ForeColor = System.Drawing.Color.Blue
        Me.grp_place_assy_refdes.Location = New System.Drawing.Point(9, 68)
        Me.grp_place_assy_refdes.Name = "grp_place_assy_refdes"
        Me.grp_place_assy_refdes.Size = New System.Drawing.Size(641, 208)
        Me.grp_place_assy_refdes.TabIndex = 23
        Me.grp_place_assy_refdes.TabStop = False
        Me.grp_place_assy_refdes.Text = "Setup Designators on Assy under Objects"
        '
        'chk_assy_hide_managed_block_names
        '
        Me.chk_assy_hide_managed_block_names.AutoSize = True
        Me.chk_assy_hide_managed_block_names.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_assy_hide_managed_block_names.Location = New System.Drawing.Point(107, 182)
        Me.chk_assy_hide_managed_block_names.Name = "chk_assy_hide_managed_block_names"
        Me.chk_assy_hide_managed_block_names.Size = New System.Drawing.Size(232, 17)
        Me.chk_assy_hide_managed_block_names.TabIndex = 48
        Me.chk_assy_hide_managed_block_names.Text = "DISPLAY BLOCK NAMES FOR PARTS PLACED. EX: R1"
        Me.chk_assy_hide_managed_block_names.UseVisualStyleBackColor = True
        '
        'cmd_stop_assy
        '
        Me.cmd_stop_assy.BackColor = System.Drawing.Color.DarkRed
        Me.cmd_stop_assy.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_stop_assy.ForeColor = System.Drawing.Color.White
        Me.cmd_stop_assy.Location = New System.Drawing.Point(555, 165)
        Me.cmd_stop_assy.Name = "cmd_stop_assy"
        Me.cmd_stop_assy.Size = New System.Drawing.Size(65, 30)
        Me.cmd_stop_assy.TabIndex = 47
        Me.cmd_stop_assy.Text = "STOP"
        Me.cmd_stop_assy.UseVisualStyleBackColor = False
        '
        'cmd_setup_assy
        '
        Me.cmd_setup_assy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmd_setup_assy.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_setup_assy.ForeColor = System.Drawing.Color.Black
        Me.cmd_setup_assy.Location = New System.Drawing.Point(6, 167)
        Me.cmd_setup_assy.Name = "cmd_setup_assy"
        Me.cmd_setup_assy.Size = New System.Drawing.Size(90, 35)
        Me.cmd_setup_assy.TabIndex = 46
        Me.cmd_setup_assy.Text = "Setup For Assy"
        Me.cmd_setup_assy.UseVisualStyleBackColor = False
        '
        'cmd_interactive
        '
        Me.cmd_interactive.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_interactive.Location = New System.Drawing.Point(420, 165)
        Me.cmd_interactive.Name = "cmd_interactive"
        Me.cmd_interactive.Size = New System.Drawing.Size(128, 29)
        Me.cmd_interactive.TabIndex = 44
        Me.cmd_interactive.Text = "INTERACTIVE MODE"
        Me.cmd_interactive.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me._captionLabel9.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel9.ForeColor = System.Drawing.Color.Black
        Me._captionLabel9.Location = New System.Drawing.Point(412, 95)
        Me._captionLabel9.Name = "Label25"
        Me._captionLabel9.Size = New System.Drawing.Size(142, 18)
        Me._captionLabel9.TabIndex = 43
        Me._captionLabel9.Text = "Text Height Factor"
        Me._captionLabel9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label31
        '
        Me._captionLabel8.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel8.ForeColor = System.Drawing.Color.Black
        Me._captionLabel8.Location = New System.Drawing.Point(412, 70)
        Me._captionLabel8.Name = "Label31"
        Me._captionLabel8.Size = New System.Drawing.Size(142, 18)
        Me._captionLabel8.TabIndex = 42
        Me._captionLabel8.Text = "Length Factor"
        Me._captionLabel8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_assyplace_h_factor
        '
        Me.txt_assyplace_h_factor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_assyplace_h_factor.Location = New System.Drawing.Point(366, 93)
        Me.txt_assyplace_h_factor.Name = "txt_assyplace_h_factor"
        Me.txt_assyplace_h_factor.Size = New System.Drawing.Size(40, 20)
        Me.txt_assyplace_h_factor.TabIndex = 37
        Me.txt_assyplace_h_factor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt_assyplace_l_factor
        '
        Me.txt_assyplace_l_factor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_assyplace_l_factor.Location = New System.Drawing.Point(366, 67)
        Me.txt_assyplace_l_factor.Name = "txt_assyplace_l_factor"
        Me.txt_assyplace_l_factor.Size = New System.Drawing.Size(40, 20)
        Me.txt_assyplace_l_factor.TabIndex = 36
        Me.txt_assyplace_l_factor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label27
        '
        Me._captionLabel7.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel7.ForeColor = System.Drawing.Color.Black
        Me._captionLabel7.Location = New System.Drawing.Point(247, 77)
        Me._captionLabel7.Name = "Label27"
        Me._captionLabel7.Size = New System.Drawing.Size(116, 27)
        Me._captionLabel7.TabIndex = 37
        Me._captionLabel7.Text = "Multiplied by this Number:"
        Me._captionLabel7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label32
        '
        Me._captionLabel6.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel6.ForeColor = System.Drawing.Color.Black
        Me._captionLabel6.Location = New System.Drawing.Point(264, 26)
        Me._captionLabel6.Name = "Label32"
        Me._captionLabel6.Size = New System.Drawing.Size(98, 30)
        Me._captionLabel6.TabIndex = 37
        Me._captionLabel6.Text = "Make the Stroke Width this many times wider"
        Me._captionLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label24
        '
        Me._captionLabel10.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel10.ForeColor = System.Drawing.Color.Black
        Me._captionLabel10.Location = New System.Drawing.Point(412, 30)
        Me._captionLabel10.Name = "Label24"
        Me._captionLabel10.Size = New System.Drawing.Size(98, 17)
        Me._captionLabel10.TabIndex = 37
        Me._captionLabel10.Text = "Stroke Width"
        Me._captionLabel10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_assylfactor
        '
        Me.txt_assylfactor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_assylfactor.Location = New System.Drawing.Point(366, 30)
        Me.txt_assylfactor.Name = "txt_assylfactor"
        Me.txt_assylfactor.Size = New System.Drawing.Size(40, 20)
        Me.txt_assylfactor.TabIndex = 35
        Me.txt_assylfactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me._captionLabel19.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel19.ForeColor = System.Drawing.Color.Black
        Me._captionLabel19.Location = New System.Drawing.Point(6, 71)
        Me._captionLabel19.Name = "Label22"
        Me._captionLabel19.Size = New System.Drawing.Size(60, 15)
        Me._captionLabel19.TabIndex = 34
        Me._captionLabel19.Text = "Text Height"
        Me._captionLabel19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me._captionLabel18.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel18.ForeColor = System.Drawing.Color.Black
        Me._captionLabel18.Location = New System.Drawing.Point(60, 50)
        Me._captionLabel18.Name = "Label9"
        Me._captionLabel18.Size = New System.Drawing.Size(107, 18)
        Me._captionLabel18.TabIndex = 33
        Me._captionLabel18.Text = "Value to Start with"
        Me._captionLabel18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me._captionLabel17.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel17.ForeColor = System.Drawing.Color.Black
        Me._captionLabel17.Location = New System.Drawing.Point(60, 25)
        Me._captionLabel17.Name = "Label3"
        Me._captionLabel17.Size = New System.Drawing.Size(107, 17)
        Me._captionLabel17.TabIndex = 32
        Me._captionLabel17.Text = "Font Size"
        Me._captionLabel17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lst_assy_fonts
        '
        Me.lst_assy_fonts.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_assy_fonts.FormattingEnabled = True
        Me.lst_assy_fonts.Location = New System.Drawing.Point(6, 88)
        Me.lst_assy_fonts.Name = "lst_assy_fonts"
        Me.lst_assy_fonts.Size = New System.Drawing.Size(152, 21)
        Me.lst_assy_fonts.TabIndex = 31
        '
        'Label5
        '
        Me._minRefdesHeightBox.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._minRefdesHeightBox.Location = New System.Drawing.Point(6, 48)
        Me._minRefdesHeightBox.Name = "Label5"
        Me._minRefdesHeightBox.Size = New System.Drawing.Size(50, 20)
        Me._minRefdesHeightBox.TabIndex = 30
        Me._minRefdesHeightBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt_assy_refdes_ht_start
        '
        Me.txt_assy_refdes_ht_start.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_assy_refdes_ht_start.Location = New System.Drawing.Point(6, 22)
        Me.txt_assy_refdes_ht_start.Name = "txt_assy_refdes_ht_start"
        Me.txt_assy_refdes_ht_start.Size = New System.Drawing.Size(50, 20)
        Me.txt_assy_refdes_ht_start.TabIndex = 29
        Me.txt_assy_refdes_ht_start.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rb_selected_designators
        '
        Me.rb_selected_designators.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_selected_designators.ForeColor = System.Drawing.Color.Black
        Me.rb_selected_designators.Location = New System.Drawing.Point(5, 127)
        Me.rb_selected_designators.Name = "rb_selected_designators"
        Me.rb_selected_designators.Size = New System.Drawing.Size(133, 24)
        Me.rb_selected_designators.TabIndex = 21
        Me.rb_selected_designators.TabStop = True
        Me.rb_selected_designators.Text = "Use Selected as Parts"
        Me.rb_selected_designators.UseVisualStyleBackColor = True
        '
        'rb_all_designators
        '
        Me.rb_all_designators.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_all_designators.ForeColor = System.Drawing.Color.Black
        Me.rb_all_designators.Location = New System.Drawing.Point(5, 109)
        Me.rb_all_designators.Name = "rb_all_designators"
        Me.rb_all_designators.Size = New System.Drawing.Size(104, 24)
        Me.rb_all_designators.TabIndex = 20
        Me.rb_all_designators.TabStop = True
        Me.rb_all_designators.Text = "Use All As Parts"
        Me.rb_all_designators.UseVisualStyleBackColor = True
        '
        'grp_silk_refdes
        '
        Me.grp_silk_refdes.Controls.Add(Me.Button1)
        Me.grp_silk_refdes.Controls.Add(Me.TextBox3)
        Me.grp_silk_refdes.Controls.Add(Me.chk_on_failure_use_defaults)
        Me.grp_silk_refdes.Controls.Add(Me.Label13)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_unlock_all)
        Me.grp_silk_refdes.Controls.Add(Me.Label12)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_unlock_selected)
        Me.grp_silk_refdes.Controls.Add(Me.chk_lock_when_placed)
        Me.grp_silk_refdes.Controls.Add(Me.TextBox2)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_lock_seleted)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_lock_selected)
        Me.grp_silk_refdes.Controls.Add(Me.chk_ignore_if_good)
        Me.grp_silk_refdes.Controls.Add(Me.chklist_net_classes)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_net_classes_to_avoid)
        Me.grp_silk_refdes.Controls.Add(Me.Label11)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_lbl_text_aspect_ratio)
        Me.grp_silk_refdes.Controls.Add(Me.txt_aspect_ratio)
        Me.grp_silk_refdes.Controls.Add(Me.chk_preserve_chk_all)
        Me.grp_silk_refdes.Controls.Add(Me.chklst_preserve)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_preserve)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_scan_steps)
        Me.grp_silk_refdes.Controls.Add(Me.ctrl_scan_steps)
        Me.grp_silk_refdes.Controls.Add(Me.chk_quadrants_only)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_put_tp_and_net_names_on_userlayer)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_rpt_tp_refs_and_nets)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_rpt_tp_refs_and_nets)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_put_tp_and_net_names_on_userlayer)
        Me.grp_silk_refdes.Controls.Add(Me.chk_start_with_selected_refdes)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_delete_refs_with_hidden_blk_names)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_delete_refs_with_hidden_blk_names)
        Me.grp_silk_refdes.Controls.Add(Me.chk_silk_hide_managed_block_names)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_stroke_width_factor_2)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel2)
        Me.grp_silk_refdes.Controls.Add(Me.lbl_stroke_factor)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel1)
        Me.grp_silk_refdes.Controls.Add(Me.txt_silklfactor)
        Me.grp_silk_refdes.Controls.Add(Me.txt_stroke_factor)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_stop_silk)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel5)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_interactive_silk)
        Me.grp_silk_refdes.Controls.Add(Me.chk_move_check_all)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel4)
        Me.grp_silk_refdes.Controls.Add(Me.chklst_move)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel11)
        Me.grp_silk_refdes.Controls.Add(Me.txt_silkplace_h_factor)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel16)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel15)
        Me.grp_silk_refdes.Controls.Add(Me.txt_silkplace_l_factor)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel14)
        Me.grp_silk_refdes.Controls.Add(Me.lst_silk_fonts)
        Me.grp_silk_refdes.Controls.Add(Me._captionLabel3)
        Me.grp_silk_refdes.Controls.Add(Me.MinSilkRefdesHeightBox)
        Me.grp_silk_refdes.Controls.Add(Me.txt_silk_refdes_ht_start)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_setup_layers_for_silk)
        Me.grp_silk_refdes.Controls.Add(Me.rb_silk_selected_refdes)
        Me.grp_silk_refdes.Controls.Add(Me.rb_silk_all_refdes)
        Me.grp_silk_refdes.Controls.Add(Me.cmd_place_silk_refdes)
        Me.grp_silk_refdes.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.grp_silk_refdes.Font = New System.Drawing.Font("Arial Narrow", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grp_silk_refdes.ForeColor = System.Drawing.Color.Blue
        Me.grp_silk_refdes.Location = New System.Drawing.Point(9, 282)
        Me.grp_silk_refdes.Name = "grp_silk_refdes"
        Me.grp_silk_refdes.Size = New System.Drawing.Size(832, 338)
        Me.grp_silk_refdes.TabIndex = 25
        Me.grp_silk_refdes.TabStop = False
        Me.grp_silk_refdes.Text = "Setup Designators on Silks under Objects"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(216, 227)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(20, 20)
        Me.Button1.TabIndex = 92
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox3.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.ForeColor = System.Drawing.Color.Blue
        Me.TextBox3.Location = New System.Drawing.Point(24, 204)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(127, 31)
        Me.TextBox3.TabIndex = 91
        Me.TextBox3.Text = "use defaults Grey, 6th Layer + RIM"
        '
        'chk_on_failure_use_defaults
        '
        Me.chk_on_failure_use_defaults.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_on_failure_use_defaults.Location = New System.Drawing.Point(6, 211)
        Me.chk_on_failure_use_defaults.Name = "chk_on_failure_use_defaults"
        Me.chk_on_failure_use_defaults.Size = New System.Drawing.Size(14, 15)
        Me.chk_on_failure_use_defaults.TabIndex = 90
        Me.chk_on_failure_use_defaults.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(183, 206)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(90, 18)
        Me.Label13.TabIndex = 89
        Me.Label13.Text = "Unlock All"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_unlock_all
        '
        Me.cmd_unlock_all.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_unlock_all.Location = New System.Drawing.Point(161, 206)
        Me.cmd_unlock_all.Name = "cmd_unlock_all"
        Me.cmd_unlock_all.Size = New System.Drawing.Size(20, 20)
        Me.cmd_unlock_all.TabIndex = 88
        Me.cmd_unlock_all.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.Black
        Me.Label12.Location = New System.Drawing.Point(307, 206)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(90, 18)
        Me.Label12.TabIndex = 87
        Me.Label12.Text = "Unlock Selected"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_unlock_selected
        '
        Me.cmd_unlock_selected.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_unlock_selected.Location = New System.Drawing.Point(285, 206)
        Me.cmd_unlock_selected.Name = "cmd_unlock_selected"
        Me.cmd_unlock_selected.Size = New System.Drawing.Size(20, 20)
        Me.cmd_unlock_selected.TabIndex = 86
        Me.cmd_unlock_selected.UseVisualStyleBackColor = True
        '
        'chk_lock_when_placed
        '
        Me.chk_lock_when_placed.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_lock_when_placed.Location = New System.Drawing.Point(161, 188)
        Me.chk_lock_when_placed.Name = "chk_lock_when_placed"
        Me.chk_lock_when_placed.Size = New System.Drawing.Size(119, 15)
        Me.chk_lock_when_placed.TabIndex = 85
        Me.chk_lock_when_placed.Text = "Lock when Placed"
        Me.chk_lock_when_placed.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.ForeColor = System.Drawing.Color.Blue
        Me.TextBox2.Location = New System.Drawing.Point(24, 172)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(127, 31)
        Me.TextBox2.TabIndex = 84
        Me.TextBox2.Text = "This will lock the text after placing."
        '
        'lbl_lock_seleted
        '
        Me.lbl_lock_seleted.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_lock_seleted.ForeColor = System.Drawing.Color.Black
        Me.lbl_lock_seleted.Location = New System.Drawing.Point(307, 185)
        Me.lbl_lock_seleted.Name = "lbl_lock_seleted"
        Me.lbl_lock_seleted.Size = New System.Drawing.Size(90, 18)
        Me.lbl_lock_seleted.TabIndex = 83
        Me.lbl_lock_seleted.Text = "Lock Selected"
        Me.lbl_lock_seleted.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_lock_selected
        '
        Me.cmd_lock_selected.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_lock_selected.Location = New System.Drawing.Point(285, 185)
        Me.cmd_lock_selected.Name = "cmd_lock_selected"
        Me.cmd_lock_selected.Size = New System.Drawing.Size(20, 20)
        Me.cmd_lock_selected.TabIndex = 82
        Me.cmd_lock_selected.UseVisualStyleBackColor = True
        '
        'chk_ignore_if_good
        '
        Me.chk_ignore_if_good.AutoSize = True
        Me.chk_ignore_if_good.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_ignore_if_good.Location = New System.Drawing.Point(5, 179)
        Me.chk_ignore_if_good.Name = "chk_ignore_if_good"
        Me.chk_ignore_if_good.Size = New System.Drawing.Size(15, 14)
        Me.chk_ignore_if_good.TabIndex = 81
        Me.chk_ignore_if_good.UseVisualStyleBackColor = True
        '
        'chklist_net_classes
        '
        Me.chklist_net_classes.AllowDrop = True
        Me.chklist_net_classes.CheckOnClick = True
        Me.chklist_net_classes.FormattingEnabled = True
        Me.chklist_net_classes.Location = New System.Drawing.Point(666, 37)
        Me.chklist_net_classes.Name = "chklist_net_classes"
        Me.chklist_net_classes.Size = New System.Drawing.Size(159, 238)
        Me.chklist_net_classes.Sorted = True
        Me.chklist_net_classes.TabIndex = 80
        '
        'lbl_net_classes_to_avoid
        '
        Me.lbl_net_classes_to_avoid.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_net_classes_to_avoid.ForeColor = System.Drawing.Color.Black
        Me.lbl_net_classes_to_avoid.Location = New System.Drawing.Point(663, 20)
        Me.lbl_net_classes_to_avoid.Name = "lbl_net_classes_to_avoid"
        Me.lbl_net_classes_to_avoid.Size = New System.Drawing.Size(149, 15)
        Me.lbl_net_classes_to_avoid.TabIndex = 79
        Me.lbl_net_classes_to_avoid.Text = "Net Classes to Avoid"
        Me.lbl_net_classes_to_avoid.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(504, 133)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(92, 17)
        Me.Label11.TabIndex = 78
        Me.Label11.Text = "Length Factor"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_lbl_text_aspect_ratio
        '
        Me.lbl_lbl_text_aspect_ratio.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_lbl_text_aspect_ratio.ForeColor = System.Drawing.Color.Black
        Me.lbl_lbl_text_aspect_ratio.Location = New System.Drawing.Point(331, 132)
        Me.lbl_lbl_text_aspect_ratio.Name = "lbl_lbl_text_aspect_ratio"
        Me.lbl_lbl_text_aspect_ratio.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbl_lbl_text_aspect_ratio.Size = New System.Drawing.Size(128, 17)
        Me.lbl_lbl_text_aspect_ratio.TabIndex = 77
        Me.lbl_lbl_text_aspect_ratio.Text = "Aspect Ratio"
        Me.lbl_lbl_text_aspect_ratio.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_aspect_ratio
        '
        Me.txt_aspect_ratio.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_aspect_ratio.Location = New System.Drawing.Point(461, 131)
        Me.txt_aspect_ratio.Name = "txt_aspect_ratio"
        Me.txt_aspect_ratio.Size = New System.Drawing.Size(40, 20)
        Me.txt_aspect_ratio.TabIndex = 75
        Me.txt_aspect_ratio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chk_preserve_chk_all
        '
        Me.chk_preserve_chk_all.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_preserve_chk_all.Location = New System.Drawing.Point(242, 170)
        Me.chk_preserve_chk_all.Name = "chk_preserve_chk_all"
        Me.chk_preserve_chk_all.Size = New System.Drawing.Size(75, 15)
        Me.chk_preserve_chk_all.TabIndex = 74
        Me.chk_preserve_chk_all.Text = "Check All"
        Me.chk_preserve_chk_all.UseVisualStyleBackColor = True
        '
        'chklst_preserve
        '
        Me.chklst_preserve.AllowDrop = True
        Me.chklst_preserve.CheckOnClick = True
        Me.chklst_preserve.FormattingEnabled = True
        Me.chklst_preserve.Location = New System.Drawing.Point(242, 37)
        Me.chklst_preserve.Name = "chklst_preserve"
        Me.chklst_preserve.Size = New System.Drawing.Size(75, 130)
        Me.chklst_preserve.Sorted = True
        Me.chklst_preserve.TabIndex = 73
        '
        'lbl_preserve
        '
        Me.lbl_preserve.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_preserve.ForeColor = System.Drawing.Color.Black
        Me.lbl_preserve.Location = New System.Drawing.Point(242, 19)
        Me.lbl_preserve.Name = "lbl_preserve"
        Me.lbl_preserve.Size = New System.Drawing.Size(75, 15)
        Me.lbl_preserve.TabIndex = 72
        Me.lbl_preserve.Text = "Preserve"
        Me.lbl_preserve.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_scan_steps
        '
        Me.lbl_scan_steps.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_scan_steps.ForeColor = System.Drawing.Color.Black
        Me.lbl_scan_steps.Location = New System.Drawing.Point(313, 256)
        Me.lbl_scan_steps.Name = "lbl_scan_steps"
        Me.lbl_scan_steps.Size = New System.Drawing.Size(66, 18)
        Me.lbl_scan_steps.TabIndex = 71
        Me.lbl_scan_steps.Text = "Scan Steps"
        Me.lbl_scan_steps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ctrl_scan_steps
        '
        Me.ctrl_scan_steps.Font = New System.Drawing.Font("Arial Narrow", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctrl_scan_steps.Location = New System.Drawing.Point(267, 255)
        Me.ctrl_scan_steps.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.ctrl_scan_steps.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ctrl_scan_steps.Name = "ctrl_scan_steps"
        Me.ctrl_scan_steps.Size = New System.Drawing.Size(41, 22)
        Me.ctrl_scan_steps.TabIndex = 70
        Me.ctrl_scan_steps.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chk_quadrants_only
        '
        Me.chk_quadrants_only.AutoSize = True
        Me.chk_quadrants_only.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_quadrants_only.Location = New System.Drawing.Point(100, 259)
        Me.chk_quadrants_only.Name = "chk_quadrants_only"
        Me.chk_quadrants_only.Size = New System.Drawing.Size(156, 17)
        Me.chk_quadrants_only.TabIndex = 69
        Me.chk_quadrants_only.Text = "Check  Quadrants Only"
        Me.chk_quadrants_only.UseVisualStyleBackColor = True
        '
        'lbl_put_tp_and_net_names_on_userlayer
        '
        Me.lbl_put_tp_and_net_names_on_userlayer.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_put_tp_and_net_names_on_userlayer.ForeColor = System.Drawing.Color.Black
        Me.lbl_put_tp_and_net_names_on_userlayer.Location = New System.Drawing.Point(126, 311)
        Me.lbl_put_tp_and_net_names_on_userlayer.Name = "lbl_put_tp_and_net_names_on_userlayer"
        Me.lbl_put_tp_and_net_names_on_userlayer.Size = New System.Drawing.Size(193, 18)
        Me.lbl_put_tp_and_net_names_on_userlayer.TabIndex = 68
        Me.lbl_put_tp_and_net_names_on_userlayer.Text = "Place Test Points with Net Names"
        Me.lbl_put_tp_and_net_names_on_userlayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_rpt_tp_refs_and_nets
        '
        Me.lbl_rpt_tp_refs_and_nets.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_rpt_tp_refs_and_nets.ForeColor = System.Drawing.Color.Black
        Me.lbl_rpt_tp_refs_and_nets.Location = New System.Drawing.Point(364, 310)
        Me.lbl_rpt_tp_refs_and_nets.Name = "lbl_rpt_tp_refs_and_nets"
        Me.lbl_rpt_tp_refs_and_nets.Size = New System.Drawing.Size(210, 18)
        Me.lbl_rpt_tp_refs_and_nets.TabIndex = 66
        Me.lbl_rpt_tp_refs_and_nets.Text = "Report TP Refs and Nets to Clipboard"
        Me.lbl_rpt_tp_refs_and_nets.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_rpt_tp_refs_and_nets
        '
        Me.cmd_rpt_tp_refs_and_nets.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_rpt_tp_refs_and_nets.Location = New System.Drawing.Point(338, 309)
        Me.cmd_rpt_tp_refs_and_nets.Name = "cmd_rpt_tp_refs_and_nets"
        Me.cmd_rpt_tp_refs_and_nets.Size = New System.Drawing.Size(20, 20)
        Me.cmd_rpt_tp_refs_and_nets.TabIndex = 65
        Me.cmd_rpt_tp_refs_and_nets.UseVisualStyleBackColor = True
        '
        'cmd_put_tp_and_net_names_on_userlayer
        '
        Me.cmd_put_tp_and_net_names_on_userlayer.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_put_tp_and_net_names_on_userlayer.Location = New System.Drawing.Point(100, 310)
        Me.cmd_put_tp_and_net_names_on_userlayer.Name = "cmd_put_tp_and_net_names_on_userlayer"
        Me.cmd_put_tp_and_net_names_on_userlayer.Size = New System.Drawing.Size(20, 20)
        Me.cmd_put_tp_and_net_names_on_userlayer.TabIndex = 67
        Me.cmd_put_tp_and_net_names_on_userlayer.UseVisualStyleBackColor = True
        '
        'chk_start_with_selected_refdes
        '
        Me.chk_start_with_selected_refdes.AutoSize = True
        Me.chk_start_with_selected_refdes.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_start_with_selected_refdes.Location = New System.Drawing.Point(5, 156)
        Me.chk_start_with_selected_refdes.Name = "chk_start_with_selected_refdes"
        Me.chk_start_with_selected_refdes.Size = New System.Drawing.Size(154, 17)
        Me.chk_start_with_selected_refdes.TabIndex = 64
        Me.chk_start_with_selected_refdes.Text = "Start with Selected Part"
        Me.chk_start_with_selected_refdes.UseVisualStyleBackColor = True
        '
        'lbl_delete_refs_with_hidden_blk_names
        '
        Me.lbl_delete_refs_with_hidden_blk_names.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_delete_refs_with_hidden_blk_names.ForeColor = System.Drawing.Color.Black
        Me.lbl_delete_refs_with_hidden_blk_names.Location = New System.Drawing.Point(364, 281)
        Me.lbl_delete_refs_with_hidden_blk_names.Name = "lbl_delete_refs_with_hidden_blk_names"
        Me.lbl_delete_refs_with_hidden_blk_names.Size = New System.Drawing.Size(261, 18)
        Me.lbl_delete_refs_with_hidden_blk_names.TabIndex = 63
        Me.lbl_delete_refs_with_hidden_blk_names.Text = "Delete Refs with Block Names (Last Chance)"
        Me.lbl_delete_refs_with_hidden_blk_names.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_delete_refs_with_hidden_blk_names
        '
        Me.cmd_delete_refs_with_hidden_blk_names.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_delete_refs_with_hidden_blk_names.Location = New System.Drawing.Point(338, 280)
        Me.cmd_delete_refs_with_hidden_blk_names.Name = "cmd_delete_refs_with_hidden_blk_names"
        Me.cmd_delete_refs_with_hidden_blk_names.Size = New System.Drawing.Size(20, 20)
        Me.cmd_delete_refs_with_hidden_blk_names.TabIndex = 62
        Me.cmd_delete_refs_with_hidden_blk_names.UseVisualStyleBackColor = True
        '
        'chk_silk_hide_managed_block_names
        '
        Me.chk_silk_hide_managed_block_names.AutoSize = True
        Me.chk_silk_hide_managed_block_names.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_silk_hide_managed_block_names.Location = New System.Drawing.Point(100, 284)
        Me.chk_silk_hide_managed_block_names.Name = "chk_silk_hide_managed_block_names"
        Me.chk_silk_hide_managed_block_names.Size = New System.Drawing.Size(232, 17)
        Me.chk_silk_hide_managed_block_names.TabIndex = 61
        Me.chk_silk_hide_managed_block_names.Text = "DISPLAY BLOCK NAMES FOR PARTS PLACED. EX: R1"
        Me.chk_silk_hide_managed_block_names.UseVisualStyleBackColor = True
        '
        'lbl_stroke_width_factor_2
        '
        Me.lbl_stroke_width_factor_2.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_stroke_width_factor_2.ForeColor = System.Drawing.Color.Black
        Me.lbl_stroke_width_factor_2.Location = New System.Drawing.Point(331, 106)
        Me.lbl_stroke_width_factor_2.Name = "lbl_stroke_width_factor_2"
        Me.lbl_stroke_width_factor_2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbl_stroke_width_factor_2.Size = New System.Drawing.Size(128, 17)
        Me.lbl_stroke_width_factor_2.TabIndex = 60
        Me.lbl_stroke_width_factor_2.Text = "Stroke Width Factor"
        Me.lbl_stroke_width_factor_2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me._captionLabel2.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel2.ForeColor = System.Drawing.Color.Black
        Me._captionLabel2.Location = New System.Drawing.Point(360, 20)
        Me._captionLabel2.Name = "Label23"
        Me._captionLabel2.Size = New System.Drawing.Size(98, 30)
        Me._captionLabel2.TabIndex = 50
        Me._captionLabel2.Text = "Make the Stroke Width this many times wider"
        Me._captionLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl_stroke_factor
        '
        Me.lbl_stroke_factor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_stroke_factor.ForeColor = System.Drawing.Color.Black
        Me.lbl_stroke_factor.Location = New System.Drawing.Point(502, 107)
        Me.lbl_stroke_factor.Name = "lbl_stroke_factor"
        Me.lbl_stroke_factor.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbl_stroke_factor.Size = New System.Drawing.Size(103, 17)
        Me.lbl_stroke_factor.TabIndex = 59
        Me.lbl_stroke_factor.Text = "Stroke Factor"
        Me.lbl_stroke_factor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me._captionLabel1.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel1.ForeColor = System.Drawing.Color.Black
        Me._captionLabel1.Location = New System.Drawing.Point(503, 26)
        Me._captionLabel1.Name = "Label16"
        Me._captionLabel1.Size = New System.Drawing.Size(92, 17)
        Me._captionLabel1.TabIndex = 51
        Me._captionLabel1.Text = "Stroke Width"
        Me._captionLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_silklfactor
        '
        Me.txt_silklfactor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_silklfactor.Location = New System.Drawing.Point(461, 26)
        Me.txt_silklfactor.Name = "txt_silklfactor"
        Me.txt_silklfactor.Size = New System.Drawing.Size(40, 20)
        Me.txt_silklfactor.TabIndex = 47
        Me.txt_silklfactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt_stroke_factor
        '
        Me.txt_stroke_factor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_stroke_factor.Location = New System.Drawing.Point(461, 105)
        Me.txt_stroke_factor.Name = "txt_stroke_factor"
        Me.txt_stroke_factor.Size = New System.Drawing.Size(40, 20)
        Me.txt_stroke_factor.TabIndex = 50
        Me.txt_stroke_factor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmd_stop_silk
        '
        Me.cmd_stop_silk.BackColor = System.Drawing.Color.DarkRed
        Me.cmd_stop_silk.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_stop_silk.ForeColor = System.Drawing.Color.White
        Me.cmd_stop_silk.Location = New System.Drawing.Point(450, 170)
        Me.cmd_stop_silk.Name = "cmd_stop_silk"
        Me.cmd_stop_silk.Size = New System.Drawing.Size(65, 30)
        Me.cmd_stop_silk.TabIndex = 46
        Me.cmd_stop_silk.Text = "STOP"
        Me.cmd_stop_silk.UseVisualStyleBackColor = False
        '
        'Label15
        '
        Me._captionLabel5.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel5.ForeColor = System.Drawing.Color.Black
        Me._captionLabel5.Location = New System.Drawing.Point(503, 80)
        Me._captionLabel5.Name = "Label15"
        Me._captionLabel5.Size = New System.Drawing.Size(142, 18)
        Me._captionLabel5.TabIndex = 56
        Me._captionLabel5.Text = "Text Height Factor"
        Me._captionLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_interactive_silk
        '
        Me.cmd_interactive_silk.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_interactive_silk.Location = New System.Drawing.Point(527, 188)
        Me.cmd_interactive_silk.Name = "cmd_interactive_silk"
        Me.cmd_interactive_silk.Size = New System.Drawing.Size(128, 28)
        Me.cmd_interactive_silk.TabIndex = 45
        Me.cmd_interactive_silk.Text = "INTERACTIVE MODE"
        Me.cmd_interactive_silk.UseVisualStyleBackColor = True
        '
        'chk_move_check_all
        '
        Me.chk_move_check_all.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_move_check_all.Location = New System.Drawing.Point(161, 170)
        Me.chk_move_check_all.Name = "chk_move_check_all"
        Me.chk_move_check_all.Size = New System.Drawing.Size(75, 15)
        Me.chk_move_check_all.TabIndex = 32
        Me.chk_move_check_all.Text = "Check All"
        Me.chk_move_check_all.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me._captionLabel4.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel4.ForeColor = System.Drawing.Color.Black
        Me._captionLabel4.Location = New System.Drawing.Point(503, 55)
        Me._captionLabel4.Name = "Label30"
        Me._captionLabel4.Size = New System.Drawing.Size(142, 18)
        Me._captionLabel4.TabIndex = 55
        Me._captionLabel4.Text = "Length Factor"
        Me._captionLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chklst_move
        '
        Me.chklst_move.AllowDrop = True
        Me.chklst_move.CheckOnClick = True
        Me.chklst_move.FormattingEnabled = True
        Me.chklst_move.Location = New System.Drawing.Point(161, 37)
        Me.chklst_move.Name = "chklst_move"
        Me.chklst_move.Size = New System.Drawing.Size(75, 130)
        Me.chklst_move.Sorted = True
        Me.chklst_move.TabIndex = 31
        '
        'Label28
        '
        Me._captionLabel11.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel11.ForeColor = System.Drawing.Color.Black
        Me._captionLabel11.Location = New System.Drawing.Point(161, 19)
        Me._captionLabel11.Name = "Label28"
        Me._captionLabel11.Size = New System.Drawing.Size(75, 15)
        Me._captionLabel11.TabIndex = 30
        Me._captionLabel11.Text = "Move"
        Me._captionLabel11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_silkplace_h_factor
        '
        Me.txt_silkplace_h_factor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_silkplace_h_factor.Location = New System.Drawing.Point(461, 78)
        Me.txt_silkplace_h_factor.Name = "txt_silkplace_h_factor"
        Me.txt_silkplace_h_factor.Size = New System.Drawing.Size(40, 20)
        Me.txt_silkplace_h_factor.TabIndex = 49
        Me.txt_silkplace_h_factor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me._captionLabel16.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel16.ForeColor = System.Drawing.Color.Black
        Me._captionLabel16.Location = New System.Drawing.Point(6, 71)
        Me._captionLabel16.Name = "Label20"
        Me._captionLabel16.Size = New System.Drawing.Size(60, 15)
        Me._captionLabel16.TabIndex = 28
        Me._captionLabel16.Text = "Text Height"
        Me._captionLabel16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me._captionLabel15.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel15.ForeColor = System.Drawing.Color.Black
        Me._captionLabel15.Location = New System.Drawing.Point(60, 50)
        Me._captionLabel15.Name = "Label17"
        Me._captionLabel15.Size = New System.Drawing.Size(95, 15)
        Me._captionLabel15.TabIndex = 27
        Me._captionLabel15.Text = "Value to Start with"
        Me._captionLabel15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_silkplace_l_factor
        '
        Me.txt_silkplace_l_factor.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_silkplace_l_factor.Location = New System.Drawing.Point(461, 52)
        Me.txt_silkplace_l_factor.Name = "txt_silkplace_l_factor"
        Me.txt_silkplace_l_factor.Size = New System.Drawing.Size(40, 20)
        Me.txt_silkplace_l_factor.TabIndex = 48
        Me.txt_silkplace_l_factor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me._captionLabel14.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel14.ForeColor = System.Drawing.Color.Black
        Me._captionLabel14.Location = New System.Drawing.Point(60, 25)
        Me._captionLabel14.Name = "Label8"
        Me._captionLabel14.Size = New System.Drawing.Size(95, 15)
        Me._captionLabel14.TabIndex = 26
        Me._captionLabel14.Text = "Font Size"
        Me._captionLabel14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lst_silk_fonts
        '
        Me.lst_silk_fonts.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_silk_fonts.FormattingEnabled = True
        Me.lst_silk_fonts.Location = New System.Drawing.Point(6, 88)
        Me.lst_silk_fonts.Name = "lst_silk_fonts"
        Me.lst_silk_fonts.Size = New System.Drawing.Size(152, 21)
        Me.lst_silk_fonts.TabIndex = 25
        '
        'Label29
        '
        Me._captionLabel3.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel3.ForeColor = System.Drawing.Color.Black
        Me._captionLabel3.Location = New System.Drawing.Point(342, 62)
        Me._captionLabel3.Name = "Label29"
        Me._captionLabel3.Size = New System.Drawing.Size(116, 27)
        Me._captionLabel3.TabIndex = 49
        Me._captionLabel3.Text = "Multiplied by this Number:"
        Me._captionLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.MinSilkRefdesHeightBox.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinSilkRefdesHeightBox.Location = New System.Drawing.Point(6, 48)
        Me.MinSilkRefdesHeightBox.Name = "Label4"
        Me.MinSilkRefdesHeightBox.Size = New System.Drawing.Size(50, 20)
        Me.MinSilkRefdesHeightBox.TabIndex = 24
        Me.MinSilkRefdesHeightBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt_silk_refdes_ht_start
        '
        Me.txt_silk_refdes_ht_start.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_silk_refdes_ht_start.Location = New System.Drawing.Point(6, 22)
        Me.txt_silk_refdes_ht_start.Name = "txt_silk_refdes_ht_start"
        Me.txt_silk_refdes_ht_start.Size = New System.Drawing.Size(50, 20)
        Me.txt_silk_refdes_ht_start.TabIndex = 23
        Me.txt_silk_refdes_ht_start.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmd_setup_layers_for_silk
        '
        Me.cmd_setup_layers_for_silk.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmd_setup_layers_for_silk.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_setup_layers_for_silk.ForeColor = System.Drawing.Color.Black
        Me.cmd_setup_layers_for_silk.Location = New System.Drawing.Point(9, 266)
        Me.cmd_setup_layers_for_silk.Name = "cmd_setup_layers_for_silk"
        Me.cmd_setup_layers_for_silk.Size = New System.Drawing.Size(80, 35)
        Me.cmd_setup_layers_for_silk.TabIndex = 22
        Me.cmd_setup_layers_for_silk.Text = "Act With Silks"
        Me.cmd_setup_layers_for_silk.UseVisualStyleBackColor = False
        '
        'rb_silk_selected_refdes
        '
        Me.rb_silk_selected_refdes.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_silk_selected_refdes.ForeColor = System.Drawing.Color.Black
        Me.rb_silk_selected_refdes.Location = New System.Drawing.Point(6, 133)
        Me.rb_silk_selected_refdes.Name = "rb_silk_selected_refdes"
        Me.rb_silk_selected_refdes.Size = New System.Drawing.Size(133, 24)
        Me.rb_silk_selected_refdes.TabIndex = 21
        Me.rb_silk_selected_refdes.TabStop = True
        Me.rb_silk_selected_refdes.Text = "Use Selected as Parts"
        Me.rb_silk_selected_refdes.UseVisualStyleBackColor = True
        '
        'rb_silk_all_refdes
        '
        Me.rb_silk_all_refdes.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_silk_all_refdes.ForeColor = System.Drawing.Color.Black
        Me.rb_silk_all_refdes.Location = New System.Drawing.Point(6, 115)
        Me.rb_silk_all_refdes.Name = "rb_silk_all_refdes"
        Me.rb_silk_all_refdes.Size = New System.Drawing.Size(104, 24)
        Me.rb_silk_all_refdes.TabIndex = 20
        Me.rb_silk_all_refdes.TabStop = True
        Me.rb_silk_all_refdes.Text = "Use All As Parts"
        Me.rb_silk_all_refdes.UseVisualStyleBackColor = True
        '
        'cmd_place_silk_refdes
        '
        Me.cmd_place_silk_refdes.BackColor = System.Drawing.SystemColors.Control
        Me.cmd_place_silk_refdes.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_place_silk_refdes.ForeColor = System.Drawing.Color.DarkGreen
        Me.cmd_place_silk_refdes.Location = New System.Drawing.Point(527, 158)
        Me.cmd_place_silk_refdes.Name = "cmd_place_silk_refdes"
        Me.cmd_place_silk_refdes.Size = New System.Drawing.Size(128, 28)
        Me.cmd_place_silk_refdes.TabIndex = 19
        Me.cmd_place_silk_refdes.Text = "PUT THEM IN"
        Me.cmd_place_silk_refdes.UseVisualStyleBackColor = False
        '
        'Label21
        '
        Me._captionLabel12.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel12.ForeColor = System.Drawing.Color.Black
        Me._captionLabel12.Location = New System.Drawing.Point(345, 26)
        Me._captionLabel12.Name = "Label21"
        Me._captionLabel12.Size = New System.Drawing.Size(107, 18)
        Me._captionLabel12.TabIndex = 37
        Me._captionLabel12.Text = "(Value Expected)"
        Me._captionLabel12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me._captionLabel13.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._captionLabel13.ForeColor = System.Drawing.Color.Black
        Me._captionLabel13.Location = New System.Drawing.Point(66, 27)
        Me._captionLabel13.Name = "Label18"
        Me._captionLabel13.Size = New System.Drawing.Size(107, 17)
        Me._captionLabel13.TabIndex = 36
        Me._captionLabel13.Text = "(Value Measured)"
        Me._captionLabel13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.DistPastPartEdgeBox.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DistPastPartEdgeBox.Location = New System.Drawing.Point(291, 24)
        Me.DistPastPartEdgeBox.Name = "Label14"
        Me.DistPastPartEdgeBox.Size = New System.Drawing.Size(50, 20)
        Me.DistPastPartEdgeBox.TabIndex = 35
        Me.DistPastPartEdgeBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.MaxCrossDistBox.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxCrossDistBox.Location = New System.Drawing.Point(12, 24)
        Me.MaxCrossDistBox.Name = "Label7"
        Me.MaxCrossDistBox.Size = New System.Drawing.Size(50, 20)
        Me.MaxCrossDistBox.TabIndex = 34
        Me.MaxCrossDistBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'bx_cross_dist
        '
        Me.bx_cross_dist.BackgroundImage = CType(resources.GetObject("bx_cross_dist.BackgroundImage"), System.Drawing.Image)
        Me.bx_cross_dist.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bx_cross_dist.Location = New System.Drawing.Point(180, 12)
        Me.bx_cross_dist.Name = "bx_cross_dist"
        Me.bx_cross_dist.Size = New System.Drawing.Size(80, 36)
        Me.bx_cross_dist.TabIndex = 38
        Me.bx_cross_dist.TabStop = False
        '
        'bx_dist_past_part
        '
        Me.bx_dist_past_part.BackgroundImage = CType(resources.GetObject("bx_dist_past_part.BackgroundImage"), System.Drawing.Image)
        Me.bx_dist_past_part.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bx_dist_past_part.Location = New System.Drawing.Point(459, 16)
        Me.bx_dist_past_part.Name = "bx_dist_past_part"
        Me.bx_dist_past_part.Size = New System.Drawing.Size(80, 36)
        Me.bx_dist_past_part.TabIndex = 39
        Me.bx_dist_past_part.TabStop = False
        '
        'cmd_mark_as_fixed
        '
        Me.cmd_mark_as_fixed.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_mark_as_fixed.Location = New System.Drawing.Point(854, 484)
        Me.cmd_mark_as_fixed.Name = "cmd_mark_as_fixed"
        Me.cmd_mark_as_fixed.Size = New System.Drawing.Size(20, 20)
        Me.cmd_mark_as_fixed.TabIndex = 46
        Me.cmd_mark_as_fixed.UseVisualStyleBackColor = True
        '
        'lbl_mark_as_fixed
        '
        Me.lbl_mark_as_fixed.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_mark_as_fixed.ForeColor = System.Drawing.Color.Black
        Me.lbl_mark_as_fixed.Location = New System.Drawing.Point(880, 485)
        Me.lbl_mark_as_fixed.Name = "lbl_mark_as_fixed"
        Me.lbl_mark_as_fixed.Size = New System.Drawing.Size(164, 18)
        Me.lbl_mark_as_fixed.TabIndex = 57
        Me.lbl_mark_as_fixed.Text = "Mark As Fixed"
        Me.lbl_mark_as_fixed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_load_error_list
        '
        Me.lbl_load_error_list.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_load_error_list.ForeColor = System.Drawing.Color.Black
        Me.lbl_load_error_list.Location = New System.Drawing.Point(880, 532)
        Me.lbl_load_error_list.Name = "lbl_load_error_list"
        Me.lbl_load_error_list.Size = New System.Drawing.Size(82, 18)
        Me.lbl_load_error_list.TabIndex = 59
        Me.lbl_load_error_list.Text = "Load List"
        Me.lbl_load_error_list.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_load_error_list
        '
        Me.cmd_load_error_list.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_load_error_list.Location = New System.Drawing.Point(854, 531)
        Me.cmd_load_error_list.Name = "cmd_load_error_list"
        Me.cmd_load_error_list.Size = New System.Drawing.Size(20, 20)
        Me.cmd_load_error_list.TabIndex = 58
        Me.cmd_load_error_list.UseVisualStyleBackColor = True
        '
        'lbl_save_error_list
        '
        Me.lbl_save_error_list.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_save_error_list.ForeColor = System.Drawing.Color.Black
        Me.lbl_save_error_list.Location = New System.Drawing.Point(880, 509)
        Me.lbl_save_error_list.Name = "lbl_save_error_list"
        Me.lbl_save_error_list.Size = New System.Drawing.Size(82, 18)
        Me.lbl_save_error_list.TabIndex = 61
        Me.lbl_save_error_list.Text = "Save List"
        Me.lbl_save_error_list.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_save_error_list
        '
        Me.cmd_save_error_list.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_save_error_list.Location = New System.Drawing.Point(854, 508)
        Me.cmd_save_error_list.Name = "cmd_save_error_list"
        Me.cmd_save_error_list.Size = New System.Drawing.Size(20, 20)
        Me.cmd_save_error_list.TabIndex = 60
        Me.cmd_save_error_list.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(851, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(164, 18)
        Me.Label6.TabIndex = 62
        Me.Label6.Text = "Objects Needing Repair"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(851, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(164, 18)
        Me.Label10.TabIndex = 63
        Me.Label10.Text = "Part Refdes Text "
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk_keep_on_top
        '
        Me.chk_keep_on_top.AutoSize = True
        Me.chk_keep_on_top.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_keep_on_top.Location = New System.Drawing.Point(12, 1)
        Me.chk_keep_on_top.Name = "chk_keep_on_top"
        Me.chk_keep_on_top.Size = New System.Drawing.Size(90, 17)
        Me.chk_keep_on_top.TabIndex = 65
        Me.chk_keep_on_top.Text = "Keep On Top"
        Me.chk_keep_on_top.UseVisualStyleBackColor = True
        '
        'lbl_try_placing_selected_part
        '
        Me.lbl_try_placing_selected_part.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_try_placing_selected_part.ForeColor = System.Drawing.Color.Black
        Me.lbl_try_placing_selected_part.Location = New System.Drawing.Point(880, 556)
        Me.lbl_try_placing_selected_part.Name = "lbl_try_placing_selected_part"
        Me.lbl_try_placing_selected_part.Size = New System.Drawing.Size(169, 18)
        Me.lbl_try_placing_selected_part.TabIndex = 68
        Me.lbl_try_placing_selected_part.Text = "Try Placing Selected Part"
        Me.lbl_try_placing_selected_part.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmd_try_placing_selected_part
        '
        Me.cmd_try_placing_selected_part.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_try_placing_selected_part.Location = New System.Drawing.Point(854, 555)
        Me.cmd_try_placing_selected_part.Name = "cmd_try_placing_selected_part"
        Me.cmd_try_placing_selected_part.Size = New System.Drawing.Size(20, 20)
        Me.cmd_try_placing_selected_part.TabIndex = 67
        Me.cmd_try_placing_selected_part.UseVisualStyleBackColor = True
        '
        'lst_need_to_fix
        '
        Me.lst_need_to_fix.FullRowSelect = True
        Me.lst_need_to_fix.GridLines = True
        Me.lst_need_to_fix.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lst_need_to_fix.HideSelection = False
        Me.lst_need_to_fix.Location = New System.Drawing.Point(854, 49)
        Me.lst_need_to_fix.MultiSelect = False
        Me.lst_need_to_fix.Name = "lst_need_to_fix"
        Me.lst_need_to_fix.Size = New System.Drawing.Size(190, 433)
        Me.lst_need_to_fix.TabIndex = 69
        Me.lst_need_to_fix.UseCompatibleStateImageBehavior = False
        Me.lst_need_to_fix.View = System.Windows.Forms.View.Details
        '
        'cmd_select_comps_from_designators
        '
        Me.cmd_select_comps_from_designators.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_select_comps_from_designators.Location = New System.Drawing.Point(665, 248)
        Me.cmd_select_comps_from_designators.Name = "cmd_select_comps_from_designators"
        Me.cmd_select_comps_from_designators.Size = New System.Drawing.Size(30, 26)
        Me.cmd_select_comps_from_designators.TabIndex = 70
        Me.cmd_select_comps_from_designators.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(701, 247)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(133, 31)
        Me.TextBox1.TabIndex = 71
        Me.TextBox1.Text = "Selects components in the error box for editing"
        '
        'Main_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1052, 650)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.cmd_select_comps_from_designators)
        Me.Controls.Add(Me.lst_need_to_fix)
        Me.Controls.Add(Me.lbl_try_placing_selected_part)
        Me.Controls.Add(Me.cmd_try_placing_selected_part)
        Me.Controls.Add(Me.chk_keep_on_top)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lbl_save_error_list)
        Me.Controls.Add(Me.cmd_save_error_list)
        Me.Controls.Add(Me.lbl_load_error_list)
        Me.Controls.Add(Me.cmd_load_error_list)
        Me.Controls.Add(Me.lbl_mark_as_fixed)
        Me.Controls.Add(Me.cmd_mark_as_fixed)
        Me.Controls.Add(Me.bx_dist_past_part)
        Me.Controls.Add(Me.bx_cross_dist)
        Me.Controls.Add(Me._captionLabel12)
        Me.Controls.Add(Me._captionLabel13)
        Me.Controls.Add(Me.DistPastPartEdgeBox)
        Me.Controls.Add(Me.MaxCrossDistBox)
        Me.Controls.Add(Me.grp_silk_refdes)
        Me.Controls.Add(Me.grp_place_assy_refdes)
        Me.Controls.Add(Me.pb_status)
        Me.Controls.Add(Me._statusLabel)
        Me.Controls.Add(Me.cmd_quit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Main_Form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Place Designator Strings"
        Me.grp_place_assy_refdes.ResumeLayout(false)
        Me.grp_place_assy_refdes.PerformLayout
        Me.grp_silk_refdes.ResumeLayout(false)
        Me.grp_silk_refdes.PerformLayout
        CType(Me.ctrl_scan_steps,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.bx_cross_dist,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.bx_dist_past_part,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
End Class
End Namespace
