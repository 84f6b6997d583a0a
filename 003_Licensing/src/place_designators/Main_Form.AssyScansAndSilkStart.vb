Imports MGCPCB
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Devices
Imports Licensing


Namespace place_designators
Partial Public Class Main_Form
    Inherits Form

    ''' <summary>
    ''' This scans along the right side of the part at a fixed x, first from the centre upward, then
    ''' from the centre downward. It returns True at the first position that passes check_assy_text.
    ''' TextRect.CenterX and CenterY are left at that position.
    ''' </summary>
    Public Function assy_scan_right() As Boolean

        Dim xpos As Double
        Dim j As Integer

        Dim cx As Double
        Dim cy As Double
        Dim y_dis As Double
        Dim x_dis As Double

        cx = (minx + maxx) / 2.0
        cy = (miny + maxy) / 2.0

        x_dis = (maxx - minx) / 2.0
        y_dis = (maxy - miny) / 2.0

        Dim vmin As Double = cy - y_dis
        Dim vmax As Double = cy + y_dis
        Dim hmin As Double = cx - x_dis
        Dim hmax As Double = cx + x_dis

        'we've already checked top right and bottom right, just scan along the right side
        'as we scan along the right side we'll be moving upwards
        'we need close lines with higher y values

        'at this point even if the assy text is mirrored it's still above or below the part

        'first calculate the x pos we will use for all of the checks
        'and don't let it be too close to the part
        If TextRect.X > TextRect.Y Then
            xpos = hmax + gap + (TextRect.X * assyplace_l_factor)
        Else
            xpos = hmax + gap + (TextRect.X * assyplace_h_factor)
        End If

        ' About five steps cover the span from the centre to the side's end. Example: y_dis 12 and
        ' dist_past_part_edge 8 give Int(20 / 5) = 4. A small part can give Int(0.6) = 0, and a
        ' For loop with Step 0 never ends, so it is forced to 1.
        scan_step = Int((y_dis + dist_past_part_edge) / 5)
        If scan_step = 0 Then scan_step = 1


        For j = CInt(cy) To CInt(vmax + dist_past_part_edge) Step scan_step

            TextRect.CenterX = xpos
            TextRect.CenterY = j
            pass_check = False
            check_assy_text(TextRect)

            'as soon as one passes return
            'when comp is placed highlight area occupied by the placed comp
            If pass_check = True Then
                Return True
            End If

        Next

        'now try lower y values relative to part
        For j = CInt(cy) To CInt(vmin - dist_past_part_edge) Step (-1 * scan_step)

            TextRect.CenterX = xpos
            TextRect.CenterY = j
            pass_check = False
            check_assy_text(TextRect)

            'as soon as one passes return
            'when comp is placed highlight area occupied by the placed comp
            If pass_check = True Then
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' This tries the right, left, top and bottom in that order. Each scan moves away from the part
    ''' by up to max_cross_dist, in about five steps. It returns True at the first position that
    ''' passes.
    ''' </summary>
    Public Function assy_scan_cross() As Boolean

        Dim xpos As Double
        Dim ypos As Double
        Dim i As Integer

        'places to left, right, above and below
        'seems to be the order of priorty
        'we want to move away from the part as much as possible

        'might like to not scan all along top first but guess as need to prioritize preserved items over those had to cross part
        'so go along the top first as have found that the first place is often the best

        'seems to be right then left
        'top then bottom


        'decided not to add dist past part edge here
        If TextRect.X > TextRect.Y Then
            xpos = ((minx + maxx) / 2.0) + ((maxx - minx) / 2.0 + (TextRect.X * assyplace_l_factor)) + gap
        Else
            xpos = ((minx + maxx) / 2.0) + ((maxx - minx) / 2.0 + (TextRect.X * assyplace_h_factor)) + gap
        End If
        ypos = (miny + maxy) / 2.0

        scan_step = Int(max_cross_dist / 5)
        If scan_step = 0 Then scan_step = 1

        For i = CInt(xpos) To CInt(Math.Round(xpos) + max_cross_dist) Step scan_step

            TextRect.CenterX = i
            TextRect.CenterY = ypos
            pass_check = False
            check_assy_text(TextRect)

            'as soon as one passes return
            'when comp is placed highlight area occupied by the placed comp
            If pass_check = True Then
                Return True
            End If

        Next

        'try to the left
        If TextRect.X > TextRect.Y Then
            xpos = ((minx + maxx) / 2.0) - ((maxx - minx) / 2.0 + (TextRect.X * assyplace_l_factor))
        Else
            xpos = ((minx + maxx) / 2.0) - ((maxx - minx) / 2.0 + (TextRect.X * assyplace_h_factor))
        End If
        ypos = (miny + maxy) / 2.0

        For i = CInt(xpos) To CInt(Math.Round(xpos) - max_cross_dist) Step (-1 * scan_step)

            TextRect.CenterX = i
            TextRect.CenterY = ypos
            pass_check = False
            check_assy_text(TextRect)

            'as soon as one passes return
            'when comp is placed highlight area occupied by the placed comp
            If pass_check = True Then
                Return True
            End If

        Next

        'try up
        If TextRect.X > TextRect.Y Then
            ypos = ((miny + maxy) / 2.0) - ((maxy - miny) / 2.0 + (TextRect.Y * assyplace_h_factor))
        Else
            ypos = ((miny + maxy) / 2.0) - ((maxy - miny) / 2.0 + (TextRect.Y * assyplace_l_factor))
        End If
        xpos = (minx + maxx) / 2.0

        scan_step = Int(max_cross_dist / 5)
        If scan_step = 0 Then scan_step = 1

        For i = CInt(ypos) To CInt(Math.Round(ypos) - max_cross_dist) Step (-1 * scan_step)

            TextRect.CenterX = xpos
            TextRect.CenterY = i
            pass_check = False
            check_assy_text(TextRect)

            'as soon as one passes return
            'when comp is placed highlight area occupied by the placed comp
            If pass_check = True Then
                Return True
            End If

        Next

        'try down
        If TextRect.X > TextRect.Y Then
            ypos = ((miny + maxy) / 2.0) + ((maxy - miny) / 2.0 + (TextRect.Y * assyplace_h_factor))
        Else
            ypos = ((miny + maxy) / 2.0) + ((maxy - miny) / 2.0 + (TextRect.Y * assyplace_l_factor))
        End If
        xpos = (minx + maxx) / 2.0

        For i = CInt(ypos) To CInt(Math.Round(ypos) + max_cross_dist) Step scan_step

            TextRect.CenterX = xpos
            TextRect.CenterY = i
            pass_check = False
            check_assy_text(TextRect)

            'as soon as one passes return
            'when comp is placed highlight area occupied by the placed comp
            If pass_check = True Then
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' The result goes into pass_check rather than a return value. RectMinX, rcty1, RectMaxX and
    ''' rcty2 are left holding the last box tested.
    ''' </summary>
    Sub check_assy_text(ByVal rct As txt_rect)

        Dim goodness As Integer
        Dim g_obj As Object
        Dim g_line As Geometry

        Dim x_dis As Double
        Dim y_dis As Double
        Dim coll_radius As Double

        Dim g_lines_coll As Objects
        Dim g_refdes_coll As Objects

        goodness = 0

        ' The centre must lie inside the board outline before any corners are tested.
        If board_geom.IsPointEnclosed(rct.CenterX, rct.CenterY, EPcbUnit.epcbUnitCurrent) = False Then
            pass_check = False
            Exit Sub
        End If

        ' rct.X and rct.Y are half-sizes, so the box spans twice each about the centre.
        RectMinX = rct.CenterX - rct.X
        rcty1 = rct.CenterY - rct.Y
        RectMaxX = rct.CenterX + rct.X
        rcty2 = rct.CenterY + rct.Y

        'check that warning box is inside board outline
        If is_rect_inside_board(RectMinX, rcty1, RectMaxX, rcty2) = False Then
            pass_check = False
            Exit Sub
        End If

        g_lines_coll = CadAutomation.ActiveDocument.Pick(RectMinX, rcty1, RectMaxX, rcty2, _
                                EPcbObjectClassType.epcbObjectClassFabricationLayerGfx, _
                                Nothing, _
                                True, _
                                True, _
                                EPcbUnit.epcbUnitCurrent)

        g_refdes_coll = CadAutomation.ActiveDocument.Pick(RectMinX, rcty1, RectMaxX, rcty2, _
                                EPcbObjectClassType.epcbObjectClassFabricationLayerText, _
                                Nothing, _
                                True, _
                                True, _
                                EPcbUnit.epcbUnitCurrent)

        ' More than five fabrication graphics under the box fails the position outright, without
        ' looking at what they are.
        If g_lines_coll.Count > 5 Then

            goodness = 1

        Else

            'check for circles first

            For Each g_obj In g_lines_coll

                g_line = g_obj.Geometry

                If g_line.IsCircle = True Then

                    x_dis = rct.X * 2.0
                    y_dis = rct.Y * 2.0

                    coll_radius = Math.Sqrt(x_dis ^ 2 + y_dis ^ 2)
                    ' A circle is skipped when its diameter is larger than the diagonal of the
                    ' full text box and its centre is offset by more than 2, so text can sit
                    ' inside a large circle outline. Example: half-sizes 30 and 10 give a diagonal
                    ' of sqrt(60^2 + 20^2) = 63.2, so a circle of radius 40 (diameter 80) is
                    ' skipped.
                    If (g_line.CircleX(EPcbUnit.epcbUnitCurrent) - rct.CenterX > 2 Or g_line.CircleY(EPcbUnit.epcbUnitCurrent) - rct.CenterY > 2) AndAlso coll_radius < (2.0 * g_line.CircleR(EPcbUnit.epcbUnitCurrent)) Then
                        GoTo 1
                    End If

                End If

                ' Among the picked graphics, only objects whose display type is "Polygon" count
                ' against the position.
                If g_obj.DisplayStringType() = "Polygon" Then
                    goodness = goodness + 1
                End If

