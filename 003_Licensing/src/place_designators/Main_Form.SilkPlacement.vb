' Places silkscreen reference-designator text for the components on one board side.
' process_silk_designators walks SortedComponents and calls get_extents_for_silktxt to fill the
' shared minx/maxx/miny/maxy extents. It sets up each silkscreen text and passes texts that match
' the component's RefDes to movesilktext. movesilktext derives a descending height range from the
' part area, then tries candidate spots through silk_basic_place_horizontal and the scan
' functions. Each of these moves the shared TextRect and asks check_silk_text to accept it, and
' the first accepted TextRect is copied onto the text. Texts that find no spot are listed in
' need_to_fix and either centred on the part or parked by move_silk_text_to_origin.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports MGCPCB
Imports VB = Microsoft.VisualBasic
Imports System.Diagnostics
Imports System.Math
Imports System.Runtime.InteropServices
Imports Licensing

Namespace place_designators
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Call once per side value; components on the other side are passed over but still counted in
    ''' the progress shown.
    ''' </summary>
    Sub process_silk_designators(ByVal side As Integer)

        'this subroutine is called separately for each side and only handles the components
        'placed on that side.

        Dim innerbbox(3) As Double
        Dim outerbbox(3) As Double
        Dim bb(1) As Double
        Dim fabtxts As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        Dim fabgfxs As FabricationLayerGfxs
        Dim i, orientation As Integer

        Dim mygui = CadAutomation.CadApplication.Gui
        Dim mydispCtrl As DisplayControl
        Dim myview = CadAutomation.ActiveDocument.ActiveView
        mydispCtrl = myview.DisplayControl
        Dim c0, c1 As Integer
        ' c1 is the denominator for the status text and progress bar; c0 counts components as they
        ' finish.
        c1 = SortedComponents.Count
        c0 = 0


        obj_mode = 1
        Dim prop1 As [Property]


        For i = 0 To SortedComponents.Count - 1 'process silk text objects, which can have at most 1 component reference.

            ' terminate is checked once per component, so a stop request takes effect between
            ' components, never inside one.
            If terminate Then
                silk_auto_place_terminated()
                Exit Sub
            End If

            comp = CadAutomation.ActiveDocument.FindComponent(SortedComponents(i))
            ' InStr returning 1 means the RefDes starts with "--"; such components are skipped
            ' without touching progress.
            If InStr(1, comp.RefDes, "--") = 1 Then
                GoTo getout1
            End If

            'disable automatic refdes management - 6/4/2014
            If reflist_to_preserve.Contains(parse_refdes_text(comp.RefDes)) Then
                GoTo getout1
            End If

            If comp.Side = side Then

                fabgfxs = comp.FabricationLayerGfxs(EPcbFabricationType.epcbFabAll, EPcbSelectionType.epcbSelectAll, EPcbSide.epcbSideTopOrBottom)
                ' get_extents_for_silktxt fills the shared minx/maxx/miny/maxy that the
                ' orientation test below, movesilktext and the scan functions all read, so it must
                ' run before any of them.
                get_extents_for_silktxt(comp)
                ' A part 40 wide and 100 tall gives orientation 0 (rotated text); a part as wide
                ' as it is tall or wider gives 1 (0 degrees).
                If (maxx - minx) < (maxy - miny) Then
                    orientation = 0
                Else
                    orientation = 1
                End If

                fabtxts = comp.FabricationLayerTexts(EPcbFabricationType.epcbFabAll, EPcbSelectionType.epcbSelectAll, EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtxts

                    'check for attribute COMPTEXT_MANUAL_POSITION - skip if this object has that
                    'attribute

                    For Each prop1 In fabtxt.Properties
                        ' A COMPTEXT_MANUAL_POSITION property skips this text entirely, whatever
                        ' its value; movesilktext can set it on texts it places.
                        If prop1.Name = "COMPTEXT_MANUAL_POSITION" Then
                            GoTo getout3
                        End If
                    Next prop1

                    If fabtxt.Type = EPcbFabricationType.epcbFabSilkscreen Then

                        ' Silkscreen text other than the RefDes only gets the configured font and
                        ' a stroke width derived from its current height; it is not moved.
                        If (fabtxt.TextString <> comp.RefDes) Then
                            Try
                                fabtxt.Format.Font = silkfont_str
                            Catch ex As Exception
                                ' A missing font ends the application whichever button is pressed.
                                Dim str1 As String = "cannot access the silkscreen font" & VB.Constants.vbCr & "please install this font"
                                Dim userquery As MsgBoxResult = MsgBox(str1, MsgBoxStyle.OkCancel)
                                System.Windows.Forms.Application.Exit()
                            End Try

                            fabtxt.Format.Width(EPcbUnit.epcbUnitCurrent) = set_stroke_width(fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent), "")
                        Else


                            ' The RefDes text is first centred on the part with centre
                            ' justification, which the TextRect centre coordinates used later rely
                            ' on.
                            fabtxt.Move((minx + maxx) / 2, (miny + maxy) / 2, EPcbUnit.epcbUnitCurrent)
                            fabtxt.Format.HorizontalJust = EPcbHorizontalJustification.epcbJustifyHCenter
                            fabtxt.Format.VerticalJust = EPcbVerticalJustification.epcbJustifyVCenter

                            ' Orientation 0 (taller part) turns the text 90 degrees on top and 270
                            ' on the bottom so it reads the same way once mirrored.
                            If orientation = 1 Then
                                fabtxt.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 0
                            Else
                                If comp.Side = EPcbSide.epcbSideTop Then
                                    fabtxt.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 90
                                Else
                                    fabtxt.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 270
                                End If
                            End If

                            ' Bottom-side silkscreen is mirrored so it reads correctly from below.
                            If comp.Side = EPcbSide.epcbSideTop Then
                                fabtxt.Format.Mirrored = 0
                            Else
                                fabtxt.Format.Mirrored = 1
                            End If


                            Try
                                fabtxt.Format.Font = silkfont_str
                            Catch ex As Exception
                                Dim str1 As String = "cannot access the silkscreen font" & VB.Constants.vbCr & "please install this font"
                                MsgBox(str1, MsgBoxStyle.OkCancel)
                                System.Windows.Forms.Application.Exit()
                            End Try

                            movesilktext(fabtxt, orientation, comp.Side)
                        End If
                    End If
