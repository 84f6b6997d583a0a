Namespace place_designators
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Main_Form
    Inherits System.Windows.Forms.Form

    Private WithEvents cmd_setup_assy As System.Windows.Forms.Button
    Public WithEvents txt_silklfactor As System.Windows.Forms.TextBox
    Public WithEvents txt_silkplace_l_factor As System.Windows.Forms.TextBox
    Public WithEvents txt_silkplace_h_factor As System.Windows.Forms.TextBox
    Private WithEvents cmd_stop_silk As System.Windows.Forms.Button
    Public WithEvents cmd_interactive_silk As System.Windows.Forms.Button
    Public WithEvents cmd_interactive As System.Windows.Forms.Button
    Public WithEvents txt_assyplace_h_factor As System.Windows.Forms.TextBox
    Public WithEvents txt_assyplace_l_factor As System.Windows.Forms.TextBox
    Private WithEvents chk_move_check_all As System.Windows.Forms.CheckBox
    Public WithEvents txt_assylfactor As System.Windows.Forms.TextBox
    Private WithEvents bx_dist_past_part As System.Windows.Forms.PictureBox
    Private WithEvents bx_cross_dist As System.Windows.Forms.PictureBox
    Private WithEvents chklst_move As System.Windows.Forms.CheckedListBox
    Public WithEvents lst_assy_fonts As System.Windows.Forms.ComboBox
    Public WithEvents lst_silk_fonts As System.Windows.Forms.ComboBox
    Private WithEvents cmd_setup_layers_for_silk As System.Windows.Forms.Button
    Private WithEvents cmd_place_silk_refdes As System.Windows.Forms.Button
    Private WithEvents rb_silk_all_refdes As System.Windows.Forms.RadioButton
    Private WithEvents rb_silk_selected_refdes As System.Windows.Forms.RadioButton
    Private WithEvents grp_silk_refdes As System.Windows.Forms.GroupBox
    Private WithEvents grp_place_assy_refdes As System.Windows.Forms.GroupBox
    Private WithEvents cmd_place_assy_refdes As System.Windows.Forms.Button
    Private WithEvents rb_all_designators As System.Windows.Forms.RadioButton
    Private WithEvents rb_selected_designators As System.Windows.Forms.RadioButton
    Private WithEvents pb_status As System.Windows.Forms.ProgressBar
    Private WithEvents cmd_quit As System.Windows.Forms.Button
    Private WithEvents dlg_save As System.Windows.Forms.SaveFileDialog
    Private WithEvents imageList1 As System.Windows.Forms.ImageList
    Private WithEvents dlg_open_files As System.Windows.Forms.OpenFileDialog
    Private WithEvents cmd_mark_as_fixed As System.Windows.Forms.Button
    Private WithEvents lbl_mark_as_fixed As System.Windows.Forms.Label
    Private WithEvents cmd_stop_assy As System.Windows.Forms.Button
    Private WithEvents lbl_stroke_factor As System.Windows.Forms.Label
    Public WithEvents txt_stroke_factor As System.Windows.Forms.TextBox
    Private WithEvents lbl_stroke_width_factor_2 As System.Windows.Forms.Label
    Friend WithEvents chk_assy_hide_managed_block_names As System.Windows.Forms.CheckBox
    Friend WithEvents chk_silk_hide_managed_block_names As System.Windows.Forms.CheckBox
    Private WithEvents lbl_delete_refs_with_hidden_blk_names As System.Windows.Forms.Label
    Private WithEvents cmd_delete_refs_with_hidden_blk_names As System.Windows.Forms.Button
    Friend WithEvents chk_start_with_selected_refdes As System.Windows.Forms.CheckBox
    Private WithEvents lbl_rpt_tp_refs_and_nets As System.Windows.Forms.Label
    Private WithEvents cmd_rpt_tp_refs_and_nets As System.Windows.Forms.Button
    Private WithEvents lbl_put_tp_and_net_names_on_userlayer As System.Windows.Forms.Label
    Private WithEvents cmd_put_tp_and_net_names_on_userlayer As System.Windows.Forms.Button
    Private WithEvents lbl_load_error_list As System.Windows.Forms.Label
    Private WithEvents cmd_load_error_list As System.Windows.Forms.Button
    Private WithEvents lbl_save_error_list As System.Windows.Forms.Label
End Class
End Namespace