1:
                g_line = Nothing

            Next

        End If

        If goodness = 0 Then

            ' Any two fabrication texts under the box fail it. A single text passes only if it is
            ' this part's own designator.
            If g_refdes_coll.Count > 1 Then

                pass_check = False

            ElseIf g_refdes_coll.Count = 1 Then

                Dim refdes_found As Boolean = False
                For Each g_refdes As FabricationLayerText In g_refdes_coll

                    ' Texts are matched by their string, so the part's own text sitting in the box
                    ' does not block it.
                    If g_refdes.TextString = refdes Then
                        refdes_found = True

                    End If

                Next

                If refdes_found = True Then

                    pass_check = True

                Else

                    'we are only worried about other refdes - not other types of text

                    pass_check = False

                End If

            Else

                pass_check = True

            End If

        Else

            pass_check = False

        End If

    End Sub

    Public Function place_silk_refdes_starter() As Boolean

        '(re)direct all the refdes with layer set to fabrication/silkscreen and layer top/bottom/both

        'if comps selected but want to preserve selection then make the selected comps list
        If chk_start_with_selected_refdes.Checked = True Then
            ' 2 means the run restores the user's earlier selection from the saved texts before
            ' processing.
            comp_selected = 2
            Dim fablist As MGCPCB.FabricationLayerTexts
            fablist = CadAutomation.ActiveDocument.FabricationLayerTexts(MGCPCB.EPcbFabricationType.epcbFabAll, _
                                                     MGCPCB.EPcbSelectionType.epcbSelectSelected, _
                                                     MGCPCB.EPcbSide.epcbSideTopOrBottom, _
                                                     True)

            selected_fabtext_list = New Dictionary(Of String, Component)

            Debug.Print("we have a total of " & fablist.Count & " selected fabtexts")

            For Each fabtxt As FabricationLayerText In fablist

                ' Dictionary.Add throws if two selected texts share the same string, so duplicate
                ' designators in the selection stop the run here.
                selected_fabtext_list.Add(fabtxt.TextString, fabtxt.Parent)

            Next

        End If

        current_unit = CInt(CadAutomation.ActiveDocument.CurrentUnit)
        ' All numeric inputs and scan distances are taken as mils from here on. The user's unit is
        ' saved so it can be restored after a normal finish.
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils

        Dim gui As MGCPCB.Gui
        gui = CadAutomation.CadApplication.Gui
        Dim view As MGCPCB.View
        view = CadAutomation.ActiveDocument.ActiveView

        Dim disp_ctrl As MGCPCB.DisplayControl
        disp_ctrl = view.DisplayControl

        Dim worker As System.Threading.Thread

        txt_type = Main_Form.txt_types.txt_silk_refdes


        If one_comp = False Then

            side = lay_side.col_top_side

            setup_layers()

        End If

        need_to_fix.Clear()

        silkfont_str = lst_silk_fonts.Text
        ' CInt throws on a non-numeric entry, so bad input stops the run here, before the worker
        ' starts.
        silk_refdes_ht_start = CInt(txt_silk_refdes_ht_start.Text)

        min_silk_refdes_ht = CInt(MinSilkRefdesHeightBox.Text)
        max_cross_dist = CInt(MaxCrossDistBox.Text)
        dist_past_part_edge = CInt(DistPastPartEdgeBox.Text)

        If one_comp = False Then
            lst_need_to_fix.Items.Clear()
        End If

        ' The inputs are read on the UI thread first. The placement runs on a background thread,
        ' so it does not keep the process alive when the form closes.
        worker = New System.Threading.Thread(AddressOf place_silk_refdes)
        worker.IsBackground = True 'run the thread in background
        worker.Start()

    End Function

    Function place_silk_refdes() As Boolean

        Dim brd_comps As MGCPCB.Components = Nothing

        If comp_selected = 1 Then
            brd_comps = CadAutomation.ActiveDocument.Components(MGCPCB.EPcbSelectionType.epcbSelectSelected, _
                                        MGCPCB.EPcbComponentType.epcbCompAll, _
                                        MGCPCB.EPcbCelltype.epcbCelltypePackage, _
                                        "")
        ElseIf comp_selected = 2 Then

            'just adding back the selection list to the selected flag of the component
            For Each e As KeyValuePair(Of String, Component) In selected_fabtext_list
                Debug.Print(e.Key)
                Dim comp As MGCPCB.Component = e.Value
                comp.Selected = True
            Next

            brd_comps = CadAutomation.ActiveDocument.Components(MGCPCB.EPcbSelectionType.epcbSelectSelected, _
                            MGCPCB.EPcbComponentType.epcbCompAll, _
                            MGCPCB.EPcbCelltype.epcbCelltypePackage, _
                            "")

        Else

            brd_comps = CadAutomation.ActiveDocument.Components(MGCPCB.EPcbSelectionType.epcbSelectAll, _
                            MGCPCB.EPcbComponentType.epcbCompAll, _
                            MGCPCB.EPcbCelltype.epcbCelltypePackage, _
                            "")

        End If

        ' A single-part run replaces whichever set was chosen above. It is filtered by
        ' one_comp_ref and covers all cell types, not only packages.
        If one_comp Then

            brd_comps = CadAutomation.ActiveDocument.Components(MGCPCB.EPcbSelectionType.epcbSelectAll, _
                           MGCPCB.EPcbComponentType.epcbCompAll, _
                           MGCPCB.EPcbCelltype.epcbCelltypeAll, _
                           one_comp_ref)

        End If

        status_value = "Setup and measuring"

        ' This runs on the worker thread, so label updates go through Invoke.
        Dim tmp = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
        System.Windows.Forms.Application.DoEvents()

        Dim val As String
        Dim obj As Object

        reflist_to_preserve.Clear()


        For Each obj In chklst_preserve.CheckedItems()
            val = obj.ToString
            Dim tmp2 = reflist_to_preserve.Add(val)
        Next

        If brd_comps Is Nothing Then

            Dim tmp3 = MsgBox("Please press Select Components (board) first", MsgBoxStyle.OkOnly)

        Else

            status_value = "Caching part info"

            Dim tmp4 = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
            System.Windows.Forms.Application.DoEvents()

            modify_reflist_to_show()

            If terminate = True Then
                silk_auto_place_terminated()
                Return False
            End If

            status_value = "Setup silk components for top package layout"

            Dim tmp5 = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
            System.Windows.Forms.Application.DoEvents()

            ' The silkscreen layer set is rebuilt for each side before prepare_comps, and
            ' comps_to_ignore starts empty again for each side. Top is processed fully before
            ' bottom.
            fabside = EPcbSide.epcbSideTop
            fablos = CadAutomation.CadApplication.Utility.NewLayerObjects
            fablo = CadAutomation.CadApplication.Utility.NewLayerObject
            fablo.SetFabricationLayer(MGCPCB.EPcbFabricationType.epcbFabSilkscreen, fabside)
            fablos.Add(fablo)

            'create a list of comps that are already placed (in assy) and add these to the ignore list
            comps_to_ignore = New List(Of String)

            prepare_comps(brd_comps, Main_Form.txt_types.txt_silk_refdes, fabside)

            status_value = "Ordering and preparing for processing"

            Dim tmp6 = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
            System.Windows.Forms.Application.DoEvents()

            order_comps_by_size(brd_comps)

            process_silk_designators(EPcbSide.epcbSideTop)

            side = lay_side.col_bottom_side

            txt_type = Main_Form.txt_types.txt_silk_refdes

            If one_comp = False Then
                setup_layers()
            End If

            ' Termination is checked only between phases. A side already being processed runs to
            ' the end.
            If terminate = True Then
                silk_auto_place_terminated()
                Exit Function
            End If

            status_value = "Setup silk components for bottom package layout"

            Dim tmp7 = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
            System.Windows.Forms.Application.DoEvents()

            fabside = EPcbSide.epcbSideBottom
            fablos = CadAutomation.CadApplication.Utility.NewLayerObjects
            fablo = CadAutomation.CadApplication.Utility.NewLayerObject
            fablo.SetFabricationLayer(MGCPCB.EPcbFabricationType.epcbFabSilkscreen, fabside)
            fablos.Add(fablo)

            comps_to_ignore = New List(Of String)

            prepare_comps(brd_comps, Main_Form.txt_types.txt_silk_refdes, fabside)

            status_value = "Ordering and preparing for processing"

            Dim tmp8 = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
            System.Windows.Forms.Application.DoEvents()

            order_comps_by_size(brd_comps)

            process_silk_designators(EPcbSide.epcbSideBottom)


            If terminate = True Then
                silk_auto_place_terminated()
                Exit Function
            End If

            ' The sorted list and the fix list are cleared after the count is reported, so a later
            ' run starts empty.
            SortedComponents.Clear()

            status_value = ""

            If one_comp = True Then

                status_value = "Single refdes complete"

            Else

                status_value = "Bottom complete; "

            End If

            status_value = status_value & need_to_fix.Count & " designators need to be fixed manually"

            Dim tmp9 = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})

            need_to_fix.Clear()

            ' The saved unit was stored as an Integer and is cast back to EPcbUnit.
            CadAutomation.ActiveDocument.CurrentUnit = CType(current_unit, EPcbUnit)

            If one_comp = False Then
                setup_layers_for_silk()
                CadAutomation.ActiveDocument.ActiveView.SetExtentsToBoard()
            End If

            Return True

        End If

    End Function

    Sub silk_auto_place_terminated()

        status_value = "Silk auto place terminated by user"

        Dim tmp = _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})

        ' The progress bar is reset through Invoke because this can be called from the worker
        ' thread.
        pb_value = 0
        Dim tmp_pb = pb_status.Invoke(New set_pb_value(AddressOf set_pb), New Object() {pb_value})

        setup_layers_for_silk()
    End Sub


End Class
End Namespace