getout3:
                Next

            End If

            ' Components on the other side also reach here, so c0 reaches c1 unless some were
            ' skipped by the checks above.
            c0 += 1
            status_value = "placing silkscreen text - processing " & c0 & " of " & c1 & " items, " & need_to_fix.Count() & " item(s) need to be fixed by operator"
            ' Control.Invoke runs set_status on the label's UI thread.
            _statusLabel.Invoke(New set_status_value(AddressOf set_status), status_value)

            'added pb
            pb_value = Int(c0 / c1 * 100)
            pb_status.Invoke(New set_pb_value(AddressOf set_pb), pb_value)
            ' DoEvents lets the form repaint and react between components.
            System.Windows.Forms.Application.DoEvents()
getout1:
            comp = Nothing

        Next

        'added pb
        pb_value = 0
        ' The bar is reset to zero once the side is done.
        pb_status.Invoke(New set_pb_value(AddressOf set_pb), pb_value)

    End Sub


    ''' <summary>
    ''' Relies on minx/maxx/miny/maxy already holding this part's extents; prt_orient is not read
    ''' here.
    ''' </summary>
    Sub movesilktext(ByVal fabtxt_obj As FabricationLayerText, ByVal prt_orient As Integer, ByVal side As Integer)
        ' Moves a silk screen ref des designator text to optimize the placement.

        Dim w, h, xctr, yctr, area_calc As Double
        Dim chgsides As Boolean
        Dim tempobj_angle, j, refdes_ht_steps As Integer
        Dim parent_comp As Component
        Dim arlist As New ArrayList
        Dim fabtxt_name As String = fabtxt_obj.UniqueId
        Dim newx, newy, unit_size As Double
        Dim msgstr As String
        Dim refdes1, refdes2, refdes2_parsed As String

        ' Every case equals 0.1 mil (0.1 mil = 0.0001 in = 0.00254 mm = 2.54 um); any other unit
        ' leaves unit_size at 0.
        Select Case CadAutomation.ActiveDocument.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                unit_size = 0.1
            Case EPcbUnit.epcbUnitInch
                unit_size = 0.0001
            Case EPcbUnit.epcbUnitMM
                unit_size = 0.00254
            Case EPcbUnit.epcbUnitUM
                unit_size = 2.54
        End Select

        Dim maxd, ydim, xdim As Double
        ' The stroke width starts at a tenth of that, 0.01 mil.
        Dim stroke_width As Double = unit_size / 10

        tempobj_angle = fabtxt_obj.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees)
        refdes1 = parse_refdes_text(fabtxt_obj.TextString)

        refdes2 = fabtxt_obj.TextString
        refdes2_parsed = parse_refdes_text(refdes2)


        'Mod 1/6/11 - add support for reflist_to_preserve
        If reflist_to_move.Contains(refdes1) = False Then
            If reflist_to_preserve.Contains(refdes1) = False Then
                newx = fabtxt_obj.PositionX(EPcbUnit.epcbUnitCurrent)
                newy = fabtxt_obj.PositionY(EPcbUnit.epcbUnitCurrent)
                GoTo getout0
            End If
        End If

        fabtxt_obj_name = fabtxt_obj.Name

        ydim = maxx - minx
        xdim = maxy - miny
        If ydim > xdim Then
            maxd = xdim
        Else
            maxd = ydim
        End If
        ' area_factor scales the starting height by part size: area 300, min_area 100 and
        ' area_average 400 give (300 - 100) / 400 = 0.5.
        area_calc = Round((maxx - minx) * (maxy - miny))
        area_factor = (area_calc - min_area) / (area_average)
        ' The clamps below keep the factor in 0.1 to 1, and a part of exactly minimum area gets 1.
        If area_calc = min_area Then
            area_factor = 1
        End If
        If area_factor > 1 Then 'disable this in case the areas are really different
            area_factor = 1
        End If
        If area_factor < 0.1 Then 'cap the minimum value - disable area_factor
            area_factor = 0.1
        End If

        ' Example: min 20, stored start 60, factor 0.5 gives 20 + 40 * 0.5 + 5 = 45. The result is
        ' written back to the shared field, so the next text starts from it; the two text boxes
        ' then cap and floor it.
        silk_refdes_ht_start = min_silk_refdes_ht + ((silk_refdes_ht_start - min_silk_refdes_ht) * area_factor) + 5
        If silk_refdes_ht_start > CDbl(txt_silk_refdes_ht_start.Text) Then
            silk_refdes_ht_start = CDbl(txt_silk_refdes_ht_start.Text)
        End If

        If silk_refdes_ht_start < CDbl(MinSilkRefdesHeightBox.Text) Then
            silk_refdes_ht_start = CDbl(MinSilkRefdesHeightBox.Text)
        End If

        ' With start 45 and min 20, Int(25 / 5) = 5; at least 3 steps are used. The negated value
        ' becomes the For step, so the loops go 45, 40, ... 20.
        refdes_ht_steps = Int((silk_refdes_ht_start - min_silk_refdes_ht) / 5)
        If refdes_ht_steps < 3 Then
            refdes_ht_steps = 3
        End If
        refdes_ht_steps = 0 - refdes_ht_steps


        If chk_silk_hide_managed_block_names.Checked = True Then
            msgstr = refdes2
            ' "R12[BLK7]" becomes "R12??". The original text is parked by move_silk_text_to_origin
            ' and a new silkscreen text is created in its place; test points get no parent, other
            ' parts keep the same parent.
            If InStr(msgstr, "[BLK") > 0 Then
                msgstr = msgstr.Substring(0, InStr(msgstr, "[BLK") - 1) + "??"
                newx = fabtxt_obj.PositionX(EPcbUnit.epcbUnitCurrent)
                newy = fabtxt_obj.PositionY(EPcbUnit.epcbUnitCurrent)
                Call move_silk_text_to_origin(fabtxt_obj, newx, newy)

                parent_comp = fabtxt_obj.Parent
                If parent_comp.Type = EPcbComponentType.epcbCompTestPoint Then
                    fabtxt_obj = CadAutomation.ActiveDocument.PutFabricationLayerText(msgstr, newx, newy, EPcbFabricationType.epcbFabSilkscreen, fabtxt_obj.Side, unit_size, False, stroke_width, fabtxt_obj.Format.Font, CType(0, EPcbTextAttr), EPcbHorizontalJustification.epcbJustifyHCenter, EPcbVerticalJustification.epcbJustifyVCenter, Nothing, EPcbUnit.epcbUnitCurrent, EPcbAngleUnit.epcbAngleUnitDegrees)
                Else
                    fabtxt_obj = CadAutomation.ActiveDocument.PutFabricationLayerText(msgstr, newx, newy, EPcbFabricationType.epcbFabSilkscreen, fabtxt_obj.Side, unit_size, False, stroke_width, fabtxt_obj.Format.Font, CType(0, EPcbTextAttr), EPcbHorizontalJustification.epcbJustifyHCenter, EPcbVerticalJustification.epcbJustifyVCenter, fabtxt_obj.Parent, EPcbUnit.epcbUnitCurrent, EPcbAngleUnit.epcbAngleUnitDegrees)
                End If
                ' The new text is tagged COMPTEXT_MANUAL_POSITION so later runs skip it; placement
                ' below then works on the new object.
                Dim pp As [Property] = fabtxt_obj.PutProperty("COMPTEXT_MANUAL_POSITION", True)
            End If
        End If

        Debug.Print("------------------------------------------")


        fabtxt_obj.Format.AspectRatio = aspect_ratio


        'start with mode 5.5, text at 0 degrees
        mode = 5.5
        ' Text is set to 0 degrees before get_rekt so TextRect is built for horizontal text; its
        ' height and width are then set to the 0.1 mil unit while positions are searched.
        fabtxt_obj.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 0
        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        fabtxt_obj.Format.Height(EPcbUnit.epcbUnitCurrent) = unit_size
        fabtxt_obj.Format.Width(EPcbUnit.epcbUnitCurrent) = stroke_width

        ' First pass: at each height from largest to smallest, try the four spots beside the part
        ' with horizontal text.
        For j = silk_refdes_ht_start To min_silk_refdes_ht Step refdes_ht_steps
            TextRect.Height = j
            Call resize_rct()

            If silk_basic_place_horizontal(fabtxt_name) = True Then
                GoTo place_it
            End If

        Next

        'try method 2 - text rotated to 90 degrees
        mode = 6
        ' Second pass repeats the same heights with TextRect turned to 90 degrees for this side.
        Call rotate_rct_to_90(side)

        For j = silk_refdes_ht_start To min_silk_refdes_ht Step refdes_ht_steps
            TextRect.Height = j
            Call resize_rct()

            If silk_basic_place_horizontal(fabtxt_name) = True Then
                GoTo place_it
            End If

        Next

        Debug.Print("moving to in board scan")
        ' The floor keeps the scan loop below from running when the start height has fallen under
        ' the minimum.
        If silk_refdes_ht_start < min_silk_refdes_ht Then
            silk_refdes_ht_start = min_silk_refdes_ht
        End If

        If quadrant_only = False Then

            ' For each height the scans start in the text's original orientation (tempobj_angle)
            ' and, if all five fail, toggle once via chgsides and rerun label5a before moving to
            ' the next smaller height.
            For j = silk_refdes_ht_start To min_silk_refdes_ht Step refdes_ht_steps

                If tempobj_angle = 0 Then
                    Call rotate_rct_to_0()
                Else
                    Call rotate_rct_to_90(side)
                End If

                chgsides = False
                TextRect.Height = j
                Call resize_rct()

