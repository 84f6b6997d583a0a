' Places and adjusts the reference-designator texts of the selected package components from a
' modeless form, working on assembly or silkscreen texts as txt_type chooses. The Go path collects
' the selected parts, gets each part's bounds, then restyles every text whose string equals the
' part's RefDes and moves it beside or over the part through movetext; the align, nudge and size
' buttons edit those same texts. Shared state (txt_type, txt_location, txt_orientation, side,
' aspect_ratio, the minx/maxx/miny/maxy bounds and TextRect) is set by radio buttons and helper
' calls and read later, so a bounds call has to run before movetext. Most button handlers switch
' the document to mils around their edit and restore the saved unit afterwards. Other routines
' hand silkscreen texts to a background mover, reset texts to a default, and draw or delete a
' tagged silkscreen reference grid.
Imports MGCPCB
Imports System.Math
Imports System.Threading
Imports Licensing

Namespace place_designators
''' <summary>
''' Each component action re-reads the current layout selection when its button is pressed, so the
''' user can change the selection between presses without reopening the form.
''' </summary>
Public Class assyref_interactive

    ''' <summary>
    ''' Starts the size box at 60, then replaces it with the main form's starting height for
    ''' assembly (txt_type 1) or silkscreen (txt_type 2), so txt_type has to be set before the form
    ''' loads. Setting the radio buttons here can raise their CheckedChanged handlers, which rewrite
    ''' txt_type and side and call setup_layers.
    ''' </summary>
    Sub Assyref_interactiveLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txt_size.Text = 60
        rb_top_side.Checked = True
        If txt_type = 1 Then
            rb_assy.Checked = True
            txt_size.Text = FormsHost.AddinForms.MainForm.txt_assy_refdes_ht_start.Text
        ElseIf txt_type = 2 Then
            rb_silk.Checked = True
            txt_size.Text = FormsHost.AddinForms.MainForm.txt_silk_refdes_ht_start.Text
        End If
        ' Shows the shared aspect_ratio; this box's TextChanged handler validates edits and writes
        ' them back to it.
        txt_aspect_ratio.Text = aspect_ratio
        side = 1
        ' side is forced to 1 (top) just before, so the first layer setup always works on the top
        ' side.
        setup_layers()
    End Sub

    ''' <summary>
    ''' Restyles and repositions the designator text of each selected package part. For each part it
    ''' first fetches the bounds (assembly or silkscreen variant, by txt_type), then scans every
    ''' fabrication text of the part and handles only the ones whose string equals the RefDes and
    ''' whose Type equals txt_type. Callers such as Cmd_goClick and restore switch to mils first, so
    ''' the heights read from the form are applied as mils.
    ''' </summary>
    Public Sub go()

        lbl_status.Text = "Working"
        ' DoEvents lets the label repaint as "Working" before the loop holds the UI thread.
        System.Windows.Forms.Application.DoEvents()
        Dim components As Components
        ' proert_name is passed as the fourth filter argument; every selection-based action in
        ' this form uses the same call with the same filter.
        components = CadAutomation.ActiveDocument.Components(
                EPcbSelectionType.epcbSelectSelected,
                EPcbComponentType.epcbCompAll,
                EPcbCelltype.epcbCelltypePackage,
                proert_name)

        Dim fabtexts As FabricationLayerTexts
        ' All format changes and moves for all parts happen inside one transaction closed by
        ' TransactionEnd(True); if TransactionStart returns False nothing is changed, and the
        ' label still goes back to "Idle".
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            For Each comp In components

                ' These calls run for their effect on the shared minx/maxx/miny/maxy bounds that
                ' movetext reads, so they have to come before any text of this part is moved.
                If txt_type = 1 Then
                    get_extents_for_assytxt(comp)
                Else
                    get_extents_for_silktxt(comp)
                End If


                ' Texts come from both sides and every fabrication type; the two checks that
                ' follow narrow them to the designator on the layer type chosen by txt_type.
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                Dim rand As FabricationLayerText
                For Each rand In fabtexts
                    ' Matching is by exact string equality with RefDes. Type is compared directly
                    ' with txt_type, which is 1 while rb_assy is checked and 2 otherwise.
                    If rand.TextString = comp.RefDes Then
                        If rand.Type = txt_type Then
                            If txt_type = 1 Then
                                rand.Format.Font = FormsHost.AddinForms.MainForm.lst_assy_fonts.Text
                            Else
                                rand.Format.Font = FormsHost.AddinForms.MainForm.lst_silk_fonts.Text
                            End If

                            ' Centre justification makes the text position the centre of the text,
                            ' which movetext relies on when it moves the text to a computed centre
                            ' point, and which the align routines then line up.
                            rand.Format.AspectRatio = aspect_ratio
                            rand.Format.HorizontalJust = EPcbHorizontalJustification.epcbJustifyHCenter
                            rand.Format.VerticalJust = EPcbVerticalJustification.epcbJustifyVCenter

                            ' The mirror flag is set from the part's side on every run, so after a
                            ' part moves to the other side, pressing Go again sets it to match.
                            If comp.Side = EPcbSide.epcbSideTop Then
                                rand.Format.Mirrored = False
                            Else
                                rand.Format.Mirrored = True
                            End If

                            ' movetext sets height, stroke width and orientation, then moves the
                            ' text. If the size box is not numeric it shows a message and returns,
                            ' and this loop carries on, so the message appears once for each
                            ' matching text.
                            movetext(rand)

                        End If
                    End If
                Next rand
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
        lbl_status.Text = "Idle"
    End Sub

    '************************************************************************************************
    Public Sub movetext(ByVal fabtxt_obj As FabricationLayerText)
        '************************************************************************************************

        Dim curr_x As Double
        Dim curr_y As Double
        Dim newx As Double
        Dim newy As Double
        Dim string_w As Double
        Dim string_h As Double

        Dim l_factor As Double
        Dim h_factor As Double

        ' Both factors are read from the main form on every call, so changes there take effect on
        ' the next Go without reopening this form.
        l_factor = CDbl(FormsHost.AddinForms.MainForm.txt_assyplace_l_factor.Text)
        h_factor = CDbl(FormsHost.AddinForms.MainForm.txt_assyplace_h_factor.Text)

        Dim ext As Extrema
        Dim text_height As Double

        ' The owning part's orientation is measured once per text and is only consulted when
        ' txt_orientation is 2 (follow part).
        Dim refdeso As Component = fabtxt_obj.Component
        Dim current_orientation As Integer = get_part_orientation(refdeso)

        ' The size box is parsed before any format change, so a bad value leaves this text
        ' untouched.
        Try
            text_height = CDbl(txt_size.Text)
        Catch
            Dim rslt = MsgBox("Text size is not numeric! Be sure to enter a valid number in the textbox labled ""Text Size:""")
            Exit Sub
        End Try

        ' Stroke width is text_height times the shared stroke_factor, so a change in the size box
        ' rescales the stroke in proportion.
        Dim stroke_w As Double = text_height * stroke_factor
        With fabtxt_obj
            .Format.Height(EPcbUnit.epcbUnitCurrent) = text_height
            .Format.Width(EPcbUnit.epcbUnitCurrent) = stroke_w
            ' txt_orientation comes from the three orientation radio buttons: 0 horizontal, 1
            ' vertical, 2 follow the part. Vertical text is set to 90 degrees on the top side and
            ' 270 on the bottom, where go also mirrors it.
            Select Case txt_orientation
                Case 0
                    .Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 0
                Case 1
                    If refdeso.Side = EPcbSide.epcbSideTop Then
                        .Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 90
                    Else
                        .Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 270
                    End If
                Case 2
                    ' current_orientation is an Integer used as a condition: 1 (outline at least
                    ' as tall as wide) gives vertical text and 0 gives horizontal. Example: an
                    ' outline 100 wide and 40 tall yields 0, so the text stays at 0 degrees.
                    If current_orientation Then
                        If refdeso.Side = EPcbSide.epcbSideTop Then
                            .Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 90
                        Else
                            .Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 270
                        End If
                    Else
                        .Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 0
                    End If
            End Select
        End With

        ' TextRect is rebuilt from this text only after its height and orientation were set, so it
        ' reflects the new format; clearing it first discards the rectangle left by the previous
        ' text.
        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        ' The rectangle height is replaced by the text height times h_factor before resize_rct
        ' runs with mode 1; the resulting TextRect.x and TextRect.y decide how far the text is
        ' pushed off the part edge.
        TextRect.Height = (fabtxt_obj.Format.Height(EPcbUnit.epcbUnitCurrent)) * h_factor
        mode = 1
        resize_rct()

        ' newx and newy are the centre of the part bounds and string_w and string_h its
        ' half-spans; for example bounds X -50..150 give newx 50 and string_w 100.
        newx = (maxx + minx) / 2
        newy = (maxy + miny) / 2
        string_w = (maxx - minx) / 2
        string_h = (maxy - miny) / 2
        Dim n_str_w As Double = TextRect.x
        Dim n_str_h As Double = TextRect.y
        'move the text

        Select Case txt_location
            ' txt_location is 0 centre, 1 below, 2 above, 3 right and 4 left. Each offset is half
            ' the part extents plus half the text rectangle, so the text edge meets the part edge.
            ' TextRect.x and .y are already half-spans (resize_rct). Example: part Y 0..40 and a
            ' text rectangle Y span 20 give newy 20, string_h 20 and n_str_h 10. Below is then
            ' 20-20-10 = -10, so the text spans -20..0.
            Case 0
                curr_x = newx
                curr_y = newy
            Case 1
                curr_y = newy - string_h - n_str_h
                curr_x = ((minx) + (maxx)) / 2
            Case 2
                curr_y = newy + string_h + n_str_h
                curr_x = ((minx) + (maxx)) / 2
            Case 3
                curr_x = newx + string_w + n_str_w
                curr_y = ((miny) + (maxy)) / 2
            Case 4
                curr_x = newx - string_w - n_str_w
                curr_y = ((miny) + (maxy)) / 2
        End Select
        ' Move takes the target in current units, and with centre justification that point becomes
        ' the text centre. If txt_location holds a value outside 0 to 4, curr_x and curr_y keep
        ' their default 0 and the text goes to the origin.
        fabtxt_obj.Move(curr_x, curr_y, EPcbUnit.epcbUnitCurrent)
    End Sub

    '************************************************************************************************
    Public Sub draw_boxes()
        '************************************************************************************************
        Dim ulayer As UserLayer
        Dim ugfx As UserLayerGfx
        Dim ugfx2 As UserLayerGfx
        Dim arr As Object

        ' Draws, on the user layer named usrlyrnme, the current part bounds and the TextRect
        ' outline as closed five-point polylines, then deletes both before returning. The bounds
        ' come from the shared minx/maxx/miny/maxy, so a bounds call has to have run first.
        ulayer = CadAutomation.ActiveDocument.FindUserLayer(usrlyrnme)

        ' Draw text extents
        ReDim arr(2, 4)
        ' Each column of arr is one point: row 0 holds X, row 1 Y and row 2 zero; the fifth point
        ' repeats the first to close the rectangle.
        arr(0, 0) = minx : arr(1, 0) = miny : arr(2, 0) = 0
        arr(0, 1) = maxx : arr(1, 1) = miny : arr(2, 1) = 0
        arr(0, 2) = maxx : arr(1, 2) = maxy : arr(2, 2) = 0
        arr(0, 3) = minx : arr(1, 3) = maxy : arr(2, 3) = 0
        arr(0, 4) = minx : arr(1, 4) = miny : arr(2, 4) = 0
        ugfx = CadAutomation.ActiveDocument.PutUserLayerGfx(ulayer, 2, 5, arr, False, Nothing, CadAutomation.ActiveDocument.CurrentUnit)


        ' Draw scaled rectangle
        Dim rect_minx As Double = TextRect.CenterX - (TextRect.x / 2)
        ' The corners sit symmetrically about TextRect.CenterX and CenterY, at half of TextRect.x
        ' and TextRect.y on each side.
        Dim rect_miny As Double = TextRect.CenterY - (TextRect.y / 2)
        Dim rect_maxx As Double = TextRect.CenterX + (TextRect.x / 2)
        Dim rect_maxy As Double = TextRect.CenterY + (TextRect.y / 2)

        ReDim arr(2, 4)
        arr(0, 0) = rect_minx : arr(1, 0) = rect_miny : arr(2, 0) = 0
        arr(0, 1) = rect_maxx : arr(1, 1) = rect_miny : arr(2, 1) = 0
        arr(0, 2) = rect_maxx : arr(1, 2) = rect_maxy : arr(2, 2) = 0
        arr(0, 3) = rect_minx : arr(1, 3) = rect_maxy : arr(2, 3) = 0
        arr(0, 4) = rect_minx : arr(1, 4) = rect_miny : arr(2, 4) = 0
        ugfx2 = CadAutomation.ActiveDocument.PutUserLayerGfx(ulayer, 2, 5, arr, False, Nothing, CadAutomation.ActiveDocument.CurrentUnit)



        ugfx.Delete()
        ugfx2.Delete()

    End Sub
    '*************************************************************************************
    Public Sub align_left()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim min_x As Double
        Dim fabtxt As FabricationLayerText

        ' Moves every matching designator text of the selected parts to the smallest X among them,
        ' keeping each text's Y. It makes three passes over the same components: the first seeds
        ' min_x, the second finds the minimum, the third moves. Example: texts at X 120, 80 and
        ' 200 all end at X 80.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                        EPcbSelectionType.epcbSelectSelected,
                        EPcbComponentType.epcbCompAll,
                        EPcbCelltype.epcbCelltypePackage,
                        proert_name)
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            min_x = fabtxt.PositionX(EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
                ' Exit For stops after the first component, so only its matching text (the last
                ' one found, if it has several) seeds the comparison.
                Exit For
            Next


            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            If fabtxt.PositionX(EPcbUnit.epcbUnitCurrent) < min_x Then min_x = fabtxt.PositionX(EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
            Next


            ' Positions are the text anchor points; for texts placed by go, which sets centre
            ' justification, this lines up the text centres.
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                EPcbFabricationType.epcbFabAll,
                EPcbSelectionType.epcbSelectAll,
                EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.Move(min_x, fabtxt.PositionY(EPcbUnit.epcbUnitCurrent), EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
    '*************************************************************************************
    Public Sub align_right()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim max_x As Double
        Dim fabtxt As FabricationLayerText
        ' Same three passes as align_left but keeps the largest X; texts at X 120, 80 and 200 all
        ' move to X 200, Y unchanged.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                        EPcbSelectionType.epcbSelectSelected,
                        EPcbComponentType.epcbCompAll,
                        EPcbCelltype.epcbCelltypePackage,
                        proert_name)
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            max_x = fabtxt.PositionX(EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
                Exit For
            Next

            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            If fabtxt.PositionX(EPcbUnit.epcbUnitCurrent) > max_x Then max_x = fabtxt.PositionX(EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
            Next

            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.Move(max_x, fabtxt.PositionY(EPcbUnit.epcbUnitCurrent), EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
    '*************************************************************************************
    Public Sub align_top()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim max_y As Double
        Dim fabtxt As FabricationLayerText

        ' Same scheme on Y with the largest value, so every matching text takes the highest Y
        ' while keeping its X.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                        EPcbSelectionType.epcbSelectSelected,
                        EPcbComponentType.epcbCompAll,
                        EPcbCelltype.epcbCelltypePackage,
                        proert_name)
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts

                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            max_y = fabtxt.PositionY(EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
                Exit For
            Next

            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            If fabtxt.PositionY(EPcbUnit.epcbUnitCurrent) > max_y Then max_y = fabtxt.PositionY(EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
            Next

            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.Move(fabtxt.PositionX(EPcbUnit.epcbUnitCurrent), max_y, EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
    '*************************************************************************************
    Public Sub align_bottom()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim min_y As Double
        Dim fabtxt As FabricationLayerText
        ' Same scheme on Y with the smallest value; each matching text keeps its X and drops to
        ' the lowest Y found.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                        EPcbSelectionType.epcbSelectSelected,
                        EPcbComponentType.epcbCompAll,
                        EPcbCelltype.epcbCelltypePackage,
                        proert_name)
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            min_y = fabtxt.PositionY(EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
                Exit For
            Next

            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            If fabtxt.PositionY(EPcbUnit.epcbUnitCurrent) < min_y Then
                                min_y = fabtxt.PositionY(EPcbUnit.epcbUnitCurrent)
                            End If
                        End If
                    End If
                Next
            Next

            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.Move(fabtxt.PositionX(EPcbUnit.epcbUnitCurrent),
                                        min_y, EPcbUnit.epcbUnitCurrent)
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
    '*************************************************************************************
    Public Sub nudge_down()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        ' Shifts each matching designator text 5 units down by writing PositionY directly.
        ' Cmd_nudge_downClick switches to mils first, so one press moves 5 mils and four presses
        ' move 20 mils.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                EPcbSelectionType.epcbSelectSelected,
                EPcbComponentType.epcbCompAll,
                EPcbCelltype.epcbCelltypePackage,
                proert_name)

            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.PositionY(EPcbUnit.epcbUnitCurrent) =
                                fabtxt.PositionY(EPcbUnit.epcbUnitCurrent) - 5
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
    '*************************************************************************************
    Public Sub nudge_up()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        ' Mirror of nudge_down: adds 5 current units (5 mils through its click handler) to
        ' PositionY.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                EPcbSelectionType.epcbSelectSelected,
                EPcbComponentType.epcbCompAll,
                EPcbCelltype.epcbCelltypePackage,
                proert_name)
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.PositionY(EPcbUnit.epcbUnitCurrent) =
                                fabtxt.PositionY(EPcbUnit.epcbUnitCurrent) + 5
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
    '*************************************************************************************
    Public Sub nudge_right()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        ' Adds 5 current units to PositionX of each matching text; through its click handler that
        ' is 5 mils to the right.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                EPcbSelectionType.epcbSelectSelected,
                EPcbComponentType.epcbCompAll,
                EPcbCelltype.epcbCelltypePackage,
                proert_name)
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.PositionX(EPcbUnit.epcbUnitCurrent) =
                                fabtxt.PositionX(EPcbUnit.epcbUnitCurrent) + 5
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub
    '*************************************************************************************
    Public Sub nudge_left()
        '*************************************************************************************
        Dim components As Components
        Dim fabtexts As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        ' Subtracts 5 current units from PositionX; the click handler makes this 5 mils to the
        ' left.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            components = CadAutomation.ActiveDocument.Components(
                EPcbSelectionType.epcbSelectSelected,
                EPcbComponentType.epcbCompAll,
                EPcbCelltype.epcbCelltypePackage,
                proert_name)
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)

                For Each fabtxt In fabtexts
                    If fabtxt.TextString = comp.RefDes Then
                        If fabtxt.Type = txt_type Then
                            fabtxt.PositionX(EPcbUnit.epcbUnitCurrent) =
                                fabtxt.PositionX(EPcbUnit.epcbUnitCurrent) - 5
                        End If
                    End If
                Next
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub

    Public Sub hide_refdes()

        ' The button turns dark red while the work runs and back to Gainsboro afterwards,
        ' including on the early return. One move item is built per silkscreen text of each
        ' selected part, pairing the text with the position of the part's first pin and a tiny
        ' height and width, and the whole list goes to fabtext_mover on a background thread.
        cmd_hide.BackColor = System.Drawing.Color.DarkRed
        Dim components As Components
        Dim comp As Component
        Dim fabtexts As FabricationLayerTexts
        Dim fabtext As FabricationLayerText
        Dim minx As Double
        Dim miny As Double
        Dim pins As Pins
        Dim pin As Pin
        Dim pinsarraylist As New ArrayList
        Dim move_item As fabtext_move_item
        Dim text_mover_array As New List(Of fabtext_move_item)
        Dim ht As Double
        Dim w As Double

        ' The tiny size is picked per unit to stay near the same physical size: 0.1 mil, 0.0001
        ' inch (0.1 mil), 0.0025 mm (about 0.098 mil) or 2.5 um (about 0.098 mil). For any other
        ' unit w and ht stay 0.
        Select Case CadAutomation.ActiveDocument.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                w = 0.1
                ht = 0.1

            Case EPcbUnit.epcbUnitInch
                w = 0.0001
                ht = 0.0001

            Case EPcbUnit.epcbUnitMM
                w = 0.0025
                ht = 0.0025

            Case EPcbUnit.epcbUnitUM
                w = 2.5
                ht = 2.5

        End Select
        components = CadAutomation.ActiveDocument.Components(
        EPcbSelectionType.epcbSelectSelected,
        EPcbComponentType.epcbCompAll,
        EPcbCelltype.epcbCelltypePackage,
        proert_name)


        ' With no part selected the work falls to hide_selected_refdes_texts, which starts from
        ' selected silkscreen texts instead.
        If components.Count = 0 Then
            Call hide_selected_refdes_texts()
            cmd_hide.BackColor = System.Drawing.Color.Gainsboro
            Exit Sub
        End If
        pb_status.Maximum = components.Count
        pb_status.Step = 1
        pb_status.Minimum = 0
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            For Each comp In components
                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabSilkscreen,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtext In fabtexts
                    ' The pin lookup runs inside the text loop, so every text of one part gets the
                    ' same pin position.
                    pins = comp.Pins(proert_name)
                    ' Pin "1" is preferred; when Item("1") gives Nothing, all pin names are sorted
                    ' with quicksort_arrlist_alphanumeric and the first name is used. A part with
                    ' no pins leaves the list empty, and Item(0) then throws
                    ' ArgumentOutOfRangeException.
                    pin = pins.Item("1")
                    If pin Is Nothing Then
                        pinsarraylist.Clear()
                        For Each pin In pins
                            pinsarraylist.Add(pin.Name)
                        Next
                        quicksort_arrlist_alphanumeric(pinsarraylist, 0, pinsarraylist.Count - 1, 1)
                        pin = pins.Item(pinsarraylist.Item(0))
                    End If
                    move_item = New fabtext_move_item
                    move_item.x = pin.PositionX(EPcbUnit.epcbUnitCurrent)
                    move_item.y = pin.PositionY(EPcbUnit.epcbUnitCurrent)

                    move_item.ht = ht
                    move_item.w = w
                    move_item.ftxt = fabtext
                    text_mover_array.Add(move_item)
                Next

                ' Each part is deselected once its texts are queued, so the selection is clear
                ' when the action finishes.
                comp.Selected = False

            Next
            ' IsBackground means the mover thread does not keep the process alive on exit; this
            ' method ends its transaction and returns without waiting for the thread.
            Dim move_threaded As New fabtext_mover(text_mover_array)
            Dim m_thread As New Thread(AddressOf move_threaded.move)
            m_thread.IsBackground = True
            m_thread.Start()
            cmd_hide.BackColor = System.Drawing.Color.Gainsboro
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub

    ''' <summary>
    ''' Same as hide_refdes but starts from the selected silkscreen texts, reaching each text's
    ''' component and that component's first pin, so it works when texts rather than parts are
    ''' selected. It neither deselects anything nor changes the button colour.
    ''' </summary>
    Public Sub hide_selected_refdes_texts()

        Dim comps As Components
        Dim comp As Component
        Dim fabtexts As FabricationLayerTexts
        Dim fabtext As FabricationLayerText
        Dim minx As Double
        Dim miny As Double
        Dim pins As Pins
        Dim pin As Pin
        Dim pinsarraylist As New ArrayList
        Dim tmp1 As Integer
        Dim tmp As String
        Dim move_item As fabtext_move_item
        Dim text_mover_array As New List(Of fabtext_move_item)
        Dim ht As Double
        Dim w As Double

        Select Case CadAutomation.ActiveDocument.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                w = 0.1
                ht = 0.1

            Case EPcbUnit.epcbUnitInch
                w = 0.0001
                ht = 0.0001

            Case EPcbUnit.epcbUnitMM
                w = 0.0025
                ht = 0.0025

            Case EPcbUnit.epcbUnitUM
                w = 2.5
                ht = 2.5

        End Select
        fabtexts = CadAutomation.ActiveDocument.FabricationLayerTexts(
        EPcbFabricationType.epcbFabSilkscreen,
        EPcbSelectionType.epcbSelectSelected,
        EPcbSide.epcbSideTopOrBottom,
        True)
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            For Each fabtext In fabtexts
                ' A part with several selected silkscreen texts is looked up once per text, and
                ' each of its texts gets the same pin position.
                comp = fabtext.Component
                pins = comp.Pins(proert_name)
                pin = pins.Item("1")
                If pin Is Nothing Then
                    pinsarraylist.Clear()
                    For Each pin In pins
                        pinsarraylist.Add(pin.Name)
                    Next
                    quicksort_arrlist_alphanumeric(pinsarraylist, 0, pinsarraylist.Count - 1, 1)
                    pin = pins.Item(pinsarraylist.Item(0))
                End If
                move_item = New fabtext_move_item
                move_item.x = pin.PositionX(EPcbUnit.epcbUnitCurrent)
                move_item.y = pin.PositionY(EPcbUnit.epcbUnitCurrent)
                move_item.ht = ht
                move_item.w = w
                move_item.ftxt = fabtext
                text_mover_array.Add(move_item)
            Next
            Dim move_threaded As New fabtext_mover(text_mover_array)
            Dim m_thread As New Thread(AddressOf move_threaded.move)
            m_thread.IsBackground = True
            m_thread.Start()

            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub


    ''' <summary>
    ''' Maps whichever orientation button is checked to txt_orientation (0, 1 or 2) for movetext; if
    ''' none is checked the old value stays. All three orientation CheckedChanged handlers call
    ''' this, so it runs for the button being cleared as well as the one being checked.
    ''' </summary>
    Public Sub evaluate_text_orientation_radio_buttons()
        If rb_txt_horizontal.Checked Then
            txt_orientation = 0
        End If
        If rb_txt_vertical.Checked Then
            txt_orientation = 1
        End If
        If rb_follow_part.Checked Then
            txt_orientation = 2
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when a placement outline is wider than tall and 1 otherwise, so a square outline
    ''' counts as vertical. With several outlines the last one decides; with none the result is 0,
    ''' the Integer default. Example: extents 0..80 by 0..30 give w 80 and h 30, so 0.
    ''' </summary>
    Public Function get_part_orientation(ByVal comp As MGCPCB.Component) As Integer

        Dim ext As Extrema
        Dim w As Double
        Dim h As Double
        Dim placoutlines As PlacementOutlines
        Dim placoutline As PlacementOutline

        placoutlines = comp.PlacementOutlines()

        For Each placoutline In placoutlines
            ext = placoutline.Extrema
            w = ext.MaxX(EPcbUnit.epcbUnitCurrent) - ext.MinX(EPcbUnit.epcbUnitCurrent)
            h = ext.MaxY(EPcbUnit.epcbUnitCurrent) - ext.MinY(EPcbUnit.epcbUnitCurrent)
            If w > h Then
                get_part_orientation = 0
            Else
                get_part_orientation = 1
            End If

        Next
    End Function

    ''' <summary>
    ''' Resets the designator texts of the selected parts to a 50 mil default, then re-runs go. It
    ''' switches to mils for the duration, skips assembly texts, moves every other text of each part
    ''' to the component origin with the silkscreen font, height 50, a stroke width from
    ''' set_stroke_width and the shared aspect ratio, calls go before ending its transaction, and
    ''' finally restores the saved unit.
    ''' </summary>
    Public Sub restore()
        Dim components As Components
        Dim comp As Component
        Dim fabtexts As FabricationLayerTexts
        Dim fabtext As FabricationLayerText
        Dim minx As Double
        Dim miny As Double
        Dim Ht As Double
        Dim w As Double
        Dim pins As Pins
        Dim pin As Pin
        Dim pinsarraylist As New ArrayList

        Dim saved_unit As Integer = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils

        Ht = 50 'mils
        w = Ht * stroke_factor

        components = CadAutomation.ActiveDocument.Components(
            EPcbSelectionType.epcbSelectSelected,
            EPcbComponentType.epcbCompAll,
            EPcbCelltype.epcbCelltypePackage,
            proert_name)
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then

            For Each comp In components
                Dim refdes As String
                Dim textstring As String
                refdes = comp.RefDes
                ' Silkscreen bounds are fetched only when txt_type is 2.
                If txt_type = 2 Then
                    Call get_extents_for_silktxt(comp)
                End If

                fabtexts = comp.FabricationLayerTexts(
                    EPcbFabricationType.epcbFabAll,
                    EPcbSelectionType.epcbSelectAll,
                    EPcbSide.epcbSideTopOrBottom)
                For Each fabtext In fabtexts
                    If fabtext.Type = EPcbFabricationType.epcbFabAssembly Then

                    Else
                        ' Every non-assembly text of the part is reset, not only the designator;
                        ' only the one equal to RefDes gets its parsed string for the stroke-width
                        ' calculation.
                        If fabtext.TextString = refdes Then
                            textstring = parse_refdes_text(refdes)
                        Else
                            textstring = ""
                        End If

                        fabtext.Format.Font = FormsHost.AddinForms.MainForm.lst_silk_fonts.Text
                        ' The component origin is the reset point; minx and miny here are locals
                        ' that shadow the shared bounds, so this does not disturb what movetext
                        ' later reads.
                        minx = comp.PositionX(EPcbUnit.epcbUnitCurrent)
                        miny = comp.PositionY(EPcbUnit.epcbUnitCurrent)
                        fabtext.Move(minx, miny, EPcbUnit.epcbUnitCurrent)
                        fabtext.Format.Height(EPcbUnit.epcbUnitCurrent) = Ht
                        fabtext.Format.Width(EPcbUnit.epcbUnitCurrent) = set_stroke_width(Ht, textstring)

                        fabtext.Format.AspectRatio = aspect_ratio
                    End If
                Next

            Next
            ' go then re-applies the chosen location, orientation, font and size to the texts
            ' whose type matches txt_type, so the assembly texts skipped above can still change
            ' there.
            Call go()
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
        CadAutomation.ActiveDocument.CurrentUnit = saved_unit

    End Sub

    ''' <summary>
    ''' Draws a grid of two-point silkscreen lines over the board outline's extents on the side
    ''' given by side (1 top, otherwise bottom), tagging each line with the property reference_grid
    ''' so delete_reference_grid can find it. Spacing is entered in the current unit. Example: board
    ''' Y 0 to 1000 with spacing 250 gives horizontal lines at 250, 500, 750 and 1000; no line is
    ''' drawn at the minimum edge, and one at the maximum edge only when the range is an exact
    ''' multiple.
    ''' </summary>
    Public Sub draw_reference_grid()

        Dim boardoutline As BoardOutline
        Dim pcbextrema As Extrema
        Dim minx As Double
        Dim maxx As Double
        Dim miny As Double
        Dim maxy As Double
        Dim arruh As Object
        Dim i As Int32
        Dim j As Int32
        Dim st As String   'spacing txt
        Dim spacing As Double
        Dim minxa As Double
        Dim minya As Double
        Dim maxxa As Double
        Dim maxya As Double

        Dim mgf As FabricationLayerGfx

        Dim propertyname As String = "reference_grid"
        Dim prpertyvalue As String = "reference_grid"
        Dim fabside As EPcbSide

        Select Case CadAutomation.ActiveDocument.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                st = "mils"
            Case EPcbUnit.epcbUnitInch
                st = "inch"
            Case EPcbUnit.epcbUnitMM
                st = "mm"
            Case EPcbUnit.epcbUnitUM
                st = "um"
        End Select


        If side = 1 Then
            fabside = EPcbSide.epcbSideTop
        Else
            fabside = EPcbSide.epcbSideBottom
        End If

        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            ' The prompt repeats until CDbl accepts the reply; cancelling the box does not leave
            ' the loop, while entering zero or a negative number ends it through the check that
            ' follows.
            Do
                Try
                    spacing = CDbl(InputBox("Enter unit spacing to use for the grid.  Distance is currently assumed to be in " _
                                   + st + ".  Enter zero to cancel." + vbCrLf _
                                   + vbCrLf + "NOTE:" + vbCrLf + _
                                   "If you decided to reduce the size of the font, this box will be relatively small!  If you can't see this box, use the resize button in " _
                                   + "the top right hand corner of the window.  Maximizing will display the extents of your monitor.  If this is not enough size, hit the resize button and you should be able to" _
                                   + " capture the entire ""InputBox"" dialog window.", "", "", -1, -1))
                    Exit Do
                Catch
                    MsgBox("Number is not numeric!", MsgBoxStyle.OkOnly)
                End Try
            Loop

            ' Zero or negative spacing closes the already open transaction without drawing
            ' anything.
            If spacing <= 0 Then
                CadAutomation.ActiveDocument.TransactionEnd(True)
                Exit Sub
            End If

            boardoutline = CadAutomation.ActiveDocument.BoardOutline()
            pcbextrema = boardoutline.Extrema
            minx = pcbextrema.MinX(EPcbUnit.epcbUnitCurrent)
            miny = pcbextrema.MinY(EPcbUnit.epcbUnitCurrent)
            maxx = pcbextrema.MaxX(EPcbUnit.epcbUnitCurrent)
            maxy = pcbextrema.MaxY(EPcbUnit.epcbUnitCurrent)
            ' minxa/minya and maxxa/maxya are the two endpoints of the current line; for
            ' horizontal lines both Y values are equal and X spans the full board width.
            minxa = minx
            minya = miny + spacing
            maxxa = maxx
            maxya = minya

            Do While minya <= maxy
                ReDim arruh(2, 1)
                arruh(0, 0) = minxa : arruh(1, 0) = minya : arruh(2, 0) = 0
                arruh(0, 1) = maxxa : arruh(1, 1) = minya : arruh(2, 1) = 0

                mgf = CadAutomation.ActiveDocument.PutFabricationLayerGfx(
                                   EPcbFabricationType.epcbFabSilkscreen,
                                   fabside,
                                   0, 2, arruh, False, Nothing,
                                   CadAutomation.ActiveDocument.CurrentUnit)
                ' When no graphic comes back, no property is added; the loop still steps on to the
                ' next line.
                If Not mgf Is Nothing Then
                    Dim prop As MGCPCB.property = mgf.PutProperty(propertyname, prpertyvalue)
                End If

                minya = minya + spacing
                maxya = minya
            Loop
            ' Vertical lines restart at minx + spacing and run from miny to maxy, following the
            ' same edge rule as the horizontal ones.
            minxa = minx + spacing
            minya = miny
            maxxa = minxa
            maxya = maxy

            Do While minxa <= maxx
                ReDim arruh(2, 1)
                arruh(0, 0) = minxa : arruh(1, 0) = minya : arruh(2, 0) = 0
                arruh(0, 1) = maxxa : arruh(1, 1) = maxya : arruh(2, 1) = 0

                mgf = CadAutomation.ActiveDocument.PutFabricationLayerGfx(
                            EPcbFabricationType.epcbFabSilkscreen, fabside,
                            0, 2, arruh, False, Nothing,
                            CadAutomation.ActiveDocument.CurrentUnit)
                If Not mgf Is Nothing Then
                    Dim prop As MGCPCB.property = mgf.PutProperty(propertyname, prpertyvalue)
                End If
                minxa = minxa + spacing
                maxxa = minxa
            Loop
            Debug.Print("fred")
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
    End Sub

    ''' <summary>
    ''' Deletes every silkscreen graphic on either side that has a property named reference_grid,
    ''' whatever its value, so any graphic given that property name goes too. On an exception the
    ''' transaction is ended the same way as on the normal path, keeping whatever was deleted before
    ''' the failure.
    ''' </summary>
    Public Sub delete_reference_grid()
        Dim fabgfxs As FabricationLayerGfxs
        Dim fabgfx As FabricationLayerGfx
        Dim prps As MGCPCB.Properties
        Dim prp As MGCPCB.property
        Try
            If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then

                fabgfxs = CadAutomation.ActiveDocument.FabricationLayerGfxs(
                            EPcbFabricationType.epcbFabSilkscreen,
                            EPcbSelectionType.epcbSelectAll,
                            EPcbSide.epcbSideTopOrBottom, True)
                For Each fabgfx In fabgfxs
                    prps = fabgfx.Properties
                    For Each prp In prps
                        If prp.Name = "reference_grid" Then
                            fabgfx.Delete()
                        End If
                    Next
                Next
                CadAutomation.ActiveDocument.TransactionEnd(True)

            End If
        Catch ex As Exception
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End Try


        Debug.Print("fred")
    End Sub

    ''' <summary>
    ''' The location buttons write the txt_location codes that movetext reads: centre 0, bottom 1,
    ''' top 2, right 3, left 4. Only the newly checked button writes, since the cleared one's
    ''' handler sees Checked as False.
    ''' </summary>
    Sub Rb_centerCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_center.CheckedChanged
        If rb_center.Checked Then
            txt_location = 0
        End If
    End Sub

    Sub Rb_bottomCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_bottom.CheckedChanged
        If rb_bottom.Checked Then
            txt_location = 1
        End If
    End Sub

    Sub Rb_topCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_top.CheckedChanged
        If rb_top.Checked Then
            txt_location = 2
        End If
    End Sub

    Sub Rb_rightCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_right.CheckedChanged
        If rb_right.Checked Then
            txt_location = 3
        End If
    End Sub

    Sub Rb_leftCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_left.CheckedChanged
        If rb_left.Checked Then
            txt_location = 4
        End If
    End Sub

    ''' <summary>
    ''' The three orientation handlers only delegate, so the mapping to txt_orientation lives in one
    ''' place.
    ''' </summary>
    Sub Rb_txt_horizontalCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_txt_horizontal.CheckedChanged
        evaluate_text_orientation_radio_buttons()
    End Sub

    ''' <summary>
    ''' Runs go in mils and then restores the saved unit. current_unit is shared with the other
    ''' click handlers, each of which saves and restores it in the same way.
    ''' </summary>
    Sub Cmd_goClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_go.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        go()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    ''' <summary>
    ''' Raises the size box and each matching designator height by 5 mils, recomputing the stroke
    ''' width from the new height and the parsed RefDes. The document is switched to mils for the
    ''' edit and restored afterwards.
    ''' </summary>
    Sub Cmd_increase_sizeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_increase_size.Click
        Dim components As Components
        Dim fabtxts As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        Dim o_unit As Integer

        o_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        ' The plus converts the box text to a number and adds, so "60" becomes 65; a non-numeric
        ' box raises an exception here before any text changes.
        txt_size.Text = txt_size.Text + 5

        components = CadAutomation.ActiveDocument.Components(
       EPcbSelectionType.epcbSelectSelected,
       EPcbComponentType.epcbCompAll,
       EPcbCelltype.epcbCelltypePackage,
       proert_name)

        Dim refdes As String
        Dim tmp As String

        For Each comp In components
            refdes = comp.RefDes
            tmp = parse_refdes_text(refdes)
            fabtxts = comp.FabricationLayerTexts(
                       EPcbFabricationType.epcbFabAll,
                       EPcbSelectionType.epcbSelectAll,
                       EPcbSide.epcbSideTopOrBottom)

            For Each fabtxt In fabtxts
                If fabtxt.TextString = refdes Then
                    If fabtxt.Type = txt_type Then
                        fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent) =
                            fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent) + 5
                        ' The box is overwritten with each changed text's height, so it ends up
                        ' showing the last matching text: a text at 40 becomes 45 and the box
                        ' shows 45 even though it read 65 a moment earlier.
                        txt_size.Text = fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent)
                        fabtxt.Format.Width(EPcbUnit.epcbUnitCurrent) =
                            set_stroke_width(fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent), tmp)
                    End If
                End If
            Next

        Next
        CadAutomation.ActiveDocument.CurrentUnit = o_unit
    End Sub

    ''' <summary>
    ''' Mirrors Cmd_increase_sizeClick with a step of minus 5 mils on both the box and the matching
    ''' texts; the code sets no lower bound on the height.
    ''' </summary>
    Sub Cmd_decrease_sizeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_decrease_size.Click
        Dim components As Components
        Dim fabtxts As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        Dim o_unit As Integer
        o_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        txt_size.Text = txt_size.Text - 5

        components = CadAutomation.ActiveDocument.Components(
       EPcbSelectionType.epcbSelectSelected,
       EPcbComponentType.epcbCompAll,
       EPcbCelltype.epcbCelltypePackage,
       proert_name)

        Dim refdes As String
        Dim tmp As String

        For Each comp In components
            refdes = comp.RefDes
            tmp = parse_refdes_text(refdes)

            fabtxts = comp.FabricationLayerTexts(
                       EPcbFabricationType.epcbFabAll,
                       EPcbSelectionType.epcbSelectAll,
                       EPcbSide.epcbSideTopOrBottom)

            For Each fabtxt In fabtxts
                If fabtxt.TextString = refdes Then
                    If fabtxt.Type = txt_type Then
                        fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent) =
                            fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent) - 5
                        txt_size.Text = fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent)
                        fabtxt.Format.Width(EPcbUnit.epcbUnitCurrent) =
                            set_stroke_width(fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent), tmp)
                    End If
                End If
            Next

        Next
        CadAutomation.ActiveDocument.CurrentUnit = o_unit
    End Sub

    ''' <summary>
    ''' Sets the shared kill_loop flag, re-enables the main form's cmd_interactive button, then
    ''' closes. Closing also raises FormClosed, which repeats the same two assignments.
    ''' </summary>
    Sub Cmd_quitClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_quit.Click
        kill_loop = True
        FormsHost.AddinForms.MainForm.cmd_interactive.Enabled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Covers closing from the window's own close box, where Cmd_quitClick does not run.
    ''' </summary>
    Sub Assyref_interactiveFormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        kill_loop = True
        FormsHost.AddinForms.MainForm.cmd_interactive.Enabled = True
    End Sub

    ''' <summary>
    ''' Keeps this form above other windows while the box is ticked, so it stays visible over the
    ''' layout.
    ''' </summary>
    Sub Chk_keep_on_topCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_keep_on_top.CheckedChanged
        If chk_keep_on_top.Checked Then
            Me.TopMost = True
        Else
            Me.TopMost = False
        End If
    End Sub

    ''' <summary>
    ''' Align and nudge handlers all follow Cmd_goClick's pattern: save the unit in current_unit,
    ''' switch to mils, run the edit, restore.
    ''' </summary>
    Sub Cmd_align_leftClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_align_left.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        align_left()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    Sub Cmd_align_rightClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_align_right.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        align_right()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    Sub Cmd_align_topClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_align_top.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        align_top()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    Sub Cmd_align_bottomClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_align_bottom.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        align_bottom()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    Sub Cmd_nudge_rightClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_nudge_right.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        nudge_right()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    Sub Cmd_nudge_leftClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_nudge_left.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        nudge_left()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub
    Sub Cmd_nudge_upClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_nudge_up.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        nudge_up()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    Sub Cmd_nudge_downClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_nudge_down.Click
        current_unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils
        nudge_down()
        CadAutomation.ActiveDocument.CurrentUnit = current_unit
    End Sub

    ''' <summary>
    ''' Only this handler sets txt_type: checked gives 1, unchecked gives 2; rb_silk's own handler
    ''' is empty. setup_layers is re-run on every change.
    ''' </summary>
    Sub Rb_assyCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_assy.CheckedChanged
        If rb_assy.Checked Then
            txt_type = 1
        Else
            txt_type = 2
        End If
        setup_layers()
    End Sub

    ''' <summary>
    ''' side is 1 for the top and 2 otherwise; draw_reference_grid and setup_layers read it.
    ''' </summary>
    Sub Rb_top_sideCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_top_side.CheckedChanged
        If rb_top_side.Checked Then
            side = 1
        Else
            side = 2
        End If
        setup_layers()
    End Sub

    ''' <summary>
    ''' With no part selected, hide_refdes falls back to acting on selected silkscreen texts.
    ''' </summary>
    Sub Cmd_hideClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_hide.Click
        hide_refdes()
    End Sub

    Sub Cmd_restoreClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_restore.Click
        Call restore()
    End Sub

    Private Sub cmd_draw_reference_grid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_draw_reference_grid.Click
        draw_reference_grid()
    End Sub

    Private Sub cmd_delete_reference_grid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_delete_reference_grid.Click
        delete_reference_grid()
    End Sub

    ''' <summary>
    ''' Steps through the selected parts, drawing the assembly bounds and each matching assembly
    ''' designator's TextRect as outlines on the user layer usrlyrnme, pausing on a message box per
    ''' part, then deleting both outlines. It runs in mils and restores the saved unit at the end;
    ''' here the rectangle height uses l_factor.
    ''' </summary>
    Private Sub cmd_dunno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim comp As Component
        Dim components As Components
        Dim texto As Object
        Dim ulayer As UserLayer
        Dim outline As UserLayerGfx
        Dim outline2 As UserLayerGfx
        Dim unit As Integer
        Dim fabtext As FabricationLayerText
        Dim fabtexts As FabricationLayerTexts
        Dim l_factor As Double
        Dim h_factor As Double

        ' The text is assigned to a Double by implicit conversion, which throws for non-numeric
        ' input.
        l_factor = FormsHost.AddinForms.MainForm.txt_assyplace_l_factor.Text
        h_factor = FormsHost.AddinForms.MainForm.txt_assyplace_h_factor.Text

        unit = CadAutomation.ActiveDocument.CurrentUnit
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils

        ulayer = CadAutomation.ActiveDocument.FindUserLayer(usrlyrnme)

        components = CadAutomation.ActiveDocument.Components(
            EPcbSelectionType.epcbSelectSelected,
            EPcbComponentType.epcbCompAll,
            EPcbCelltype.epcbCelltypePackage,
            proert_name)
        For Each comp In components
            get_extents_for_assytxt(comp)

            texto = New Object(2, 4) {}
            texto(0, 0) = minx : texto(1, 0) = miny : texto(2, 0) = 0
            texto(0, 1) = maxx : texto(1, 1) = miny : texto(2, 1) = 0
            texto(0, 2) = maxx : texto(1, 2) = maxy : texto(2, 2) = 0
            texto(0, 3) = minx : texto(1, 3) = maxy : texto(2, 3) = 0
            texto(0, 4) = minx : texto(1, 4) = miny : texto(2, 4) = 0

            outline = CadAutomation.ActiveDocument.PutUserLayerGfx(ulayer, 2, 5, texto, False, Nothing, CadAutomation.ActiveDocument.CurrentUnit)

            fabtexts = comp.FabricationLayerTexts(
                EPcbFabricationType.epcbFabAssembly,
                EPcbSelectionType.epcbSelectAll,
                EPcbSide.epcbSideTopOrBottom)

            For Each fabtext In fabtexts
                If fabtext.TextString = comp.RefDes Then
                    TextRect = Nothing
                    TextRect = get_rekt(fabtext)

                    TextRect.Height = (fabtext.Format.Height(EPcbUnit.epcbUnitCurrent)) * l_factor
                    mode = 1
                    resize_rct()
                    ' The shared minx..maxy are overwritten with the text rectangle corners, so
                    ' anything reading those bounds afterwards sees this rectangle, not the part.
                    minx = TextRect.CenterX - (TextRect.x / 2)
                    miny = TextRect.CenterY - (TextRect.y / 2)
                    maxx = TextRect.CenterX + (TextRect.x / 2)
                    maxy = TextRect.CenterY + (TextRect.y / 2)
                    texto = New Object(2, 4) {}
                    texto(0, 0) = minx : texto(1, 0) = miny : texto(2, 0) = 0
                    texto(0, 1) = maxx : texto(1, 1) = miny : texto(2, 1) = 0
                    texto(0, 2) = maxx : texto(1, 2) = maxy : texto(2, 2) = 0
                    texto(0, 3) = minx : texto(1, 3) = maxy : texto(2, 3) = 0
                    texto(0, 4) = minx : texto(1, 4) = miny : texto(2, 4) = 0
                    outline2 = CadAutomation.ActiveDocument.PutUserLayerGfx(ulayer, 2, 5, texto, False, Nothing, CadAutomation.ActiveDocument.CurrentUnit)

                End If
            Next
            ' The message box pauses on each part so both outlines can be inspected before they
            ' are deleted.
            Dim theId As MsgBoxResult = MsgBox("Check to see if one text element represents the maximum rectangle for a part!  Next, number of texts for the pin, and also the number of pins need to be verified!", MsgBoxStyle.OkOnly)
            outline.Delete()
            outline2.Delete()
        Next
        CadAutomation.ActiveDocument.CurrentUnit = unit
    End Sub

    Private Sub rb_txt_vertical_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_txt_vertical.CheckedChanged
        evaluate_text_orientation_radio_buttons()

    End Sub

    Private Sub rb_follow_part_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_follow_part.CheckedChanged
        evaluate_text_orientation_radio_buttons()
    End Sub

    ''' <summary>
    ''' Accepts a new aspect ratio only when verify_numeric_input passes, storing it in both
    ''' aspect_ratio and old_aspect_ratio and copying it to the main form. A rejected entry puts
    ''' old_aspect_ratio back in the box, which raises this handler again with the last good value.
    ''' </summary>
    Private Sub txt_aspect_ratio_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_aspect_ratio.TextChanged
        If verify_numeric_input(txt_aspect_ratio) Then
            Try
                aspect_ratio = CDbl(txt_aspect_ratio.Text)
                old_aspect_ratio = CDbl(txt_aspect_ratio.Text)
                FormsHost.AddinForms.MainForm.txt_aspect_ratio.Text = aspect_ratio
            Catch ex As Exception
            End Try
        Else
            txt_aspect_ratio.Text = old_aspect_ratio
        End If
    End Sub

    ''' <summary>
    ''' Left empty: Rb_assyCheckedChanged sets txt_type to 2 whenever rb_assy is cleared.
    ''' </summary>
    Private Sub rb_silk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_silk.CheckedChanged
    End Sub
End Class
End Namespace
