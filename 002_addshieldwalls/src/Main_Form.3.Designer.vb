Partial Class Main_Form
    Inherits System.Windows.Forms.Form

    Dim WithEvents txt_wall_cutout_clearance As System.Windows.Forms.TextBox
    Dim WithEvents cmd_quit As System.Windows.Forms.Button
    Private WithEvents PollTimer As System.Windows.Forms.Timer
    Friend WithEvents rb_top_shield As System.Windows.Forms.RadioButton
    Friend WithEvents rb_bottom_shield As System.Windows.Forms.RadioButton
    Dim WithEvents lbl_select_side As System.Windows.Forms.Label
    Friend WithEvents grp_mode As System.Windows.Forms.GroupBox
    Friend WithEvents rb_shields_touch As System.Windows.Forms.RadioButton
    Friend WithEvents rb_shields_go_through As System.Windows.Forms.RadioButton
    Dim WithEvents cmd_add_touch_shields_to_board_outline As System.Windows.Forms.Button
    Dim WithEvents lbl_add_touch_shields_to_board_outline As System.Windows.Forms.Label
    Friend WithEvents cbo_select_chassis_net As System.Windows.Forms.ComboBox
    Dim WithEvents lbl_select_chassis_net As System.Windows.Forms.Label
    Friend WithEvents pb_status As System.Windows.Forms.ProgressBar
    Dim WithEvents cmd_combine_shapes As System.Windows.Forms.Button
    Dim WithEvents lbl_combine_shapes As System.Windows.Forms.Label
    Dim WithEvents lbl_wall_thickness_external As System.Windows.Forms.Label
    Dim WithEvents txt_wall_thickness_ext As System.Windows.Forms.TextBox
    Dim WithEvents lbl_delete_shield_objects As System.Windows.Forms.Label
    Dim WithEvents cmd_delete_shield_objects As System.Windows.Forms.Button
    Friend WithEvents cbo_external_walls_boss_source As System.Windows.Forms.ComboBox
    Dim WithEvents lbl_external_walls_boss_source As System.Windows.Forms.Label
    Friend WithEvents cbo_internal_walls_source As System.Windows.Forms.ComboBox
    Dim WithEvents lbl_internal_walls_source As System.Windows.Forms.Label
    Friend WithEvents cbo_rf_walls_clear_userlayer As System.Windows.Forms.ComboBox
    Dim WithEvents lbl_rf_walls_clear_userlayer As System.Windows.Forms.Label
    Friend WithEvents cbo_rf_walls_output_userlayer As System.Windows.Forms.ComboBox
    Dim WithEvents lbl_rf_walls_output_userlayer As System.Windows.Forms.Label
    Friend WithEvents chk_disable_trace_removal As System.Windows.Forms.CheckBox
    Friend WithEvents cbo_rf_walls_clear_userlayer_2 As System.Windows.Forms.ComboBox
    Dim WithEvents lbl_rf_walls_clear_userlayer_2 As System.Windows.Forms.Label
    Friend WithEvents cbo_rf_walls_clear_userlayer_1 As System.Windows.Forms.ComboBox
    Dim WithEvents lbl_rf_walls_clear_userlayer_1 As System.Windows.Forms.Label
    Private WithEvents lbl_save_pcb As System.Windows.Forms.Label
    Private WithEvents cmd_save_pcb As System.Windows.Forms.Button
    Private WithEvents lbl_mousehole_clearance As System.Windows.Forms.Label
    Private WithEvents txt_mousehole_clearance As System.Windows.Forms.TextBox
    Friend WithEvents chk_disable_via_removal As CheckBox
    Private WithEvents lbl_clear_mtg_holes As Label
End Class
