' Runs the form's commands for vias, net lengths and stitching, and provides a natural-order sort.
' The via commands read vias from the open document and filter them by the property named in
' current_via_property, walking backwards so that each removal leaves the unvisited indices in
' place. The filtered vias are then selected, tagged or deleted, with deletion wrapped in a
' transaction. The quicksort orders an ArrayList of string arrays by one column and relies on
' compare_strings to compare digit runs as numbers. The text box handlers trim bad input and then
' store shared spacing values or call do_units_conversion and update_calculations, while the
' add-vias command groups the selection by net and diff pair before calling the stitching
' routines.
Option Explicit On

Imports LogicNP.CryptoLicensing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Environment
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Asks twice before acting: once before collecting and once before deleting. Only vias that
    ''' carry current_via_property survive the filter and get deleted.
    ''' </summary>
    Public Sub delete_vias_with_property()

        Dim vias As MGCPCB.Vias
        Dim this_via As MGCPCB.Via

        Dim prop As MGCPCB.property
        Dim i As Integer

        ' A No answer leaves the document untouched and returns before any via is read.
        Dim result As Integer = MsgBox("Confirm collection of vias with " & current_via_property & " property set. ", vbYesNo)

        If result = MsgBoxResult.No Then
            lbl_status.Text = "Via deletion aborted."
            Application.DoEvents()
            Exit Sub
        End If

        lbl_status.Text = "Collecting vias for deletion . . ."
        Application.DoEvents()

        vias = doc.Vias(MGCPCB.EPcbSelectionType.epcbSelectAll)

        pb_status.Maximum = vias.Count
        pb_status.Minimum = 0

        pb_status.Step = 1

        ' Walks from the last index down to 0, so Remove(i) shifts only entries that have already
        ' been checked. A forward walk would skip the via that slides into slot i after a removal.
        For i = vias.Count - 1 To 0 Step -1

            this_via = vias.Item(i)

            If Not this_via Is Nothing Then

                prop = this_via.FindProperty(current_via_property)

                If prop Is Nothing Then

                    ' Vias without the property are dropped from the collection, so whatever
                    ' remains is the set to select and delete.
                    vias.Remove(i)


                End If
            End If

            ' The bar's Maximum equals the starting count, so one step per index fills it exactly.
            ' DoEvents repaints the bar and keeps the form responsive during the loop.
            pb_status.PerformStep()

            Application.DoEvents()

        Next

        pb_status.Value = 0

        ' Selecting the survivors shows in the PCB window which vias the second prompt refers to.
        vias.Selected() = True

        result = MsgBox("Confirm deletion of " & vias.Count & " selected vias: ", vbYesNo)

        If result = MsgBoxResult.Yes Then

            lbl_status.Text = "Via deletion in progress . . ."
            Application.DoEvents()

            ' The deletion runs only if a transaction opens with DRC off. TransactionEnd(True)
            ' then commits the whole delete as one step.
            If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                vias.Delete()
                doc.TransactionEnd(True)
            End If

        End If

        lbl_status.Text = "Via deletion complete."
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Works on the vias currently selected in the document and writes the property with the value
    ''' "True" only where it is missing. Vias that already carry it keep their existing value.
    ''' </summary>
    Public Sub add_property_to_existing_vias()

        Dim vias As MGCPCB.Vias
        Dim this_via As MGCPCB.Via
        Dim i As Integer
        Dim prop As MGCPCB.property
        vias = doc.Vias(MGCPCB.EPcbSelectionType.epcbSelectSelected)

        ' The count is taken before the loop, so the status message reports every selected via,
        ' including those that already had the property.
        i = vias.Count

        For Each this_via In vias

            prop = this_via.FindProperty(current_via_property)

            If prop Is Nothing Then
                prop = this_via.PutProperty(current_via_property, "True")
            End If

        Next

        lbl_status.Text = current_via_property & " property added to " & i & " vias."
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Applies the same backward filter as delete_vias_with_property but stops after selecting the
    ''' result. This lets the user inspect the vias before deciding to delete them.
    ''' </summary>
    Public Sub select_vias_with_property()

        lbl_status.Text = "Collecting " & current_via_property & " vias . . ."
        Application.DoEvents()

        Dim vias As MGCPCB.Vias
        Dim this_via As MGCPCB.Via
        Dim i As Integer

        Dim prop As MGCPCB.property

        vias = doc.Vias(MGCPCB.EPcbSelectionType.epcbSelectAll)

        pb_status.Maximum = vias.Count
        pb_status.Minimum = 0

        pb_status.Step = 1

        For i = vias.Count - 1 To 0 Step -1

            this_via = vias.Item(i)


            If Not this_via Is Nothing Then

                prop = this_via.FindProperty(current_via_property)

                If prop Is Nothing Then

                    vias.Remove(i)

                End If

            End If

            pb_status.PerformStep()


            Application.DoEvents()

        Next

        pb_status.Value = 0

        vias.Selected = True

        lbl_status.Text = current_via_property & " property vias are selected."
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Sorts the range first..last of alist in place by column idx. dir = 0 gives ascending order
    ''' and dir = 1 gives descending order. Each call partitions around the middle item's value and
    ''' then recurses on the two sides that still hold more than one element.
    ''' </summary>
    Public Sub quicksort_arrlist_of_arrays_alphanumeric(ByVal alist As ArrayList, ByVal idx As Integer, ByVal first As Long, ByVal last As Long, ByVal dir As Integer)

        'quicksort this list.  Items will be sorted by element idx in list.
        'Sort is defined by reg ex alphanumeric.

        Dim f, l As Long

        ' Lists with zero or one item need no work. This test looks at the whole list, not at the
        ' first..last range.
        If alist.Count <= 1 Then Exit Sub

        f = first
        l = last

        ' The pivot value q is copied once, so swaps during partitioning do not change what the
        ' items are compared against.
        Dim i As Integer = Int((first + last) / 2)

        Dim t As String()
        Dim q As String = alist(i)(idx)

        If dir = 0 Then
            'ascending order
            GoTo ascending_order
        End If

' compare_strings(a, q, "up") is True only when a sorts strictly after q. The "down" form is also
' True when a equals q. In this branch f therefore skips items greater than q and l skips items
' less than q, which moves larger values to the front.
descending_order:

        Do

            Do While compare_strings(alist(f)(idx), q, "up")

                f += 1
            Loop

            Do Until compare_strings(alist(l)(idx), q, "down")

                l -= 1
            Loop

            ' Once both scans stop, any out-of-place pair is swapped and both scans move past it.
            ' The outer loop ends when the two indices cross.
            If f <= l Then
                t = alist(f)
                alist(f) = alist(l)
                alist(l) = t
                f += 1
                l -= 1
            End If

        Loop Until f > l

        If first < l Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, first, l, dir)
        If f < last Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, f, last, dir)

        ' A descending sort returns here so the ascending partition below never runs on the same
        ' range.
        If dir = 1 Then
            Exit Sub
        End If


' The tests are mirrored for ascending order: f skips items less than q and l skips items greater
' than q. Example with pivot 5 in [9, 5, 1]: f stops at 9 and l stops at 1, they swap, and the
' result is [1, 5, 9].
ascending_order:

        Do

            Do Until compare_strings(alist(f)(idx), q, "down")

                f += 1
            Loop

            Do While compare_strings(alist(l)(idx), q, "up")

                l -= 1
            Loop

            If f <= l Then
                t = alist(f)
                alist(f) = alist(l)
                alist(l) = t
                f = f + 1
                l = l - 1
            End If

        Loop Until f > l

        If first < l Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, first, l, dir)
        If f < last Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, f, last, dir)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns False when s1 sorts before s2 and True when it sorts after. Equal strings give False
    ''' for "up" and True for anything else, which is how the quicksort tells strict tests from
    ''' inclusive ones. The Integers 0 and 1 convert to False and True.
    ''' </summary>
    Public Function compare_strings(ByVal s1 As String, ByVal s2 As String, ByVal up_down As String) As Boolean

        ' This runs on every comparison of a sort, so the form stays responsive during long sorts.
        Application.DoEvents()

        ' up_down should only have a value of "up" "down" or "same"

        Dim n As Integer

        Dim net_segs_1() As String
        Dim net_segs_2() As String

        Dim d1 As Double
        Dim d2 As Double

        ' Only exact equality reaches this branch. "NET 1" and "NET1" fall through instead,
        ' produce identical segments once spaces are removed, and return True whatever up_down is.
        If s1 = s2 Then
            If up_down = "up" Then
                Return 0
            Else
                Return 1
            End If

        End If

        ' Because the pattern has a capture group, the digit runs stay in the result between text
        ' pieces. "U10" splits into "U", "10" and "", and "12A" splits into "", "12" and "A".
        ' Numbers therefore sit at the same positions in both arrays.
        net_segs_1 = Regex.Split(s1.Replace(" ", ""), "([0-9]+)")
        net_segs_2 = Regex.Split(s2.Replace(" ", ""), "([0-9]+)")

        Dim x As Integer
        Dim y As Integer
        Dim z As Integer

        ' UBound takes the last segment into the comparison too. For "NET12A" versus "NET12B",
        ' z is 2, so "A" and "B" are compared. Names with no digits give z = 0, so their single
        ' segments are compared.
        x = UBound(net_segs_1)
        y = UBound(net_segs_2)

        ' Only the shorter segment count is walked, so any extra trailing segments of the longer
        ' name are ignored.
        If x < y Then
            z = x
        Else
            z = y
        End If

        For n = 0 To z

            If net_segs_1(n) = net_segs_2(n) Then Continue For

            ' Digit segments are compared as numbers. For "U9" against "U10", segment 1 gives 9 <
            ' 10 and the function returns False, so U9 sorts first even though "9" > "1" as text.
            If IsNumeric(net_segs_1(n)) Then

                d1 = CDbl(net_segs_1(n))
                d2 = CDbl(net_segs_2(n))

                ' At the first segment that differs, the comparison is decided: a smaller s1
                ' returns False and a larger s1 leaves the loop to return True.
                If d1 < d2 Then
                    Return 0
                Else
                    Exit For

                End If

            Else
                'first object is not a number

                If net_segs_1(n) < net_segs_2(n) Then
                    Return 0
                Else
                    Exit For

                End If

            End If

        Next

        Return 1

    End Function

    ''' <summary>
    ''' Adds up the Length of every trace on the net, in the document's current unit.
    ''' </summary>
    Public Function get_total_length(ByVal net As MGCPCB.Net) As Double

        Dim traces As MGCPCB.Traces
        Dim this_trace As MGCPCB.Trace

        Dim total_length As Double = 0

        traces = net.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)

        For Each this_trace In traces

            total_length = total_length + this_trace.Length(MGCPCB.EPcbUnit.epcbUnitCurrent)

        Next

        Return total_length

    End Function

    ''' <summary>
    ''' Returns the net's own trace length plus the trace length of one neighbouring net. A
    ''' neighbour is a net on the far side of a component that has exactly two pins.
    ''' </summary>
    Public Function get_total_electrical_net_length(ByVal net As MGCPCB.Net) As Double

        Dim pins As MGCPCB.Pins
        Dim this_pin As MGCPCB.Pin
        Dim pins1 As MGCPCB.Pins
        Dim this_pin1 As MGCPCB.Pin
        Dim next_net As MGCPCB.Net

        Dim total_length1 As Double
        Dim total_length2 As Double
        total_length1 = 0
        total_length2 = 0

        Dim this_comp As MGCPCB.Component
        Dim traces1 As MGCPCB.Traces
        Dim this_trace1 As MGCPCB.Trace

        ' If reading the net's traces throws, total_length1 keeps whatever it had summed so far
        ' and rsz is not incremented. rsz therefore counts only the nets whose traces were all
        ' read without error.
        Try

            total_length1 = 0
            traces1 = net.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)

            For Each this_trace1 In traces1

                total_length1 = total_length1 + this_trace1.Length(MGCPCB.EPcbUnit.epcbUnitCurrent)

            Next

            rsz = rsz + 1

        Catch
        End Try

        pins = net.Pins(MGCPCB.EPcbSelectionType.epcbSelectAll)

        For Each this_pin In pins

            this_comp = this_pin.Component
            ' Pins("*") returns every pin of the component. Any component whose pin count is not
            ' exactly 2 is skipped.
            pins1 = this_comp.Pins("*")

            If pins1.Count <> 2 Then
                Continue For
            End If

            For Each this_pin1 In pins1

                next_net = this_pin1.Net

                ' The pin whose net name differs from this net is the other side of the component.
                ' The same-named pin is passed over.
                If next_net.Name <> net.Name Then

                    ' A neighbour net with more than 10 vias ends the scan of this component's
                    ' pins without adding anything.
                    If next_net.Vias(MGCPCB.EPcbSelectionType.epcbSelectAll).Count > 10 Then
                        Exit For
                    End If

                    ' This reset happens for each qualifying component, so the result carries the
                    ' length of the last such neighbour net rather than a sum over all of them.
                    total_length2 = 0

                    traces1 = next_net.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)

                    Dim d As Double

                    For Each this_trace1 In traces1

                        If this_trace1.IsValid Then

                            d = this_trace1.Length(MGCPCB.EPcbUnit.epcbUnitCurrent)

                            ' This test holds for every value, so every valid trace's length is
                            ' added. Invalid traces are only printed to the debug output.
                            If d <> 0.0 Or d = 0.0 Then


                                total_length2 = total_length2 + d


                            End If

                        Else

                            Debug.Print("trace on net " & net.Name & " is not valid")

                        End If

                    Next

                    ' One neighbour net per component is enough, so the pin loop stops after the
                    ' first one is measured.
                    Exit For

                End If

            Next

        Next

        get_total_electrical_net_length = total_length1 + total_length2

    End Function


    ''' <summary>
    ''' Calls Enumerator once for each top-level window through the Win32 EnumWindows call, then
    ''' returns the shared ActiveWindows collection.
    ''' </summary>
    Public Function set_focus_Expedition() As System.Collections.ObjectModel.Collection(Of IntPtr)
        EnumWindows(AddressOf Enumerator, 0)
        Return ActiveWindows
    End Function

    ''' <summary>
    ''' Brings forward each visible window whose title begins with "Expedition PCB". InStr returns 1
    ''' only for a match at the start, and 0 when there is no match.
    ''' </summary>
    Private Function Enumerator(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean

        Dim Title As String
        Dim TitleLen As Integer
        Dim entry As String

        ' GetWindowText writes into this preallocated buffer, and TitleLen is the size passed to
        ' it.
        Title = Space(32767)
        TitleLen = 32767

        If IsWindowVisible(hwnd) Then

            Call GetWindowText(hwnd, Title, TitleLen)

            entry = InStr(Title, "Expedition PCB")

            If entry = 1 Then

                Call SetForegroundWindow(hwnd)
                Call SetFocus(hwnd)

            End If

        End If

        ' Returning True keeps the enumeration going, so every matching window is raised in turn.
        Return True

    End Function

    Public Sub Cmd_exitClick(sender As Object, e As System.EventArgs) Handles cmd_exit.Click

        ' Clears go_run and sets quit before closing, and releases the reference held in mskeng.
        go_run = False
        quit = True

        mskeng = Nothing
        Me.Close()

    End Sub
 
    Public Sub Cmd_goClick(sender As Object, e As System.EventArgs) Handles cmd_go.Click

        go()

    End Sub

    Public Sub Chk_always_on_topCheckedChanged(sender As Object, e As System.EventArgs) Handles chk_always_on_top.CheckedChanged

        If chk_always_on_top.Checked Then

            Me.TopMost = True

        Else

            Me.TopMost = False

        End If

    End Sub

    Public Sub MainFormMouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        Exit Sub

    End Sub

    ''' <summary>
    ''' Runs two menu commands in order. First, nets that are only partly selected are added to the
    ''' select set, so the unlock that follows applies to each whole net.
    ''' </summary>
    Public Sub Lst_nameMouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
 
        Dim gui As MGCPCB.Gui

        gui = app.Gui
        gui.ProcessCommand("Edit->Add to Select Set->Partly Selected Nets", True)
        gui.ProcessCommand("Edit->Unlock", True)

    End Sub

    Public Sub Cmd_helpClick(sender As Object, e As System.EventArgs) Handles cmd_help.Click

        ' Prints the page counter and the rsz counter, which get_total_electrical_net_length
        ' advances, to the debug output.
        Debug.Print("pg is " & pg)
        Debug.Print("rsz is " & rsz)

        Dim s As String

        s = "The objective of this tool is to display the total length of each net in a group "
        s = s & "of selected nets.  Initially the nets are sorted by length, shortest to longest."
        s = s & vbCrLf & vbCrLf

        s = s & "The way to get it to work is to select a group of nets in the Expedition session "
        s = s & "window.  Then click the 'GO' button.  Selected net names and their corresponding "
        s = s & vbCrLf
        s = s & "lengths are displayed in the table."
        s = s & vbCrLf & vbCrLf

        s = s & "To sort by net name, click the column header, where the 'Net Name' text appears.  "
        s = s & "To sort by length again, click the 'Length' column header."
        s = s & vbCrLf & vbCrLf

        s = s & "Clicking on an individual net name in the table will select that net in the PCB. "
        s = s & "Double clicking a net will both select and unlock the entire net.  Right clicking "
        s = s & vbCrLf
        s = s & "will unselect the net and lock it.  This can be useful when you are "
        s = s & "tuning a lot of nets and need to lock them down after tuning to length."
        s = s & vbCrLf & vbCrLf
        
        s = s & "To update the table after making some changes, click the 'Refresh' button."
        MsgBox(s)

    End Sub

    Public Sub Cmd_refreshClick(sender As Object, e As System.EventArgs)

        ' Only clears the shared go_run flag in Automation_Module.
        Automation_Module.go_run = False

    End Sub

    Public Sub Lbl_left_textDoubleClick(sender As Object, e As System.EventArgs)

    End Sub

    Public Sub Button1Click(sender As Object, e As System.EventArgs)

    End Sub

    Public Sub Cmd_lock_netsClick(sender As Object, e As System.EventArgs)

        lock_nets()

    End Sub

    Public Sub Cmd_unlock_serverClick(sender As Object, e As System.EventArgs)

        ' Releases the automation server lock and then saves the document.
        app.UnlockServer(True)
        doc.Save()

    End Sub

    ''' <summary>
    ''' Fills the via fields from the padstack chosen in the combo box, spanning layer 1 through the
    ''' document's layer count, and then recalculates.
    ''' </summary>
    Public Sub Cbo_select_viaSelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cbo_select_via.SelectedIndexChanged
 
        Dim hd As Double
        Dim padsdiameter As Double
        Dim hole As MGCPCB.Hole
        Dim holes As MGCPCB.Holes
        Dim pad As MGCPCB.Pad
        Dim pads As MGCPCB.Pads
        Dim padstack As MGCPCB.Padstack
        Dim via_name As String
        Dim geoms As MGCPCB.Geometries
        Dim this_geom As MGCPCB.Geometry

        via_name = cbo_select_via.Text

        span_start = 1
        span_end = doc.LayerCount

        padstack = doc.PutPadstack(span_start, span_end, via_name, False, False)

        holes = padstack.Holes

        ' When the padstack has several holes, the last one's diameter, rounded to 3 decimals, is
        ' kept.
        For Each hole In holes

            hd = Math.Round(hole.Diameter(MGCPCB.EPcbUnit.epcbUnitCurrent), 3)

        Next

        pads = padstack.Pads(0)

        For Each pad In pads

            ' Only circular pad geometry on layer 1 is read, and the diameter is twice CircleR. A
            ' padstack with no circle there leaves padsdiameter at 0.
            If pad.Layer = 1 Then

                geoms = pad.Geometries

                For Each this_geom In geoms

                    If this_geom.IsCircle Then

                        padsdiameter = Math.Round(this_geom.CircleR(MGCPCB.EPcbUnit.epcbUnitCurrent) * 2, 3)

                    End If
                Next

            End If

        Next

        txt_via_diameter.Text = hd
        txt_via_pad_diameter.Text = padsdiameter

        ' The unit text follows the document's current unit. Any unit not listed leaves
        ' cbo_via_diameter_units as it was.
        Select Case doc.CurrentUnit

            Case MGCPCB.EPcbUnit.epcbUnitMils

                cbo_via_diameter_units.Text = "th"

            Case MGCPCB.EPcbUnit.epcbUnitInch

                cbo_via_diameter_units.Text = "in"

            Case MGCPCB.EPcbUnit.epcbUnitMM

                cbo_via_diameter_units.Text = "mm"


            Case MGCPCB.EPcbUnit.epcbUnitUM

                cbo_via_diameter_units.Text = "um"

        End Select

        update_calculations()

    End Sub


    ''' <summary>
    ''' Unlike the other numeric boxes, this one does not turn commas into dots.
    ''' </summary>
    Public Sub Txt_via_diameterTextChanged(sender As Object, e As System.EventArgs) Handles txt_via_diameter.TextChanged

        Dim sb As StringBuilder


        sb = New StringBuilder
        sb.Length = 0
        If txt_via_diameter.Text = "" Then Exit Sub
        sb.Append(txt_via_diameter.Text)

        ' When the check fails, the last typed character is removed. Writing the shorter text back
        ' raises TextChanged again, so the trimmed value goes through this handler once more.
        If Not verify_numeric_input(txt_via_diameter) Then
            sb.Length = sb.Length - 1
            txt_via_diameter.Text = sb.ToString
        End If

        update_calculations()
        ' Setting Text moves the caret to the start, so it is put back at the end to allow further
        ' typing.
        txt_via_diameter.Select(txt_via_diameter.Text.Length, 0)

    End Sub

    Public Sub Txt_trace_widthTextChanged(sender As Object, e As System.EventArgs) Handles txt_trace_width.TextChanged

        Dim sb As StringBuilder


        sb = New StringBuilder
        sb.Length = 0

        ' A comma is turned into a dot before validation, so "0,2" is checked as "0.2".
        txt_trace_width.Text = txt_trace_width.Text.Replace(",", ".")
        txt_trace_width.Select(txt_trace_width.Text.Length, 0)

        If txt_trace_width.Text = "" Then Exit Sub
        ' A lone "." is left alone, because the user may still be typing a decimal such as ".5".
        If txt_trace_width.Text = "." Then Exit Sub

        sb.Append(txt_trace_width.Text)

        If Not verify_numeric_input(txt_trace_width) Then
            sb.Length = sb.Length - 1
            txt_trace_width.Text = sb.ToString
        End If

        txt_trace_width.Select(txt_trace_width.Text.Length, 0)
        If txt_trace_width.Text = "" Then Exit Sub

        Dim trw As Double

        trw = CDbl(txt_trace_width.Text)

        ' The unit entry is picked from the size of the value, and the cases are tested top to
        ' bottom. For example, 100 selects index 3, 0.01 selects index 1 (it matches < 0.05 before
        ' < 1), 0.2 selects index 2, and 5 selects index 0.
        Select Case trw

            Case Is > 50
                cbo_trace_width_units.SelectedIndex = 3
            Case Is < 0.05
                cbo_trace_width_units.SelectedIndex = 1
            Case Is < 1
                cbo_trace_width_units.SelectedIndex = 2
            Case Else
                cbo_trace_width_units.SelectedIndex = 0
        End Select


        do_units_conversion()

        update_calculations()


    End Sub

    Public Sub Txt_trace_plane_gapTextChanged(sender As Object, e As System.EventArgs) Handles txt_trace_plane_gap.TextChanged
 
        Dim sb As StringBuilder


        sb = New StringBuilder
        sb.Length = 0

        txt_trace_plane_gap.Text = txt_trace_plane_gap.Text.Replace(",", ".")
        txt_trace_plane_gap.Select(txt_trace_plane_gap.Text.Length, 0)

        If txt_trace_plane_gap.Text = "" Then Exit Sub
        If txt_trace_plane_gap.Text = "." Then Exit Sub

        sb.Append(txt_trace_plane_gap.Text)

        If Not verify_numeric_input(txt_trace_plane_gap) Then
            sb.Length = sb.Length - 1
            txt_trace_plane_gap.Text = sb.ToString
        End If

        txt_trace_plane_gap.Select(txt_trace_plane_gap.Text.Length, 0)
        If txt_trace_plane_gap.Text = "" Then Exit Sub

        Dim trw As Double

        trw = CDbl(txt_trace_plane_gap.Text)

        ' Uses the same magnitude thresholds as the trace width field, applied to the gap's unit
        ' list.
        Select Case trw

            Case Is > 50
                cbo_trace_plane_gap_units.SelectedIndex = 3
            Case Is < 0.05
                cbo_trace_plane_gap_units.SelectedIndex = 1
            Case Is < 1
                cbo_trace_plane_gap_units.SelectedIndex = 2
            Case Else
                cbo_trace_plane_gap_units.SelectedIndex = 0
        End Select

        do_units_conversion()

        update_calculations()

    End Sub

    Public Sub Txt_xTextChanged(sender As Object, e As System.EventArgs) Handles txt_x.TextChanged
 
        Dim sb As StringBuilder


        txt_x.Text = txt_x.Text.Replace(",", ".")
        txt_x.Select(txt_x.Text.Length, 0)

        If txt_x.Text = "" Then Exit Sub
        If txt_x.Text = "." Then Exit Sub

        sb = New StringBuilder
        sb.Length = 0
        sb.Append(txt_x.Text)

        If Not verify_numeric_input(txt_x) Then
            sb.Length = sb.Length - 1
            txt_x.Text = sb.ToString
        End If

        txt_x.Select(txt_x.Text.Length, 0)
        If txt_x.Text = "" Then Exit Sub

        ' Only a value that passes the check is stored into the shared via_spacing_long.
        via_spacing_long = CDbl(txt_x.Text)
        Debug.Print("via_spacing_long is " & via_spacing_long)

    End Sub

    Public Sub Txt_yTextChanged(sender As Object, e As System.EventArgs) Handles txt_y.TextChanged

        Dim sb As StringBuilder

        txt_y.Text = txt_y.Text.Replace(",", ".")
        txt_y.Select(txt_y.Text.Length, 0)

        If txt_y.Text = "" Then Exit Sub
        If txt_y.Text = "." Then Exit Sub

        sb = New StringBuilder
        sb.Length = 0

        sb.Append(txt_y.Text)

        If Not verify_numeric_input(txt_y) Then

            ' The guard keeps an empty builder from having its length set to -1.
            If sb.Length > 0 Then
                sb.Length = sb.Length - 1
            End If

            txt_y.Text = sb.ToString
        End If

        txt_y.Select(txt_y.Text.Length, 0)
        If txt_y.Text = "" Then Exit Sub

        via_spacing_wide = CDbl(txt_y.Text)

    End Sub

    Public Sub Cmd_apply_resultsClick(sender As Object, e As System.EventArgs)

        apply_results()

    End Sub
 
    ''' <summary>
    ''' Builds the work lists for via stitching from the selection. Each net gets one representative
    ''' trace or conductive area. Nets that have a diff pair are joined with their partner into a
    ''' trace_pair, and the two groups then go to separate stitching routines inside one
    ''' transaction.
    ''' </summary>
    Public Sub Cmd_add_viasClick(sender As Object, e As System.EventArgs) Handles cmd_add_vias.Click
 
        Dim new_trace_pair As trace_pair
        Dim pair_all As New List(Of trace_pair)

        Dim traces As MGCPCB.Traces
        Dim this_trace As MGCPCB.Trace
        Dim this_trace1 As MGCPCB.Trace
        Dim trace_list1 As New List(Of MGCPCB.Trace)
        Dim nets_list As New List(Of MGCPCB.Trace)
        Dim cshapes As MGCPCB.ConductiveAreas
        Dim this_cshape As MGCPCB.ConductiveArea
        Dim cshapes_list As New List(Of MGCPCB.ConductiveArea)
        Dim DiffPair As MGCPCB.Net

        Dim net_list_x As New List(Of String)

        ' The 0 layer argument, together with the selection flag, limits the traces to those the
        ' user has selected.
        traces = doc.Traces(MGCPCB.EPcbSelectionType.epcbSelectSelected, 0)
        cshapes = doc.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectSelected)

        pair_all.Clear()
        trace_list1.Clear()
        cshapes_list.Clear()
        net_list_x.Clear()

        For Each this_trace In traces

            ' active_layer is overwritten on every pass, so it ends up holding the layer of the
            ' last trace or conductive area read.
            active_layer = this_trace.Layer

            ' net_list_x records each net already seen, so nets_list keeps only the first selected
            ' trace found on each net.
            If Not net_list_x.Contains(this_trace.Net.Name) Then
                net_list_x.Add(this_trace.Net.Name)

                Debug.Print("adding " & this_trace.Net.Name & " to nets_list")

                nets_list.Add(this_trace)

            End If
        Next

        For Each this_cshape In cshapes

            active_layer = this_cshape.Layer

            ' A conductive area is used only when its net has no selected trace and no earlier
            ' area.
            If net_list_x.Contains(this_cshape.Net.Name) Then
                Continue For
            Else
                net_list_x.Add(this_cshape.Net.Name)


                cshapes_list.Add(this_cshape)

            End If

        Next

        For Each this_trace In nets_list

            ' When a pair was built, its partner net was removed from net_list_x. That makes the
            ' partner's own representative trace skipped here, so no pair is added twice.
            If Not net_list_x.Contains(this_trace.Net.Name) Then
                Continue For
            End If

            DiffPair = Nothing
            DiffPair = this_trace.Net.DiffPair

            If DiffPair Is Nothing Then

                trace_list1.Add(this_trace)

            Else


                new_trace_pair = New trace_pair
                new_trace_pair.trace_1 = this_trace
                new_trace_pair.net_1 = this_trace.Net.Name
                net_list_x.Remove(this_trace.Net.Name)


                ' All selected traces are scanned for the partner net, and the last match becomes
                ' trace_2. If the partner has no selected trace, trace_2 and net_2 stay unset.
                For Each this_trace1 In traces

                    If this_trace1.Net.Name = DiffPair.Name Then

                        new_trace_pair.trace_2 = this_trace1
                        new_trace_pair.net_2 = this_trace1.Net.Name
                        net_list_x.Remove(this_trace1.Net.Name)

                    End If


                Next

                add_to_pairs_list(pair_all, new_trace_pair)
            End If

        Next


        Debug.Print("traces_list.count: " & nets_list.Count)
        Debug.Print("cshapes_list.count is : " & cshapes_list.Count)

        ' Both stitching routines run inside one transaction with DRC off. Any exception closes it
        ' with False instead of True and reports the message.
        Try

            If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then


                If trace_list1.Count > 0 Or cshapes_list.Count > 0 Then
                    'add stitching vias to non differential pair nets
                    add_stitching_vias(trace_list1, cshapes_list)

                End If

                'add stitching vias to differential pair nets
                If pair_all.Count > 0 Then
                    add_stitching_vias_to_diff_pairs(pair_all)

                End If

                doc.TransactionEnd(True)

            End If

        Catch ex As Exception
            doc.TransactionEnd(False)
            lbl_status.Text = "Adding stitching vias failed: " & ex.Message
            Application.DoEvents()
            Exit Sub

        End Try

        lbl_status.Text = "Done adding stitching vias."
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Appends the pair to the list that is passed in.
    ''' </summary>
    Public Sub add_to_pairs_list(ByRef pairs_list As List(Of trace_pair), ByVal trace_pair As trace_pair)

        pairs_list.Add(trace_pair)

    End Sub

    Public Sub Rb_drc_onCheckedChanged(sender As Object, e As System.EventArgs) Handles rb_drc_on.CheckedChanged

        ' Both radio buttons feed the same evaluation, so it runs whichever one changes.
        evaluate_drc_status()

    End Sub

    Public Sub Rb_drc_offCheckedChanged(sender As Object, e As System.EventArgs) Handles rb_drc_off.CheckedChanged

        evaluate_drc_status()

    End Sub
 
    Public Sub Cmd_add_plane_obstruct_to_traceClick(sender As Object, e As System.EventArgs) Handles cmd_add_plane_obstruct_to_trace.Click

        ' Hands the click straight to add_plane_obstruct_to_trace.
        add_plane_obstruct_to_trace()
    End Sub

End Class
