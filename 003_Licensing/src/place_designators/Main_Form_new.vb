' Handles the designator-placement form's buttons, check boxes and list clicks, acting on the
' active PCB document through CadAutomation. The check box handlers copy their checked state into
' the ignore_if_good, lock_when_placed and on_failure_use_defaults fields. The lock and unlock
' buttons call lock_selected, unlock_all and unlock_selected. Other handlers select the components
' behind the selected fabrication texts, print silkscreen text properties to the debug output, and
' zoom to the reference clicked in the need-to-fix list, remembering it in active_ref.
Imports System.Drawing.Drawing2D
Imports System.Math

Imports Licensing
Imports MGCPCB


Namespace place_designators
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    Public Delegate Sub set_pb_value(n As Integer)

    Public Delegate Sub set_list_item_value(str As String)

    Public Delegate Sub set_status_value(str As String)

    Private Sub SelectFabricationTextComponents(sender As Object, e As EventArgs) Handles cmd_select_comps_from_designators.Click
        Dim comps As Components
        ' Starts with an empty components collection that will gather the owners of the selected
        ' texts.
        comps = CadAutomation.CadApplication.Utility.NewComponents()

        ' Reads only the fabrication texts that are currently selected, of every fabrication type
        ' and on either board side.
        Dim texts As FabricationLayerTexts = CadAutomation.ActiveDocument.FabricationLayerTexts(EPcbFabricationType.epcbFabAll, EPcbSelectionType.epcbSelectSelected, EPcbSide.epcbSideTopOrBottom, True)
        For Each txt As FabricationLayerText In texts

            comps.Add(txt.Component)
        Next
        ' Marks every gathered component as selected in the document; the query below reads that
        ' selection back and prints its count.
        comps.Selected = True
        comps = Nothing
        Dim doc_comps As Components
        doc_comps = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectSelected, EPcbComponentType.epcbCompAll, EPcbCelltype.epcbCelltypeAll, "1")
        Debug.Print("SELECTED component count is " & doc_comps.Count & "")
    End Sub

    Private Sub IgnoreIfGoodCheckedChanged(sender As Object, e As EventArgs) Handles chk_ignore_if_good.CheckedChanged
        If chk_ignore_if_good.Checked Then
            ignore_if_good = True
        Else
            ignore_if_good = False

        End If
    End Sub

    Private Sub LockWhenPlacedCheckedChanged(sender As Object, e As EventArgs) Handles chk_lock_when_placed.CheckedChanged
        If chk_lock_when_placed.Checked Then
            lock_when_placed = True
        Else
            lock_when_placed = False
        End If
    End Sub

    Private Sub LockSelectedClick(sender As Object, e As EventArgs) Handles cmd_lock_selected.Click
        lock_selected()
    End Sub
    Private Sub UnlockAllClick(sender As Object, e As EventArgs) Handles cmd_unlock_all.Click
        unlock_all()
    End Sub
    Private Sub UnlockSelectedClick(sender As Object, e As EventArgs) Handles cmd_unlock_selected.Click
        unlock_selected()
    End Sub
    Private Sub OnFailureUseDefaultsCheckedChanged(sender As Object, e As EventArgs) Handles chk_on_failure_use_defaults.CheckedChanged
        If chk_on_failure_use_defaults.Checked Then
            on_failure_use_defaults = True
        Else
            on_failure_use_defaults = False

        End If

    End Sub
    Private Sub DumpSilkscreenProperties(sender As Object, e As EventArgs) Handles Button1.Click
        ' Reads every silkscreen text on either side, selected or not.
        Dim texts As FabricationLayerTexts = CadAutomation.ActiveDocument.FabricationLayerTexts(EPcbFabricationType.epcbFabSilkscreen, EPcbSelectionType.epcbSelectAll, EPcbSide.epcbSideTopOrBottom, True)
        For Each txt As FabricationLayerText In texts
            Dim props As Properties = txt.Properties
            For Each p As [Property] In props
                Debug.Print("property is " & p.Name & " and value is " & p.Value)
            Next
        Next
    End Sub

    Private Sub NeedToFixSelectionChanged(sender As Object, e As EventArgs) Handles lst_need_to_fix.Click
        Dim ss As String

        ' If several items are selected, only the text of the last one is kept.
        For Each lvi As ListViewItem In lst_need_to_fix.SelectedItems
            ss = lvi.Text
        Next
        ' With no item selected, ss is still Nothing, which VB string comparison treats as equal
        ' to an empty string, so the previous active_ref is used again.
        If ss = "" Then
            ss = active_ref
        Else
            active_ref = ss
        End If
        ' Receives either the newly clicked reference or, when nothing is selected, the one stored
        ' earlier in active_ref.
        zoom_to_part(ss)
    End Sub

End Class
End Namespace
