Partial Class Main_Form
    Inherits System.Windows.Forms.Form

    Private WithEvents cmd_restore_board_outline As Button
    Private WithEvents lbl_restore_board_outline As Label
    Private WithEvents cmd_save_board_outline As Button
    Private WithEvents lbl_save_board_outline As Label
    Private WithEvents chk_sm_board_outine As CheckBox
    Private WithEvents lbl_units As Label
    Private WithEvents txt_route_border_offset As TextBox
    Private WithEvents lbl_route_border_offset As Label
    Private WithEvents lbl_overall_gate_length As System.Windows.Forms.Label
    Private WithEvents txt_overall_gate_length As System.Windows.Forms.TextBox
    Private WithEvents txt_smoothing_factor As TextBox
    Private WithEvents lbl_smoothing_factor As Label
    Private WithEvents lbl_add_curves_to_path As Label
    Private WithEvents cmd_add_curves_to_path As Button
    Private WithEvents lbl_remove_gates As Label
    Private WithEvents cmd_remove_gates As Button
    Private WithEvents lbl_gate_layer_instruction As Label
    Private WithEvents txt_gate_opening As TextBox
    Private WithEvents lbl_gate_opening As Label
    Private WithEvents txt_wall_bend_radius As TextBox
    Private WithEvents lbl_wall_bend_radius As Label
#Disable Warning IDE1006 ' Naming Styles
    Public WithEvents lbl_status_label As Label
#Enable Warning IDE1006 ' Naming Styles
    Private WithEvents txt_screw_mount_boss_diameter As TextBox
    Private WithEvents lbl_screw_mount_boss_diameter As Label
    Private WithEvents txt_cutout_to_sm_clearance As TextBox
    Private WithEvents lbl_cutout_to_sm_clearance As Label
    Private WithEvents txt_cutout_to_route_clearance As TextBox
    Private WithEvents lbl_cutout_to_route_clearance As Label
    Private WithEvents lbl_wall_cutout_clearance As Label
    Private WithEvents lbl_add_wall As Label
    Private WithEvents cmd_add_wall As Button
    Private WithEvents txt_wall_thickness As TextBox
    Private WithEvents lbl_wall_thickness As Label
    Private WithEvents chk_topmost As CheckBox
    Public WithEvents lbl_status As Label
End Class
