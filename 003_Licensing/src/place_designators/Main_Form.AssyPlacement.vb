Imports MGCPCB
Imports System.Diagnostics
Imports Licensing


Namespace place_designators
Partial Public Class Main_Form
    Inherits Form

    Public Sub place_assy_refdes()

        Dim comps As Components = Nothing
        ' When comp_selected is 1, only the currently selected components are gathered; otherwise
        ' every component is gathered.
        If comp_selected = 1 Then
            comps = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectSelected, EPcbComponentType.epcbCompAll, EPcbCelltype.epcbCelltypeAll, ResourceStrings.DecodeString(2685))
        Else
            comps = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectAll, EPcbComponentType.epcbCompAll, EPcbCelltype.epcbCelltypeAll, ResourceStrings.DecodeString(2685))
        End If

        ' In single-component mode this replaces either earlier result with a lookup by the name
        ' in one_comp_ref.
        If one_comp Then comps = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectAll, EPcbComponentType.epcbCompAll, EPcbCelltype.epcbCelltypeAll, one_comp_ref)

        Debug.Print("Total components found> " & CStr(comps.Count) & ResourceStrings.DecodeString(13982))
        reflist_to_preserve.Clear()

        Debug.Print("Total components found> " & CStr(comps.Count) & ResourceStrings.DecodeString(14067))
        ' The timer runs from here through both passes, so the per-component times shown later
        ' also include the ordering and preparation steps.
        _timer.Start() 'TIMER START! For time calculations

        order_comps_by_size(comps)

        Debug.Print("Total components found> " & CStr(comps.Count) & ResourceStrings.DecodeString(14192))

        ' Every gathered component is deselected in a single transaction, so each one is selected
        ' only while its own transaction runs.
        If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            For Each comp In comps
                comp.Selected = False
            Next
            CadAutomation.ActiveDocument.TransactionEnd(True)
        End If
        If terminate Then
            assy_auto_place_terminated()
            Exit Sub
        End If

        ' The first pass uses whatever value side holds on entry; side is set to 2 only after this
        ' pass.
        prepare_comps(comps, 1, 1)
        process_assy_designators()

        side = 2
        txt_type = 1
        If terminate Then
            assy_auto_place_terminated()
            Exit Sub
        End If
        ' Layer setup is skipped in single-component mode, so the display stays as it was.
        If one_comp = False Then setup_layers()

        ' Second pass: with side now 2, process_assy_designators matches components whose Side is
        ' 512.
        prepare_comps(comps, 1, 512)
        process_assy_designators()
        If terminate Then
            assy_auto_place_terminated()
            Exit Sub
        End If

        SortedComponents.Clear()
        status_value = ""

        ' In single-component mode the count is appended straight after this text, with no
        ' separator.
        If one_comp Then status_value = "No placement of assy ref in 1 component mode"
        status_value = status_value & CStr(need_to_fix.Count) & " REQUIRE FURTHER ATTENTION."


        _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
        need_to_fix.Clear()

        ' Outside single-component mode the side and layers go back to side 1, and the document
        ' unit is restored from current_unit before zooming to the board.
        If one_comp = False Then

            side = 1
            txt_type = 1
            setup_layers()

            CadAutomation.ActiveDocument.CurrentUnit = current_unit
            CadAutomation.ActiveDocument.ActiveView.SetExtentsToBoard()
        End If

        _timer.Stop() 'TIMER STOP
        ElapsedTime = _timer.Elapsed 'TIMER TIME SPAN
        ' Minutes and Seconds are parts of the TimeSpan, so 125.25 s prints as "2 minutes, 5.25
        ' seconds".
        Debug.Print("Total process time> " & CStr(CDbl(ElapsedTime.Minutes)) & " minutes, " & CStr(ElapsedTime.Seconds + (ElapsedTime.Milliseconds / 1000)) & " seconds.")


    End Sub

    ''' <summary>
    ''' Used when terminate is set: shows the termination message, resets the progress bar to 0 and
    ''' reapplies the layer setup.
    ''' </summary>
    Public Sub assy_auto_place_terminated()
        status_value = "PROCESS TERMINATED BY USER"
        _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
        pb_value = 0
        pb_status.Invoke(New set_pb_value(AddressOf set_pb), New Object() {pb_value})

        Call setup_layers_for_assy()

    End Sub

    ''' <summary>
    ''' Each entry of SortedComponents is looked up with FindComponent and edited in its own
    ''' transaction with DRC off. Only texts of assembly type on components whose Side matches the
    ''' current side are changed.
    ''' </summary>
    Public Sub process_assy_designators()
        Debug.Print("Process assy designators called")

        Dim obj_cnt, comp_cnt, x As Integer

        Dim s_fabtxt As FabricationLayerTexts
        Dim fabtxt As FabricationLayerText
        Dim active_view As View

        Dim orig_comp_count As Integer
        ' The count is captured once and used as the denominator for the status text and the
        ' progress bar.
        orig_comp_count = SortedComponents.Count

        comp_cnt = 0
        obj_cnt = 0
        obj_mode = 0
        Debug.Print("In process_reference_designators sub cmps.count = " & CStr(SortedComponents.Count))

        For x = 0 To SortedComponents.Count - 1

            If terminate = True Then
                assy_auto_place_terminated()
                Exit Sub
            End If


            ' If a transaction cannot start, a message is shown and Application.Exit is called.
            If CadAutomation.ActiveDocument.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then



                comp = Nothing

                comp = CadAutomation.ActiveDocument.FindComponent(SortedComponents(x))
                refdes = comp.RefDes

                ' A reference designator beginning with "_drc" jumps to next_comp, so that
                ' component is not counted in the progress figures.
                If InStr(1, comp.RefDes, "_drc") = 1 Then GoTo next_comp
                Debug.Print("Working on assy_auto_place " & comp.RefDes)
                comp.Selected = True

                ' The three factors are reread from the text boxes for every component, so edits
                ' made during a run apply to later components.
                assylfactor = txt_assylfactor.Text
                assyplace_l_factor = txt_assyplace_l_factor.Text
                assyplace_h_factor = txt_assyplace_h_factor.Text


                Dim side_select As Integer

                If side = 1 Then
                    side_select = 1
                Else
                    side_select = 512
                End If


                ' side 1 maps to Side 1 and any other value maps to 512; non-matching components
                ' are still counted below.
                If comp.Side = side_select Then


                    active_view = CadAutomation.ActiveDocument.ActiveView
                    get_extents_for_assytxt(comp)
                    ' get_extents_for_assytxt fills minx, miny, maxx and maxy; the view is zoomed
                    ' there, and the same box sets the text's centre and orientation.
                    active_view.SetExtentsEx(minx, miny, maxx, maxy, True, EPcbUnit.epcbUnitCurrent)


                    Dim transpose As Integer

                    ' A box taller than it is wide rotates the text: 90 degrees on side 1 and 270
                    ' otherwise.
                    If (maxx - minx) < (maxy - miny) Then transpose = 1 Else transpose = 0


                    s_fabtxt = comp.FabricationLayerTexts(EPcbFabricationType.epcbFabAll, EPcbSelectionType.epcbSelectAll, EPcbSide.epcbSideTopOrBottom)


                    fabtxt = Nothing
                    For Each fabtxt In s_fabtxt


                        If fabtxt.Type = EPcbFabricationType.epcbFabAssembly Then

                            ' Ensure that we only fix 1 designator
                            ' Sometimes the font string gets selected and deleted.
                            If fabtxt.TextString <> comp.RefDes Then
                                Try
                                    fabtxt.Format.Font = assyfont_str
                                Catch ex As Exception
                                    Dim msg As String = "Cannot place designators, some important font were not found. Autoplacer will exit."
                                    Dim style As MsgBoxStyle = MsgBoxStyle.OkCancel
                                    Dim message = MsgBox(msg, style) ' Response contains the value of the button.
                                    System.Windows.Forms.Application.Exit()
                                End Try
                                Continue For
                            End If

                            If transpose = 0 Then
                                fabtxt.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 0
                            Else
                                If side = 1 Then
                                    fabtxt.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 90
                                Else
                                    fabtxt.Format.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees) = 270
                                End If
                            End If

                            fabtxt.Move((minx + maxx) / 2, (miny + maxy) / 2, EPcbUnit.epcbUnitCurrent) ' move text  to center of bounding box.
                            fabtxt.Format.HorizontalJust = EPcbHorizontalJustification.epcbJustifyHCenter
                            fabtxt.Format.VerticalJust = EPcbVerticalJustification.epcbJustifyVCenter
                            ' Text is mirrored on every component whose Side is not the top side.
                            If comp.Side = EPcbSide.epcbSideTop Then fabtxt.Format.Mirrored = False Else fabtxt.Format.Mirrored = True

                            Try
                                fabtxt.Format.Font = assyfont_str
                            Catch ex As Exception
                                Dim msg As String = "Cannot place designators, some important font were not found. Autoplacer will exit."
                                Dim style As MsgBoxStyle = MsgBoxStyle.OkCancel
                                Dim message = MsgBox(msg, style) ' Response contains the value of the button.
                                System.Windows.Forms.Application.Exit()
                            End Try

                            fabtxt.Format.Bold = False

                            ' A text starting with "*" gets a height halfway between the start and
                            ' minimum heights, truncated by Int: 10 and 4 give 7. It then jumps to
                            ' next_comp, skipping the remaining texts and the progress update.
                            If InStr(fabtxt.TextString, "*") = 1 Then ' we have a logo.
                                fabtxt.Format.Height(EPcbUnit.epcbUnitCurrent) = Int(((CDbl(txt_assy_refdes_ht_start.Text) - CDbl(_minRefdesHeightBox.Text)) / 2) + CDbl(_minRefdesHeightBox.Text))

                                GoTo next_comp
                            End If

                            ' moveassytext takes the text and the transpose flag after centring,
                            ' justification, font and bold have been set.
                            moveassytext(fabtxt, transpose)
                        End If
                    Next
                End If

                comp_cnt = comp_cnt + 1
                ElapsedTime = _timer.Elapsed 'TIMER TIME SPAN
                Dim secs, secs_per_comp As Double
                secs = ElapsedTime.TotalSeconds
                ' Time since the timer started is divided by the components counted so far in this
                ' pass and rounded to 2 places.
                secs_per_comp = Math.Round(((secs / comp_cnt)), 2)

                status_value = "Processing component # " & CStr(comp_cnt) & " of " & CStr(orig_comp_count) & ". Components needing attention = " & CStr(need_to_fix.Count) & ". Time per completed component = " & CStr(secs_per_comp) & ResourceStrings.DecodeString(14889)

                _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})
                ' Progress is truncated to a whole percent: 3 of 8 gives 37.
                pb_value = Int((comp_cnt / orig_comp_count) * 100)
                pb_status.Invoke(New set_pb_value(AddressOf set_pb), New Object() {pb_value})
                ' Lets pending window messages be handled so the label and progress bar repaint
                ' during the loop.
                System.Windows.Forms.Application.DoEvents()
' Normal flow and both GoTo jumps land here, so the open transaction is ended with True in every
' one of these cases.
next_comp:
                comp = Nothing

                CadAutomation.ActiveDocument.TransactionEnd(True)
            Else
                Dim msg As String = "Cannot start transaction!"
                Dim style As MsgBoxStyle = MsgBoxStyle.OkOnly
                Dim message = MsgBox(msg, style) ' Response contains the value of the button.

                System.Windows.Forms.Application.Exit()

            End If
        Next


        ' The final status keeps only the count of components needing attention, and the bar is
        ' reset for the next pass.
        status_value = CStr(need_to_fix.Count) & " REQUIRE FURTHER ATTENTION."

        _statusLabel.Invoke(New set_status_value(AddressOf set_status), New Object() {status_value})

        pb_value = 0
        pb_status.Invoke(New set_pb_value(AddressOf set_pb), New Object() {pb_value})
    End Sub


End Class
End Namespace