label5a:
                mode = 7
                If silk_scan_bottom(fabtxt_name) = True Then
                    GoTo place_it
                End If

                mode = 8
                If silk_scan_right(fabtxt_name) = True Then
                    GoTo place_it
                End If

                mode = 9
                If silk_scan_left(fabtxt_name) = True Then
                    GoTo place_it
                End If

                mode = 10
                If silk_scan_top(fabtxt_name) = True Then
                    GoTo place_it
                End If

                mode = 11
                If silk_scan_cross(fabtxt_name) = True Then
                    GoTo place_it
                End If

                If chgsides = True Then
                    chgsides = False
                    GoTo getout2
                End If

                ' TextRect.Offset holds the current rotation in degrees, so 0 switches to 90 and
                ' anything else back to 0.
                If TextRect.Offset = 0 Then
                    Call rotate_rct_to_90(side)
                Else
                    Call rotate_rct_to_0()
                End If

                Debug.Print("switching sides in orientation mode " & mode)
                chgsides = True
                GoTo label5a

getout2:
            Next


        End If

        ' Last try: check_silk_text is run on the position TextRect was left at, with pass_check
        ' cleared.
        mode = 12
        pass_check = False
        If check_silk_text(fabtxt_name, "overlapping another silk object") = True Then
            GoTo place_it
        End If

        ' need_to_fix stays free of duplicates and feeds the count in the status text; the list
        ' box entry below is added on every failure.
        If need_to_fix.Contains(refdes2) = False Then
            need_to_fix.Add(refdes2)
        End If

        lst_need_to_fix.Invoke(New set_list_item_value(AddressOf add_list_item), fabtxt_obj.TextString.ToString)

        ' With on_failure_use_defaults the text is centred on the part at 0 degrees and minimum
        ' height, with width min_silk_refdes_ht * stroke_factor; otherwise it goes to
        ' move_silk_text_to_origin at its current position.
        If on_failure_use_defaults Then
            xctr = (minx + maxx) / 2
            yctr = (miny + maxy) / 2
            w = (maxx - minx) / 2
            h = (maxy - miny) / 2
            newx = xctr
            newy = yctr
            fabtxt_obj.Move(newx, newy, EPcbUnit.epcbUnitCurrent)
            fabtxt_obj.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 0
            fabtxt_obj.Format.Height(EPcbUnit.epcbUnitCurrent) = min_silk_refdes_ht
            fabtxt_obj.Format.Width(EPcbUnit.epcbUnitCurrent) = min_silk_refdes_ht * stroke_factor
            Exit Sub
        Else
            GoTo getout0
        End If

