' Event handlers and helper routines for the main form, which copy text boxes, check boxes and
' lists into form-level settings and call placement, layer setup, reporting and error-list
' routines defined elsewhere on the form. Shared fields such as terminate, one_comp, comp_selected
' and txt_type are set here before a placement starter is called. The stop buttons only set
' terminate to True, and every placement click handler clears it again before starting. The
' need-to-fix list view drives navigation: selecting a row zooms the active view to that
' component, and marking it fixed removes it from both the list view and need_to_fix.
Imports MGCPCB
Imports System.IO
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Licensing

Namespace place_designators
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

#Region "local Sub Routines"
    ''' <summary>
    ''' Only silkscreen texts that are selected in the document when the command runs are touched,
    ''' on either board side; a text without a LOCKED property passes through unchanged.
    ''' </summary>
    Public Sub unlock_selected()
        'unlock selected silk refdes
        _statusLabel.Text = "Unlocking selected refs"
        Dim flts As MGCPCB.FabricationLayerTexts
        Dim flt As MGCPCB.FabricationLayerText
        flts = CadAutomation.ActiveDocument.FabricationLayerTexts(MGCPCB.EPcbFabricationType.epcbFabSilkscreen, MGCPCB.EPcbSelectionType.epcbSelectSelected, MGCPCB.EPcbSide.epcbSideTopOrBottom, True)
        For Each flt In flts
            Dim ps As MGCPCB.Properties
            ps = flt.Properties
            Dim p As MGCPCB.property
            For Each p In ps
                ' Deleting the LOCKED property (what lock_selected puts) is what unlocks the text.
                ' The loop then exits right after the delete, so it never steps on through a
                ' property collection it has just changed.
                If p.Name = "LOCKED" Then
                    p.Delete()
                    Exit For
                End If
            Next
        Next

        _statusLabel.Text = "Done"
    End Sub

    ''' <summary>
    ''' Writes tmp to the path held in the form's filename field, which the save dialog sets when
    ''' closed with OK, and returns True whenever no exception is thrown.
    ''' </summary>
    Public Function save_file(tmp As String, title As String) As Boolean
        With Me
            Me.dlg_save.Title = title
            If (Me.dlg_save.ShowDialog() = DialogResult.OK) Then filename = Me.dlg_save.FileName
            ' The existing file is removed first, although a StreamWriter opened with append False
            ' would also replace its contents.
            If System.IO.File.Exists(filename) = True Then System.IO.File.Delete(filename)
            Using writer As New IO.StreamWriter(filename, False)
                writer.Write(tmp)
                writer.Close()
            End Using
        End With

        Return True
    End Function

    ''' <summary>
    ''' Writes tmp to filename, showing the save dialog only when filename is empty. Returns False
    ''' after a message box when no name is obtained or its folder does not exist, and True after
    ''' writing.
    ''' </summary>
    Public Function save_file_with_path(tmp As String, title As String, filename As String) As Boolean
        If filename = "" Then
            With Me.dlg_save
                .Title = title
                .Filter = "Text Files|*.txt|All Files|*.*"
                If (.ShowDialog() = DialogResult.OK) Then filename = .FileName
            End With
        End If

        If filename = "" Then
            Dim a As MsgBoxResult = MsgBox("No valid file name found!")
            Return False
        End If

        ' The old file is deleted before the folder check, so the check below only rejects names
        ' whose folder is missing.
        If System.IO.File.Exists(filename) = True Then System.IO.File.Delete(filename)

        Dim path As String
        path = filename.Substring(0, InStrRev(filename, "\"))
        Debug.Print("path " + path)
        If Directory.Exists(path) = False Then
            Dim tmp2 As String = path + " does not exist, please re-enter filename!"
            Dim a As MsgBoxResult = MsgBox(tmp2)
            Return False
        End If

        Using writer As New IO.StreamWriter(filename, False)
            writer.Write(tmp)
            writer.Close()
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Fits the active view to one component and switches the active route layer to that
    ''' component's side. When any row of lst_need_to_fix is selected, the last selected row's text
    ''' replaces the ref argument, so the caller's value only counts when nothing is selected.
    ''' </summary>
    Public Sub zoom_to_part(ByVal ref As String)
        Dim vw As MGCPCB.View = CadAutomation.ActiveDocument.ActiveView
        Dim comp As Component
        Dim e As MGCPCB.Extrema

        For Each item As ListViewItem In lst_need_to_fix.SelectedItems
            ref = item.Text
        Next

        If ref = "" Then
            Exit Sub
        End If

        comp = CadAutomation.ActiveDocument.FindComponent(ref)

        If comp Is Nothing Then
            Exit Sub
        End If

        ' Top-side parts select layer 1 and all others select the last layer, LayerCount. The
        ' current mode is read before the layer change and written back after it.
        If comp.Side = MGCPCB.EPcbSide.epcbSideTop Then
            side = 1
            Dim a As MGCPCB.EPcbMode = PcbGui.ActiveMode
            PcbGui.ActiveRouteLayer = 1
            PcbGui.ActiveMode = a
        Else
            side = 2
            Dim a As MGCPCB.EPcbMode = PcbGui.ActiveMode
            PcbGui.ActiveRouteLayer = CadAutomation.ActiveDocument.LayerCount
            PcbGui.ActiveMode = a
        End If

        ' setup_layers runs only when this part's side differs from old_side, so consecutive parts
        ' on the same side skip the layer setup.
        If side <> old_side Then
            old_side = side
            Call setup_layers()
        End If

        Dim placement_outlines As MGCPCB.PlacementOutlines
        placement_outlines = comp.PlacementOutlines
        Dim placement_outline As MGCPCB.PlacementOutline
        ' The loop leaves on its first pass, so placement_outline holds the first outline, or
        ' stays Nothing when the component has none.
        For Each placement_outline In placement_outlines
            Exit For
        Next

        ' Without a placement outline, the component's own extrema frame the zoom.
        If placement_outline Is Nothing Then
            e = comp.Extrema
        Else
            e = placement_outline.Extrema
        End If

        ' All four corners are read in current design units and the same unit is passed back for
        ' the extents.
        vw.SetExtentsEx(e.MinX(MGCPCB.EPcbUnit.epcbUnitCurrent), e.MinY(MGCPCB.EPcbUnit.epcbUnitCurrent), e.MaxX(MGCPCB.EPcbUnit.epcbUnitCurrent), e.MaxY(MGCPCB.EPcbUnit.epcbUnitCurrent), True, MGCPCB.EPcbUnit.epcbUnitCurrent)

    End Sub

    Public Sub Cmd_quitClick(sender As Object, e As EventArgs) Handles cmd_quit.Click
        Close()
    End Sub

    ''' <summary>
    ''' comp_selected is 1 while this radio is checked and 0 otherwise; the placement click handlers
    ''' below recompute the same value from the radio state before starting.
    ''' </summary>
    Public Sub Rb_selected_designatorsCheckedChanged(sender As Object, e As EventArgs) Handles rb_selected_designators.CheckedChanged
        If rb_selected_designators.Checked Then
            comp_selected = 1
        Else
            comp_selected = 0
        End If
    End Sub

    Public Sub Cmd_pick_testClick(sender As Object, e As EventArgs)
        Call pick_test()
    End Sub

    ''' <summary>
    ''' Clears terminate, set by the stop buttons, and one_comp, set by the single-part placement
    ''' handler, before the assembly starter runs.
    ''' </summary>
    Public Sub Cmd_place_assy_refdesClick(sender As Object, e As EventArgs) Handles cmd_place_assy_refdes.Click
        terminate = False
        one_comp = False
        If rb_selected_designators.Checked Then
            comp_selected = 1
        Else
            comp_selected = 0
        End If

        Call place_assy_refdes_starter()

    End Sub

    ''' <summary>
    ''' The meaning is inverted from the radio above: checking the all-refdes option gives
    ''' comp_selected 0.
    ''' </summary>
    Public Sub Rb_silk_all_refdesCheckedChanged(sender As Object, e As EventArgs) Handles rb_silk_all_refdes.CheckedChanged
        If rb_silk_all_refdes.Checked Then
            comp_selected = 0
        Else
            comp_selected = 1
        End If
    End Sub

    ''' <summary>
    ''' Same preparation as the assembly button, but reads rb_silk_all_refdes, where checked means
    ''' 0.
    ''' </summary>
    Public Sub Cmd_place_silk_refdesClick(sender As Object, e As EventArgs) Handles cmd_place_silk_refdes.Click

        terminate = False
        one_comp = False
        If rb_silk_all_refdes.Checked Then
            comp_selected = 0
        Else
            comp_selected = 1
        End If
        Dim ftn = place_silk_refdes_starter()
    End Sub

    Public Sub Cmd_setup_layers_for_silkClick(sender As Object, e As EventArgs) Handles cmd_setup_layers_for_silk.Click
        Call setup_layers_for_silk()
    End Sub

    ''' <summary>
    ''' Saves the active document.
    ''' </summary>
    Public Sub Cmd_test_sortClick(sender As Object, e As EventArgs)
        Dim retval As Boolean = CadAutomation.ActiveDocument.Save()
    End Sub

    ''' <summary>
    ''' txt_type 1 or 2 tells the shared tweak dialog which kind of text it works on;
    ''' SelectFixItemForMove uses the same value, 1 for the assembly starter and 2 for the silk
    ''' starter.
    ''' </summary>
    Public Sub Cmd_interactiveClick(sender As Object, e As EventArgs) Handles cmd_interactive.Click
        txt_type = 1
        interactive_tweak_dlg.Show()
    End Sub

    Public Sub Cmd_interactive_silkClick(sender As Object, e As EventArgs) Handles cmd_interactive_silk.Click
        txt_type = 2
        interactive_tweak_dlg.Show()
    End Sub

    Public Sub Cmd_fix_orientationsClick(sender As Object, e As EventArgs)
        Call fix_orientations()
    End Sub

    Public Sub T1Tick(sender As Object, e As EventArgs)
        Call report_mode()
    End Sub

    Public Sub Grp_silk_refdesEnter(sender As Object, e As EventArgs) Handles grp_silk_refdes.Enter

    End Sub


    ''' <summary>
    ''' Only raises the flag; each placement handler clears it before its next start.
    ''' </summary>
    Public Sub Cmd_stop_silkClick(sender As Object, e As EventArgs) Handles cmd_stop_silk.Click
        terminate = True
    End Sub


    ''' <summary>
    ''' A lone minus sign, point or empty box skips validation so that values like -0.5 or .25 can
    ''' be typed one character at a time, and assylfactor keeps its previous value meanwhile. Other
    ''' text failing verify_numeric_input clears the box.
    ''' </summary>
    Public Sub Txt_assylfactorTextChanged(sender As Object, e As EventArgs) Handles txt_assylfactor.TextChanged
        If txt_assylfactor.Text = "-" Then Exit Sub
        If txt_assylfactor.Text = "." Then Exit Sub
        If txt_assylfactor.Text = "" Then Exit Sub
        If verify_numeric_input(txt_assylfactor) Then
            assylfactor = txt_assylfactor.Text
        Else
            ' Clearing the box raises TextChanged again with empty text, which the guard above
            ' returns from at once.
            txt_assylfactor.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same partial-input guard and clearing rule as the assembly factor box, feeding
    ''' assyplace_l_factor.
    ''' </summary>
    Public Sub Txt_assyplace_l_factorTextChanged(sender As Object, e As EventArgs) Handles txt_assyplace_l_factor.TextChanged
        If txt_assyplace_l_factor.Text = "-" Then Exit Sub
        If txt_assyplace_l_factor.Text = "." Then Exit Sub
        If txt_assyplace_l_factor.Text = "" Then Exit Sub
        If verify_numeric_input(txt_assyplace_l_factor) Then
            assyplace_l_factor = txt_assyplace_l_factor.Text
        Else
            txt_assyplace_l_factor.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Same pattern, feeding assyplace_h_factor.
    ''' </summary>
    Public Sub Txt_assyplace_h_factorTextChanged(sender As Object, e As EventArgs) Handles txt_assyplace_h_factor.TextChanged
        If txt_assyplace_h_factor.Text = "-" Then Exit Sub
        If txt_assyplace_h_factor.Text = "." Then Exit Sub
        If txt_assyplace_h_factor.Text = "" Then Exit Sub
        If verify_numeric_input(txt_assyplace_h_factor) Then
            assyplace_h_factor = txt_assyplace_h_factor.Text
        Else
            txt_assyplace_h_factor.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Same pattern for the silkscreen factor, feeding silklfactor.
    ''' </summary>
    Public Sub Txt_silklfactorTextChanged(sender As Object, e As EventArgs) Handles txt_silklfactor.TextChanged
        If txt_silklfactor.Text = "-" Then Exit Sub
        If txt_silklfactor.Text = "." Then Exit Sub
        If txt_silklfactor.Text = "" Then Exit Sub
        If verify_numeric_input(txt_silklfactor) Then
            silklfactor = txt_silklfactor.Text
        Else
            txt_silklfactor.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, feeding silkplace_l_factor.
    ''' </summary>
    Public Sub Txt_silkplace_l_factorTextChanged(sender As Object, e As EventArgs) Handles txt_silkplace_l_factor.TextChanged
        If txt_silkplace_l_factor.Text = "-" Then Exit Sub
        If txt_silkplace_l_factor.Text = "." Then Exit Sub
        If txt_silkplace_l_factor.Text = "" Then Exit Sub
        If verify_numeric_input(txt_silkplace_l_factor) Then
            silkplace_l_factor = txt_silkplace_l_factor.Text
        Else
            txt_silkplace_l_factor.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Same pattern, feeding silkplace_h_factor.
    ''' </summary>
    Public Sub Txt_silkplace_h_factorTextChanged(sender As Object, e As EventArgs) Handles txt_silkplace_h_factor.TextChanged
        If txt_silkplace_h_factor.Text = "-" Then Exit Sub
        If txt_silkplace_h_factor.Text = "." Then Exit Sub
        If txt_silkplace_h_factor.Text = "" Then Exit Sub
        If verify_numeric_input(txt_silkplace_h_factor) Then
            silkplace_h_factor = txt_silkplace_h_factor.Text
        Else
            txt_silkplace_h_factor.Text = ""
        End If
    End Sub


    Public Sub Cmd_setup_assyClick(sender As Object, e As EventArgs) Handles cmd_setup_assy.Click
        Call setup_layers_for_assy()
    End Sub

    ''' <summary>
    ''' Takes the last selected row, and only once the component is found in the design removes that
    ''' row by index and its ref from need_to_fix. It then records the ref as active_ref and zooms
    ''' to it; a ref the design no longer holds stays listed.
    ''' </summary>
    Private Sub JumpToSelectedFixItem(sender As Object, e As EventArgs) Handles cmd_mark_as_fixed.Click
        Dim index As Integer
        Dim ref As String
        Dim comp As MGCPCB.Component

        For Each item As ListViewItem In lst_need_to_fix.SelectedItems
            ref = item.Text
            index = item.Index
        Next

        If ref = "" Then Exit Sub

        comp = CadAutomation.ActiveDocument.FindComponent(ref)
        If comp Is Nothing Then Exit Sub

        lst_need_to_fix.Items.RemoveAt(index)
        need_to_fix.Remove(ref)
        active_ref = ref
        zoom_to_part(ref)
    End Sub

    Private Sub HandleStopRequested(sender As Object, e As EventArgs) Handles cmd_stop_assy.Click
        terminate = True
    End Sub

    ''' <summary>
    ''' Unlike the factor boxes above, invalid text is replaced by the last accepted text in
    ''' old_stroke_factor rather than cleared. A failed CDbl is caught, leaving stroke_factor at its
    ''' previous value.
    ''' </summary>
    Private Sub OnStrokeFactorChanged(sender As Object, e As EventArgs) Handles txt_stroke_factor.TextChanged
        If verify_numeric_input(txt_stroke_factor) Then
            Try
                stroke_factor = CDbl(txt_stroke_factor.Text)
                old_stroke_factor = txt_stroke_factor.Text
            Catch ex As Exception
            End Try
        Else
            txt_stroke_factor.Text = old_stroke_factor
        End If
    End Sub

    ''' <summary>
    ''' Deletes every silkscreen text on either side that carries a HIDDEN_BLOCK_NAME property,
    ''' whether selected or not.
    ''' </summary>
    Private Sub DeleteMarkedSilkTexts(sender As Object, e As EventArgs) Handles cmd_delete_refs_with_hidden_blk_names.Click
        _statusLabel.Text = "Deleting refs with hidden block names"
        Dim flts As MGCPCB.FabricationLayerTexts = CadAutomation.ActiveDocument.FabricationLayerTexts(MGCPCB.EPcbFabricationType.epcbFabSilkscreen, MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbSide.epcbSideTopOrBottom, True)
        Dim flt As MGCPCB.FabricationLayerText
        Dim p As MGCPCB.property
        Dim count As Integer = 0
        ' total is taken before any deletion, so the progress ratio keeps a fixed denominator;
        ' with no texts the loop never runs and nothing is divided.
        Dim total As Integer = flts.Count
        ' A range of 1000 gives tenth-of-a-percent steps: with 250 texts, after the 100th
        ' count/total is 0.4 and the bar shows 400.
        pb_status.Maximum = 1000
        For Each flt In flts
            p = Nothing
            p = flt.FindProperty("HIDDEN_BLOCK_NAME")
            If p IsNot Nothing Then
                flt.Delete()
            End If
            count = count + 1
            pb_status.Value = CInt(Int(count / total * 1000))
        Next
        ' The bar is reset so the next long operation starts from empty.
        pb_status.Value = 0
        _statusLabel.Text = "Done deleting refs"
    End Sub

    Private Sub OnReportTestPointsClick(sender As Object, e As EventArgs) Handles cmd_rpt_tp_refs_and_nets.Click
        Call report_tp_refdes_and_net_names()
    End Sub

    Private Sub OnPutTestPointNetsClick(sender As Object, e As EventArgs) Handles cmd_put_tp_and_net_names_on_userlayer.Click
        Call put_tp_and_their_net_names_on_userlayer()
    End Sub

    Private Sub OnSaveErrorListClick(sender As Object, e As EventArgs) Handles cmd_save_error_list.Click
        Call save_error_list()
    End Sub

    Private Sub OnLoadErrorListClick(sender As Object, e As EventArgs) Handles cmd_load_error_list.Click
        Call load_error_list()
    End Sub

    ''' <summary>
    ''' TopMost follows the check box so the form can stay above the design window.
    ''' </summary>
    Private Sub OnKeepOnTopCheckedChanged(sender As Object, e As EventArgs) Handles chk_keep_on_top.CheckedChanged
        If chk_keep_on_top.Checked Then
            TopMost = True
        Else
            TopMost = False
        End If
    End Sub

    Private Sub OnQuadrantsOnlyCheckedChanged(sender As Object, e As EventArgs) Handles chk_quadrants_only.CheckedChanged
        If chk_quadrants_only.Checked Then
            quadrant_only = True
        Else
            quadrant_only = False
        End If
    End Sub

    ''' <summary>
    ''' Value is converted with Convert.ToInt32, which rounds a fractional value to the nearest
    ''' integer, ties going to the even one.
    ''' </summary>
    Private Sub OnScanStepsChanged(sender As Object, e As EventArgs) Handles ctrl_scan_steps.ValueChanged
        scan_steps = Convert.ToInt32(ctrl_scan_steps.Value)
    End Sub

    ''' <summary>
    ''' Sets every item in chklst_move to the check box state; only check marks change, so the
    ''' selection-driven handler for chklst_move is not raised here.
    ''' </summary>
    Public Sub Chk_check_allCheckedChanged(sender As Object, e As EventArgs) Handles chk_move_check_all.CheckedChanged
        Dim i As Integer
        If chk_move_check_all.Checked Then
            For i = 0 To chklst_move.Items.Count - 1
                chklst_move.SetItemChecked(i, True)
            Next
        Else
            For i = 0 To chklst_move.Items.Count - 1
                chklst_move.SetItemChecked(i, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same as the move list, applied to chklst_preserve.
    ''' </summary>
    Private Sub OnPreserveCheckAllChanged(sender As Object, e As EventArgs) Handles chk_preserve_chk_all.CheckedChanged
        Dim i As Integer
        If chk_preserve_chk_all.Checked Then
            For i = 0 To chklst_preserve.Items.Count - 1
                chklst_preserve.SetItemChecked(i, True)
            Next
        Else
            For i = 0 To chklst_preserve.Items.Count - 1
                chklst_preserve.SetItemChecked(i, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs on a selection change, so the list is rebuilt when the user clicks an item row.
    ''' </summary>
    Private Sub OnShowRefListClick(sender As Object, e As EventArgs) Handles chklst_move.SelectedIndexChanged
        Call modify_reflist_to_show()
    End Sub

    Private Sub OnPreserveRefListClick(sender As Object, e As EventArgs) Handles chklst_preserve.SelectedIndexChanged
        Call modify_reflist_to_preserve()
    End Sub

    ''' <summary>
    ''' Works like the stroke factor box, but old_aspect_ratio holds a Double, so the restored text
    ''' is CStr of that number in the current culture's format.
    ''' </summary>
    Private Sub OnAspectRatioChanged(sender As Object, e As EventArgs) Handles txt_aspect_ratio.TextChanged
        If verify_numeric_input(txt_aspect_ratio) Then
            Try
                aspect_ratio = CDbl(txt_aspect_ratio.Text)
                old_aspect_ratio = CDbl(txt_aspect_ratio.Text)
            Catch ex As Exception
            End Try
        Else
            txt_aspect_ratio.Text = CStr(old_aspect_ratio)
        End If
    End Sub

    ''' <summary>
    ''' Places text for one part: the type of the last selected ref, from parse_refdes_text, is
    ''' added to reflist_to_move if absent and ticked in chklst_move. The component is then
    ''' selected, and the starter picked by txt_type runs with one_comp True and comp_selected 1.
    ''' </summary>
    Private Sub SelectFixItemForMove(sender As Object, e As EventArgs) Handles cmd_try_placing_selected_part.Click
        one_comp = True
        Dim ref As String
        Dim comp As MGCPCB.Component
        Dim comps As MGCPCB.Components
        Dim ref_type As String

        For Each item As ListViewItem In lst_need_to_fix.SelectedItems
            ref = item.Text
        Next

        ref_type = parse_refdes_text(ref)
        ' The Contains check keeps a single entry per ref type.
        If Not reflist_to_move.Contains(ref_type) Then
            Dim idx As Integer = reflist_to_move.Add(ref_type)
        End If
        Call check_ref_type_in_chklst_move(ref_type)
        Call modify_reflist_to_show()

        comp = CadAutomation.ActiveDocument.FindComponent(ref)
        If comp Is Nothing Then
            MsgBox("Component not found!")
        Else
            If comp.Side = MGCPCB.EPcbSide.epcbSideTop Then
                side = 1
            Else
                side = 2
            End If

            ' Unlike zoom_to_part, old_side is updated after setup_layers returns.
            If side <> old_side Then
                Call setup_layers()
                old_side = side
            End If

            ' The component is marked selected in the design before the starter runs, and
            ' one_comp_ref holds its refdes.
            comp.Selected = True
            one_comp_ref = comp.RefDes
            Debug.Print("Selected component " + comp.RefDes)
            ' The query by refdes only feeds the count printed to the debug output.
            comps = CadAutomation.ActiveDocument.Components(MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbComponentType.epcbCompAll, MGCPCB.EPcbCelltype.epcbCelltypeAll, one_comp_ref)
            Debug.Print("Found " + CStr(comps.Count) + " components")
            terminate = False
            comp_selected = 1
            ' Values of txt_type other than 1 or 2 start nothing.
            Select Case txt_type
                Case 1
                    Call place_assy_refdes_starter()
                Case 2
                    Call place_silk_refdes_starter()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' An unassigned ref compares equal to an empty string in Visual Basic, so when nothing is
    ''' selected the view goes back to active_ref; otherwise the new ref becomes active_ref.
    ''' </summary>
    Private Sub OnLocateFixItemClick(sender As Object, e As EventArgs) Handles lst_need_to_fix.SelectedIndexChanged
        Dim ref As String

        For Each item As ListViewItem In lst_need_to_fix.SelectedItems
            ref = item.Text
        Next

        If ref = "" Then
            ref = active_ref
        Else
            active_ref = ref
        End If
        zoom_to_part(ref)
    End Sub

    ''' <summary>
    ''' Runs on selection changes in the net class list.
    ''' </summary>
    Private Sub OnAvoidNetclassesClick(sender As Object, e As EventArgs) Handles chklist_net_classes.SelectedIndexChanged
        Call modify_netclasses_to_avoid()
    End Sub

#End Region

End Class
End Namespace
