' Startup for the main form and a few small UI helpers. Load checks the license and ends the
' process if that fails. Shown then brings up the CAD automation link, checking readiness after
' each stage, and reads the active PCB document's packages, board outline geometry and view
' objects into form fields. It also starts a background timer thread and sets default option
' values. The helpers update the status label, the progress bar and a de-duplicated fix list, and
' each calls DoEvents so the form repaints during long work on the UI thread.
Option Strict On
Option Explicit On
Imports MGCPCB
Imports Licensing


Namespace place_designators
Partial Public Class Main_Form
    Inherits Form

    ''' <summary>
    ''' Calling DoEvents lets the new text paint even while the calling loop keeps the UI thread
    ''' busy.
    ''' </summary>
    Public Sub set_status(ByVal str As String)
        StatusLabel.Text = str
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Public Sub set_pb(n As Integer)
        pb_status.Value = n
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Collects the first-column text of every row and adds str only if it is absent, so calling
    ''' twice with "U1" leaves one row and saves the list once; each new row triggers
    ''' save_error_list.
    ''' </summary>
    Public Sub add_list_item(str As String)

        Dim list_of_items As New List(Of String)

        For Each item As ListViewItem In lst_need_to_fix.Items
            list_of_items.Add(item.SubItems(0).Text)
        Next

        If Not list_of_items.Contains(str) Then

            Dim itm As ListViewItem = lst_need_to_fix.Items.Add(str)
            save_error_list()

            System.Windows.Forms.Application.DoEvents()
        End If


    End Sub

    Public Sub Main_FormLoad(sender As Object, e As EventArgs) Handles MyBase.Load

        ' End stops the process at once, so no later startup code, including the Shown handler,
        ' runs without a license.
        If Not get_license() Then End

    End Sub

    Private Sub OnFormLoadInitialize(sender As Object, e As EventArgs) Handles Me.Shown

        ' IsReady starts True and is checked after the registry reads and again after connecting;
        ' a failure at either check shows a message and ends the process.
        CadAutomation.IsReady = True
        CadAutomation.ReadVersionFromRegistry()
        CadAutomation.ReadInstallPathFromRegistry()
        If Not CadAutomation.IsReady Then
            MsgBox(scripting_helper.ReadStringTableString(OurResID.Checking_PCB_document))
            End
        End If
        CadAutomation.ConnectToDocument()
        If Not CadAutomation.IsReady Then
            MsgBox(scripting_helper.ReadStringTableString(OurResID.Getting_layers))
            End
        End If

        ' Options get their defaults only after the connection succeeds and before
        ' setup_initial_values runs.
        comp_selected = 0
        rb_all_designators.Checked = True
        rb_silk_all_refdes.Checked = True
        scan_step = 5
        list_fonts()

        If Not setup_initial_values() Then End

        ' This check must come before any ActiveDocument member below is used.
        If CadAutomation.ActiveDocument Is Nothing Then

            MessageBox.Show(Me, scripting_helper.ReadStringTableString(OurResID.Open_PCB_document),
scripting_helper.ReadStringTableString(OurResID.No_PCB_document_), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End

        End If

        ' Takes every package component with an empty filter string; the local is cleared once
        ' get_reflist_to_show has consumed it.
        Dim comps As Components = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectAll, EPcbComponentType.epcbCompAll, EPcbCelltype.epcbCelltypePackage, "")

        get_reflist_to_show(comps)
        comps = Nothing
        board_geom = CadAutomation.ActiveDocument.BoardOutline.Geometry
        layer_setup_complete = False
        PcbGui = CadAutomation.CadApplication.Gui
        view = CadAutomation.ActiveDocument.ActiveView
        Display = view.DisplayControl
        globl = Display.Global
        gap = 2.0

        'start the timer here
        Dim timer_thread = New System.Threading.Thread(AddressOf start_timer)
        ' As a background thread it cannot keep the process alive after the form closes; clearing
        ' the local does not stop it.
        timer_thread.IsBackground = True
        timer_thread.Start()
        timer_thread = Nothing
        t1_started = False

        Dim str As Object = set_error_file_path()

        ' Matches the scan_step value set earlier.
        ctrl_scan_steps.Value = 5
        Dim col2 As ColumnHeader = lst_need_to_fix.Columns.Add(scripting_helper.ReadStringTableString(OurResID.Input_Section), 160)

        avoid_nets = False
        ignore_if_good = False
        chk_lock_when_placed.Checked = True
        ' The field is set next to the check box so both start in agreement.
        lock_when_placed = True
        StatusLabel.Text = scripting_helper.ReadStringTableString(OurResID.Ready)
    End Sub
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls' events.
    ''' </summary>
    Friend WithEvents StatusLabel As Label
    WithEvents cmd_save_error_list As Button
    Private WithEvents Label6 As Label
    Private WithEvents Label10 As Label
    Private WithEvents lbl_scan_steps As Label
    Private WithEvents chk_preserve_chk_all As CheckBox
    Private WithEvents chklst_preserve As CheckedListBox
    Private WithEvents lbl_preserve As Label
    Private WithEvents Label11 As Label
    Private WithEvents lbl_lbl_text_aspect_ratio As Label
    Public WithEvents txt_aspect_ratio As TextBox
    Public WithEvents txt_assy_refdes_ht_start As TextBox
    Public WithEvents txt_silk_refdes_ht_start As TextBox
    Private WithEvents lbl_try_placing_selected_part As Label
    Private WithEvents cmd_try_placing_selected_part As Button
    Private WithEvents chklist_net_classes As CheckedListBox
    Private WithEvents lbl_net_classes_to_avoid As Label
    Private WithEvents cmd_select_comps_from_designators As Button
    Private WithEvents lbl_lock_seleted As Label
    Private WithEvents cmd_lock_selected As Button
    Private WithEvents chk_lock_when_placed As CheckBox
    Private WithEvents Label13 As Label
    Private WithEvents cmd_unlock_all As Button
    Private WithEvents Label12 As Label
    Private WithEvents cmd_unlock_selected As Button
    Private WithEvents chk_on_failure_use_defaults As CheckBox
    Private WithEvents Button1 As Button
End Class
End Namespace