' Reached only after a check_silk_text call returned True, so TextRect holds the accepted centre,
' height and rotation.
place_it:

        ' TextRect.CenterX and CenterY are centres, which match the centre justification set on the text.
        fabtxt_obj.PositionX(EPcbUnit.epcbUnitCurrent) = TextRect.CenterX
        fabtxt_obj.PositionY(EPcbUnit.epcbUnitCurrent) = TextRect.CenterY
        fabtxt_obj.Format.Height(EPcbUnit.epcbUnitCurrent) = TextRect.Height
        ' Stroke width comes from the final height and the parsed refdes.
        stroke_width = set_stroke_width(TextRect.Height, refdes2_parsed)

        ' Texts starting with "COMMA", case-insensitive, get double the stroke width.
        If InStr(UCase(fabtxt_obj.TextString), "COMMA") = 1 Then
            fabtxt_obj.Format.Width(EPcbUnit.epcbUnitCurrent) = stroke_width * 2
        Else
            fabtxt_obj.Format.Width(EPcbUnit.epcbUnitCurrent) = stroke_width
        End If

        fabtxt_obj.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = TextRect.Offset

        ' With lock_when_placed the placed text is tagged so process_silk_designators skips it on
        ' later runs.
        If lock_when_placed = True Then
            fabtxt_obj.PutProperty("COMPTEXT_MANUAL_POSITION", True)
        End If

        Exit Sub

