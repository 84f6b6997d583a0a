Namespace RF_and_Power_Pin_Exit_Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main_Form
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main_Form))
        Me.dlg_save = New System.Windows.Forms.SaveFileDialog()
        Me.dlg_open = New System.Windows.Forms.OpenFileDialog()
        Me.dlg_folder = New System.Windows.Forms.FolderBrowserDialog()
        Me.rb_set_angle_mode_0 = New System.Windows.Forms.RadioButton()
        Me.rb_set_distance_mode_1 = New System.Windows.Forms.RadioButton()
        Me.lbl_choose_mode = New System.Windows.Forms.Label()
        Me.lbl_set_angle = New System.Windows.Forms.Label()
        Me.lbl_set_distance = New System.Windows.Forms.Label()
        Me.lbl_apply_setting = New System.Windows.Forms.Label()
        Me.cmd_apply_setting = New System.Windows.Forms.Button()
        Me.txt_set_angle = New System.Windows.Forms.TextBox()
        Me.txt_set_distance = New System.Windows.Forms.TextBox()
        Me.txt_extension = New System.Windows.Forms.TextBox()
        Me.lbl_extension = New System.Windows.Forms.Label()
        Me.grp_add_bend = New System.Windows.Forms.GroupBox()
        Me.txt_base_extension = New System.Windows.Forms.TextBox()
        Me.lbl_base_extension = New System.Windows.Forms.Label()
        Me.txt_bend_radius = New System.Windows.Forms.TextBox()
        Me.lbl_bend_radius = New System.Windows.Forms.Label()
        Me.txt_bend_angle = New System.Windows.Forms.TextBox()
        Me.lbl_bend_angle = New System.Windows.Forms.Label()
        Me.rb_right = New System.Windows.Forms.RadioButton()
        Me.rb_left = New System.Windows.Forms.RadioButton()
        Me.chk_add_bend = New System.Windows.Forms.CheckBox()
        Me.chk_width_override = New System.Windows.Forms.CheckBox()
        Me.txt_width_override = New System.Windows.Forms.TextBox()
        Me.lbl_width_override = New System.Windows.Forms.Label()
        Me.chk_side_exit = New System.Windows.Forms.CheckBox()
        Me.grp_side_exit = New System.Windows.Forms.GroupBox()
        Me.rb_side_exit_right = New System.Windows.Forms.RadioButton()
        Me.rb_side_exit_left = New System.Windows.Forms.RadioButton()
        Me.cmd_compute_radius = New System.Windows.Forms.Button()
        Me.lbl_compute_radius = New System.Windows.Forms.Label()
        Me.chk_draw_on_2nd_click = New System.Windows.Forms.CheckBox()
        Me.cmd_test = New System.Windows.Forms.Button()
        Me.lbl_test = New System.Windows.Forms.Label()
        Me.chk_add_end_cap = New System.Windows.Forms.CheckBox()
        Me.cmd_exit = New System.Windows.Forms.Button()
        Me.chk_keep_on_top = New System.Windows.Forms.CheckBox()
        Me.grp_add_bend.SuspendLayout()
        Me.grp_side_exit.SuspendLayout()
        Me.SuspendLayout()
        '
        'dlg_open
        '
        Me.dlg_open.RestoreDirectory = True
        '
        'rb_set_angle_mode_0
        '
        Me.rb_set_angle_mode_0.Location = New System.Drawing.Point(20, 35)
        Me.rb_set_angle_mode_0.Name = "rb_set_angle_mode_0"
        Me.rb_set_angle_mode_0.Size = New System.Drawing.Size(105, 20)
        Me.rb_set_angle_mode_0.TabIndex = 0
        Me.rb_set_angle_mode_0.TabStop = True
        Me.rb_set_angle_mode_0.Text = "Set Taper Angle"
        Me.rb_set_angle_mode_0.UseVisualStyleBackColor = True
        '
        'rb_set_distance_mode_1
        '
        Me.rb_set_distance_mode_1.Location = New System.Drawing.Point(20, 65)
        Me.rb_set_distance_mode_1.Name = "rb_set_distance_mode_1"
        Me.rb_set_distance_mode_1.Size = New System.Drawing.Size(90, 20)
        Me.rb_set_distance_mode_1.TabIndex = 1
        Me.rb_set_distance_mode_1.TabStop = True
        Me.rb_set_distance_mode_1.Text = "Set Distance"
        Me.rb_set_distance_mode_1.UseVisualStyleBackColor = True
        '
        'lbl_choose_mode
        '
        Me.lbl_choose_mode.Location = New System.Drawing.Point(10, 5)
        Me.lbl_choose_mode.Name = "lbl_choose_mode"
        Me.lbl_choose_mode.Size = New System.Drawing.Size(80, 20)
        Me.lbl_choose_mode.TabIndex = 2
        Me.lbl_choose_mode.Text = "Choose Mode:"
        Me.lbl_choose_mode.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lbl_set_angle
        '
        Me.lbl_set_angle.Location = New System.Drawing.Point(215, 35)
        Me.lbl_set_angle.Name = "lbl_set_angle"
        Me.lbl_set_angle.Size = New System.Drawing.Size(65, 20)
        Me.lbl_set_angle.TabIndex = 4
        Me.lbl_set_angle.Text = "Angle (deg)"
        Me.lbl_set_angle.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lbl_set_distance
        '
        Me.lbl_set_distance.Location = New System.Drawing.Point(215, 65)
        Me.lbl_set_distance.Name = "lbl_set_distance"
        Me.lbl_set_distance.Size = New System.Drawing.Size(80, 20)
        Me.lbl_set_distance.TabIndex = 6
        Me.lbl_set_distance.Text = "Distance (mm)"
        Me.lbl_set_distance.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lbl_apply_setting
        '
        Me.lbl_apply_setting.Location = New System.Drawing.Point(70, 359)
        Me.lbl_apply_setting.Name = "lbl_apply_setting"
        Me.lbl_apply_setting.Size = New System.Drawing.Size(95, 20)
        Me.lbl_apply_setting.TabIndex = 7
        Me.lbl_apply_setting.Text = "Apply Settings"
        Me.lbl_apply_setting.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cmd_apply_setting
        '
        Me.cmd_apply_setting.Location = New System.Drawing.Point(15, 359)
        Me.cmd_apply_setting.Name = "cmd_apply_setting"
        Me.cmd_apply_setting.Size = New System.Drawing.Size(50, 25)
        Me.cmd_apply_setting.TabIndex = 8
        Me.cmd_apply_setting.UseVisualStyleBackColor = True
        '
        'txt_set_angle
        '
        Me.txt_set_angle.Location = New System.Drawing.Point(135, 35)
        Me.txt_set_angle.Name = "txt_set_angle"
        Me.txt_set_angle.Size = New System.Drawing.Size(80, 20)
        Me.txt_set_angle.TabIndex = 9
        '
        'txt_set_distance
        '
        Me.txt_set_distance.Location = New System.Drawing.Point(135, 65)
        Me.txt_set_distance.Name = "txt_set_distance"
        Me.txt_set_distance.Size = New System.Drawing.Size(80, 20)
        Me.txt_set_distance.TabIndex = 10
        '
        'txt_extension
        '
        Me.txt_extension.Location = New System.Drawing.Point(25, 100)
        Me.txt_extension.Name = "txt_extension"
        Me.txt_extension.Size = New System.Drawing.Size(80, 20)
        Me.txt_extension.TabIndex = 12
        '
        'lbl_extension
        '
        Me.lbl_extension.Location = New System.Drawing.Point(110, 100)
        Me.lbl_extension.Name = "lbl_extension"
        Me.lbl_extension.Size = New System.Drawing.Size(185, 20)
        Me.lbl_extension.TabIndex = 11
        Me.lbl_extension.Text = "Extension  (Fraction of trace width)"
        Me.lbl_extension.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'grp_add_bend
        '
        Me.grp_add_bend.Controls.Add(Me.txt_base_extension)
        Me.grp_add_bend.Controls.Add(Me.lbl_base_extension)
        Me.grp_add_bend.Controls.Add(Me.txt_bend_radius)
        Me.grp_add_bend.Controls.Add(Me.lbl_bend_radius)
        Me.grp_add_bend.Controls.Add(Me.txt_bend_angle)
        Me.grp_add_bend.Controls.Add(Me.lbl_bend_angle)
        Me.grp_add_bend.Controls.Add(Me.rb_right)
        Me.grp_add_bend.Controls.Add(Me.rb_left)
        Me.grp_add_bend.Location = New System.Drawing.Point(15, 180)
        Me.grp_add_bend.Name = "grp_add_bend"
        Me.grp_add_bend.Size = New System.Drawing.Size(275, 124)
        Me.grp_add_bend.TabIndex = 13
        Me.grp_add_bend.TabStop = False
        Me.grp_add_bend.Text = "Bend Parameters"
        '
        'txt_base_extension
        '
        Me.txt_base_extension.Location = New System.Drawing.Point(110, 89)
        Me.txt_base_extension.Name = "txt_base_extension"
        Me.txt_base_extension.Size = New System.Drawing.Size(80, 20)
        Me.txt_base_extension.TabIndex = 15
        '
        'lbl_base_extension
        '
        Me.lbl_base_extension.Location = New System.Drawing.Point(190, 87)
        Me.lbl_base_extension.Name = "lbl_base_extension"
        Me.lbl_base_extension.Size = New System.Drawing.Size(80, 20)
        Me.lbl_base_extension.TabIndex = 14
        Me.lbl_base_extension.Text = "Base Extension"
        Me.lbl_base_extension.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txt_bend_radius
        '
        Me.txt_bend_radius.Location = New System.Drawing.Point(110, 55)
        Me.txt_bend_radius.Name = "txt_bend_radius"
        Me.txt_bend_radius.Size = New System.Drawing.Size(80, 20)
        Me.txt_bend_radius.TabIndex = 13
        '
        'lbl_bend_radius
        '
        Me.lbl_bend_radius.Location = New System.Drawing.Point(190, 53)
        Me.lbl_bend_radius.Name = "lbl_bend_radius"
        Me.lbl_bend_radius.Size = New System.Drawing.Size(80, 20)
        Me.lbl_bend_radius.TabIndex = 12
        Me.lbl_bend_radius.Text = "Bend Radius"
        Me.lbl_bend_radius.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txt_bend_angle
        '
        Me.txt_bend_angle.Location = New System.Drawing.Point(110, 25)
        Me.txt_bend_angle.Name = "txt_bend_angle"
        Me.txt_bend_angle.Size = New System.Drawing.Size(80, 20)
        Me.txt_bend_angle.TabIndex = 11
        '
        'lbl_bend_angle
        '
        Me.lbl_bend_angle.Location = New System.Drawing.Point(190, 23)
        Me.lbl_bend_angle.Name = "lbl_bend_angle"
        Me.lbl_bend_angle.Size = New System.Drawing.Size(65, 20)
        Me.lbl_bend_angle.TabIndex = 10
        Me.lbl_bend_angle.Text = "Bend Angle"
        Me.lbl_bend_angle.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'rb_right
        '
        Me.rb_right.Location = New System.Drawing.Point(15, 55)
        Me.rb_right.Name = "rb_right"
        Me.rb_right.Size = New System.Drawing.Size(60, 20)
        Me.rb_right.TabIndex = 3
        Me.rb_right.TabStop = True
        Me.rb_right.Text = "Right"
        Me.rb_right.UseVisualStyleBackColor = True
        '
        'rb_left
        '
        Me.rb_left.Location = New System.Drawing.Point(15, 25)
        Me.rb_left.Name = "rb_left"
        Me.rb_left.Size = New System.Drawing.Size(50, 20)
        Me.rb_left.TabIndex = 2
        Me.rb_left.TabStop = True
        Me.rb_left.Text = "Left"
        Me.rb_left.UseVisualStyleBackColor = True
        '
        'chk_add_bend
        '
        Me.chk_add_bend.Location = New System.Drawing.Point(20, 155)
        Me.chk_add_bend.Name = "chk_add_bend"
        Me.chk_add_bend.Size = New System.Drawing.Size(80, 20)
        Me.chk_add_bend.TabIndex = 14
        Me.chk_add_bend.Text = "Add Bend"
        Me.chk_add_bend.UseVisualStyleBackColor = True
        '
        'chk_width_override
        '
        Me.chk_width_override.Location = New System.Drawing.Point(20, 322)
        Me.chk_width_override.Name = "chk_width_override"
        Me.chk_width_override.Size = New System.Drawing.Size(105, 20)
        Me.chk_width_override.TabIndex = 15
        Me.chk_width_override.Text = "Width Override"
        Me.chk_width_override.UseVisualStyleBackColor = True
        '
        'txt_width_override
        '
        Me.txt_width_override.Location = New System.Drawing.Point(125, 322)
        Me.txt_width_override.Name = "txt_width_override"
        Me.txt_width_override.Size = New System.Drawing.Size(53, 20)
        Me.txt_width_override.TabIndex = 17
        '
        'lbl_width_override
        '
        Me.lbl_width_override.Location = New System.Drawing.Point(177, 319)
        Me.lbl_width_override.Name = "lbl_width_override"
        Me.lbl_width_override.Size = New System.Drawing.Size(80, 20)
        Me.lbl_width_override.TabIndex = 16
        Me.lbl_width_override.Text = "Trace Width"
        Me.lbl_width_override.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chk_side_exit
        '
        Me.chk_side_exit.Location = New System.Drawing.Point(319, 155)
        Me.chk_side_exit.Name = "chk_side_exit"
        Me.chk_side_exit.Size = New System.Drawing.Size(80, 20)
        Me.chk_side_exit.TabIndex = 19
        Me.chk_side_exit.Text = "Side Exit"
        Me.chk_side_exit.UseVisualStyleBackColor = True
        '
        'grp_side_exit
        '
        Me.grp_side_exit.Controls.Add(Me.rb_side_exit_right)
        Me.grp_side_exit.Controls.Add(Me.rb_side_exit_left)
        Me.grp_side_exit.Location = New System.Drawing.Point(314, 180)
        Me.grp_side_exit.Name = "grp_side_exit"
        Me.grp_side_exit.Size = New System.Drawing.Size(125, 90)
        Me.grp_side_exit.TabIndex = 18
        Me.grp_side_exit.TabStop = False
        Me.grp_side_exit.Text = "Which Side?"
        '
        'rb_side_exit_right
        '
        Me.rb_side_exit_right.Location = New System.Drawing.Point(15, 55)
        Me.rb_side_exit_right.Name = "rb_side_exit_right"
        Me.rb_side_exit_right.Size = New System.Drawing.Size(60, 20)
        Me.rb_side_exit_right.TabIndex = 3
        Me.rb_side_exit_right.TabStop = True
        Me.rb_side_exit_right.Text = "Right"
        Me.rb_side_exit_right.UseVisualStyleBackColor = True
        '
        'rb_side_exit_left
        '
        Me.rb_side_exit_left.Location = New System.Drawing.Point(15, 25)
        Me.rb_side_exit_left.Name = "rb_side_exit_left"
        Me.rb_side_exit_left.Size = New System.Drawing.Size(50, 20)
        Me.rb_side_exit_left.TabIndex = 2
        Me.rb_side_exit_left.TabStop = True
        Me.rb_side_exit_left.Text = "Left"
        Me.rb_side_exit_left.UseVisualStyleBackColor = True
        '
        'cmd_compute_radius
        '
        Me.cmd_compute_radius.Location = New System.Drawing.Point(265, 359)
        Me.cmd_compute_radius.Name = "cmd_compute_radius"
        Me.cmd_compute_radius.Size = New System.Drawing.Size(53, 25)
        Me.cmd_compute_radius.TabIndex = 21
        Me.cmd_compute_radius.UseVisualStyleBackColor = True
        '
        'lbl_compute_radius
        '
        Me.lbl_compute_radius.Location = New System.Drawing.Point(326, 359)
        Me.lbl_compute_radius.Name = "lbl_compute_radius"
        Me.lbl_compute_radius.Size = New System.Drawing.Size(135, 20)
        Me.lbl_compute_radius.TabIndex = 20
        Me.lbl_compute_radius.Text = "Create Shape Interactively"
        Me.lbl_compute_radius.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chk_draw_on_2nd_click
        '
        Me.chk_draw_on_2nd_click.Location = New System.Drawing.Point(300, 333)
        Me.chk_draw_on_2nd_click.Name = "chk_draw_on_2nd_click"
        Me.chk_draw_on_2nd_click.Size = New System.Drawing.Size(154, 20)
        Me.chk_draw_on_2nd_click.TabIndex = 22
        Me.chk_draw_on_2nd_click.Text = "Draw Shape on 2nd click"
        Me.chk_draw_on_2nd_click.UseVisualStyleBackColor = True
        '
        'cmd_test
        '
        Me.cmd_test.Location = New System.Drawing.Point(314, 276)
        Me.cmd_test.Name = "cmd_test"
        Me.cmd_test.Size = New System.Drawing.Size(27, 25)
        Me.cmd_test.TabIndex = 25
        Me.cmd_test.UseVisualStyleBackColor = True
        Me.cmd_test.Visible = False
        '
        'lbl_test
        '
        Me.lbl_test.Location = New System.Drawing.Point(349, 276)
        Me.lbl_test.Name = "lbl_test"
        Me.lbl_test.Size = New System.Drawing.Size(53, 20)
        Me.lbl_test.TabIndex = 24
        Me.lbl_test.Text = "Test"
        Me.lbl_test.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.lbl_test.Visible = False
        '
        'chk_add_end_cap
        '
        Me.chk_add_end_cap.Location = New System.Drawing.Point(20, 129)
        Me.chk_add_end_cap.Name = "chk_add_end_cap"
        Me.chk_add_end_cap.Size = New System.Drawing.Size(166, 20)
        Me.chk_add_end_cap.TabIndex = 26
        Me.chk_add_end_cap.Text = "Add End Cap Circle to Shape"
        Me.chk_add_end_cap.UseVisualStyleBackColor = True
        '
        'cmd_exit
        '
        Me.cmd_exit.BackColor = System.Drawing.Color.DarkRed
        Me.cmd_exit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_exit.ForeColor = System.Drawing.Color.White
        Me.cmd_exit.Location = New System.Drawing.Point(393, 12)
        Me.cmd_exit.Name = "cmd_exit"
        Me.cmd_exit.Size = New System.Drawing.Size(61, 25)
        Me.cmd_exit.TabIndex = 27
        Me.cmd_exit.Text = "E X I T"
        Me.cmd_exit.UseVisualStyleBackColor = False
        '
        'chk_keep_on_top
        '
        Me.chk_keep_on_top.Location = New System.Drawing.Point(364, 38)
        Me.chk_keep_on_top.Name = "chk_keep_on_top"
        Me.chk_keep_on_top.Size = New System.Drawing.Size(97, 20)
        Me.chk_keep_on_top.TabIndex = 28
        Me.chk_keep_on_top.Text = "Keep on Top"
        Me.chk_keep_on_top.UseVisualStyleBackColor = True
        '
        'Main_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(466, 394)
        Me.Controls.Add(Me.chk_keep_on_top)
        Me.Controls.Add(Me.cmd_exit)
        Me.Controls.Add(Me.chk_add_end_cap)
        Me.Controls.Add(Me.cmd_test)
        Me.Controls.Add(Me.lbl_test)
        Me.Controls.Add(Me.chk_draw_on_2nd_click)
        Me.Controls.Add(Me.cmd_compute_radius)
        Me.Controls.Add(Me.lbl_compute_radius)
        Me.Controls.Add(Me.chk_side_exit)
        Me.Controls.Add(Me.grp_side_exit)
        Me.Controls.Add(Me.txt_width_override)
        Me.Controls.Add(Me.lbl_width_override)
        Me.Controls.Add(Me.chk_width_override)
        Me.Controls.Add(Me.chk_add_bend)
        Me.Controls.Add(Me.grp_add_bend)
        Me.Controls.Add(Me.txt_extension)
        Me.Controls.Add(Me.lbl_extension)
        Me.Controls.Add(Me.txt_set_distance)
        Me.Controls.Add(Me.txt_set_angle)
        Me.Controls.Add(Me.cmd_apply_setting)
        Me.Controls.Add(Me.lbl_apply_setting)
        Me.Controls.Add(Me.lbl_set_distance)
        Me.Controls.Add(Me.lbl_set_angle)
        Me.Controls.Add(Me.lbl_choose_mode)
        Me.Controls.Add(Me.rb_set_distance_mode_1)
        Me.Controls.Add(Me.rb_set_angle_mode_0)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Main_Form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RF & Power Pin Exit Configuration v1.02"
        Me.grp_add_bend.ResumeLayout(False)
        Me.grp_add_bend.PerformLayout()
        Me.grp_side_exit.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private lbl_width_override As System.Windows.Forms.Label
    Private WithEvents txt_width_override As System.Windows.Forms.TextBox
    Private WithEvents chk_width_override As System.Windows.Forms.CheckBox
    Private WithEvents chk_add_bend As System.Windows.Forms.CheckBox
    Private WithEvents rb_left As System.Windows.Forms.RadioButton
    Private WithEvents rb_right As System.Windows.Forms.RadioButton
    Private lbl_bend_angle As System.Windows.Forms.Label
    Private WithEvents txt_bend_angle As System.Windows.Forms.TextBox
    Private lbl_bend_radius As System.Windows.Forms.Label
    Private WithEvents txt_bend_radius As System.Windows.Forms.TextBox
    Private WithEvents grp_add_bend As System.Windows.Forms.GroupBox
    Private lbl_extension As System.Windows.Forms.Label
    Private WithEvents txt_extension As System.Windows.Forms.TextBox
    Private WithEvents txt_set_distance As System.Windows.Forms.TextBox
    Private WithEvents txt_set_angle As System.Windows.Forms.TextBox
    Private WithEvents cmd_apply_setting As System.Windows.Forms.Button
    Private lbl_apply_setting As System.Windows.Forms.Label
    Private lbl_set_distance As System.Windows.Forms.Label
    Private lbl_set_angle As System.Windows.Forms.Label
    Private lbl_choose_mode As System.Windows.Forms.Label
    Private WithEvents rb_set_distance_mode_1 As System.Windows.Forms.RadioButton
    Private WithEvents rb_set_angle_mode_0 As System.Windows.Forms.RadioButton
    Public dlg_folder As System.Windows.Forms.FolderBrowserDialog
    Public dlg_open As System.Windows.Forms.OpenFileDialog
    Public dlg_save As System.Windows.Forms.SaveFileDialog
    Private WithEvents chk_side_exit As System.Windows.Forms.CheckBox
    Private WithEvents grp_side_exit As System.Windows.Forms.GroupBox
    Private WithEvents rb_side_exit_right As System.Windows.Forms.RadioButton
    Private WithEvents rb_side_exit_left As System.Windows.Forms.RadioButton
    Private WithEvents cmd_compute_radius As System.Windows.Forms.Button
    Private WithEvents lbl_compute_radius As System.Windows.Forms.Label
    Private WithEvents txt_base_extension As System.Windows.Forms.TextBox
    Private WithEvents lbl_base_extension As System.Windows.Forms.Label
    Private WithEvents chk_draw_on_2nd_click As System.Windows.Forms.CheckBox
    Private WithEvents cmd_test As System.Windows.Forms.Button
    Private WithEvents lbl_test As System.Windows.Forms.Label
    Private WithEvents chk_add_end_cap As System.Windows.Forms.CheckBox
    Private WithEvents cmd_exit As System.Windows.Forms.Button
    Private WithEvents chk_keep_on_top As System.Windows.Forms.CheckBox
End Class
End Namespace