' Parks the text at newx/newy, or on the part's first pin when one is found.
getout0:
        Call move_silk_text_to_origin(fabtxt_obj, newx, newy)

    End Sub

    ''' <summary>
    ''' x and y are only the fallback position; the text also shrinks to 0.1 mil height, 0.01 mil
    ''' width and 0 degrees, in any unit listed below.
    ''' </summary>
    Sub move_silk_text_to_origin(ByVal fabtxt_obj As FabricationLayerText, ByVal x As Double, ByVal y As Double)
        Dim comp_pins As Pins
        Dim comp_pin As Pin
        Dim arlist As New ArrayList
        Dim minname As String
        'move to the first pin by name
        Dim unit_size As Double

        Select Case CadAutomation.ActiveDocument.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                unit_size = 0.1
            Case EPcbUnit.epcbUnitInch
                unit_size = 0.0001
            Case EPcbUnit.epcbUnitMM
                unit_size = 0.00254
            Case EPcbUnit.epcbUnitUM
                unit_size = 2.54
        End Select

        Dim min_silktxt_width As Double = unit_size / 10
        Dim comp As Component

        Try
            comp = fabtxt_obj.Parent
            ' Texts with no parent component stay at the given x and y.
            If comp IsNot Nothing Then 'comp not nothing - use the first pin of the comp
                comp_pins = comp.Pins("??")
                arlist.Clear()
                For Each comp_pin In comp_pins
                    arlist.Add(comp_pin.Name)
                Next
                ' After an alphanumeric sort, item 0 is the lowest pin name. A part with no pins
                ' makes arlist.Item(0) throw, and the Catch keeps the given x and y.
                quicksort_arrlist_alphanumeric(arlist, 0, arlist.Count - 1, 1) 'sort by name using aplhanumeric sort
                minname = arlist.Item(0)

                ' If several pins share the lowest name, the last one found sets the position.
                For Each comp_pin In comp_pins
                    If comp_pin.Name = minname Then
                        x = comp_pin.PositionX(EPcbUnit.epcbUnitCurrent)
                        y = comp_pin.PositionY(EPcbUnit.epcbUnitCurrent)
                    End If
                Next
            Else
            End If
        Catch ex As Exception
            'do nothing
        End Try

        fabtxt_obj.Move(x, y, EPcbUnit.epcbUnitCurrent)
        fabtxt_obj.Format.Height(EPcbUnit.epcbUnitCurrent) = unit_size
        fabtxt_obj.Format.Width(EPcbUnit.epcbUnitCurrent) = min_silktxt_width
        fabtxt_obj.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 0

    End Sub

    ''' <summary>
    ''' Tries left, right, top and bottom of the part in that order, returning True on the first
    ''' spot check_silk_text accepts. TextRect is left at that spot for place_it; on failure it is
    ''' left at the bottom spot.
    ''' </summary>
    Function silk_basic_place_horizontal(ByVal id As String) As Boolean

        Dim cx2, cy2 As Double
        Dim xctr, yctr, w, h As Double

        ' Centre and half-extents of the part, from the shared extents.
        xctr = (minx + maxx) / 2
        yctr = (miny + maxy) / 2
        w = (maxx - minx) / 2
        h = (maxy - miny) / 2

        'left side, vertically centered
        cx2 = xctr - w - TextRect.x - gap
        cy2 = yctr
        TextRect.CenterX = cx2
        TextRect.CenterY = cy2
        If check_silk_text(id, "basic") = True Then
            Return (True)
        End If

        'right side, vertically centered
        cx2 = xctr + w + TextRect.x + gap
        cy2 = yctr
        TextRect.CenterX = cx2
        TextRect.CenterY = cy2
        If check_silk_text(id, "basic") = True Then
            Return (True)
        End If

        'top side, horizontally centered
        cx2 = xctr
        ' The "top" spot uses the smaller y value (yctr - h) and the "bottom" spot the larger.
        cy2 = yctr - (h) - TextRect.y - gap
        TextRect.CenterX = cx2
        TextRect.CenterY = cy2
        If check_silk_text(id, "basic") = True Then
            Return (True)
        End If

        'bottom side, horizontally centered
        cx2 = xctr
        cy2 = yctr + h + TextRect.y + gap
        TextRect.CenterX = cx2
        TextRect.CenterY = cy2
        If check_silk_text(id, "basic") = True Then
            Return (True)
        End If

        Return (False)

    End Function

    ''' <summary>
    ''' The row sits beside the miny edge. Scanning reaches dist_past_part_edge beyond each part
    ''' edge, and TextRect is left at the last spot tried.
    ''' </summary>
    Function silk_scan_bottom(ByVal id As String) As Boolean

        'scans along the bottom edge of the part, first from the center to the left,
        'then from the center to the right. Returns true as soon as a free location is found.


        Dim cx2, cy2 As Double
        Dim xctr, yctr, w, h As Double
        Dim minx_offset, maxx_offset As Double
        Dim miny_offset, maxy_offset As Double

        Dim i As Integer

        xctr = (minx + maxx) / 2
        yctr = (miny + maxy) / 2
        w = (maxx - minx) / 2
        h = (maxy - miny) / 2
        '
        minx_offset = xctr - w 'this min bbox for scan - we scan left from here
        maxx_offset = xctr + w 'this is max bbox for scan - we scan right from here
        ' No vertical scan for bottom scan

        maxy_offset = yctr + h
        miny_offset = yctr - h


        'y position for this rect
        If TextRect.x > TextRect.y Then
            cy2 = miny_offset - gap - (TextRect.y)
        Else
            cy2 = miny_offset - gap - (TextRect.y)
        End If

        'scan from xctr to left and right

        scan_step = Int((w + dist_past_part_edge) / scan_steps)
        ' A step of 0 would make the For loops never end, so it is raised to 1.
        If scan_step = 0 Then scan_step = 1
        ' i is an Integer, so a fractional xctr is rounded before use; the centre spot is tried in
        ' both loops.
        For i = (xctr) To minx_offset - dist_past_part_edge Step -scan_step
            TextRect.CenterX = i
            TextRect.CenterY = cy2
            If check_silk_text(id, "bottom") = True Then
                Return True
            End If
        Next

        ' The right-hand sweep runs only if the whole left sweep failed.
        For i = (xctr) To maxx_offset + dist_past_part_edge Step scan_step
            TextRect.CenterX = i
            TextRect.CenterY = cy2
            If check_silk_text(id, "bottom") = True Then
                Return True
            End If
        Next

        ' Assigning to the function name returns False when no spot on either side passed.
        silk_scan_bottom = False

    End Function

End Class
End Namespace
