' Provides silkscreen and assembly text helpers on the main form, driving the open PCB document
' through Licensing.CadAutomation. The routines fill the silk and assembly font lists, set
' reference-designator text orientation with progress feedback, lock and unlock silkscreen text
' through a LOCKED property, clear user layers, and start or stop the placement timer. The two
' setup routines set the shared PcbGui, view, Display, side and txt_type fields before calling
' setup_layers. save_error_list and load_error_list carry txt_type and the to-fix list through the
' file at error_file_path. A diagnostic routine picks objects in a fixed rectangle and reports
' them in one message box.
Namespace place_designators
    Partial Public Class Main_Form
        Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Gathers fabrication-layer texts and pins inside a fixed rectangle and shows their
        ''' properties, plus soldermask positions for some object types, in a single message box.
        ''' </summary>
        Sub pick_test_bak2()
            Dim pick_area_array(0 To 3) As Object

            'the following basically creates a rectangular area that will
            'capture anything within that area.
            pick_area_array(0) = 6200
            pick_area_array(1) = -165
            pick_area_array(2) = 6300
            pick_area_array(3) = -130

            Dim test = Licensing.CadAutomation.ActiveDocument.Pick( _
            pick_area_array(0), pick_area_array(1), _
            pick_area_array(2), pick_area_array(3), _
            MGCPCB.EPcbObjectClassType.epcbObjectClassConductorLayerGfx, Nothing, True, True, MGCPCB.EPcbUnit.epcbUnitCurrent)


            Dim pick_obj = Licensing.CadAutomation.ActiveDocument.Pick( _
            pick_area_array(0), pick_area_array(1), _
            pick_area_array(2), pick_area_array(3), _
            MGCPCB.EPcbObjectClassType.epcbObjectClassPin, Nothing, True, True, MGCPCB.EPcbUnit.epcbUnitCurrent)


            Dim found_silk = Licensing.CadAutomation.ActiveDocument.Pick( _
            pick_area_array(0), pick_area_array(1), _
            pick_area_array(2), pick_area_array(3), _
            MGCPCB.EPcbObjectClassType.epcbObjectClassFabricationLayerText, Nothing, True, True, MGCPCB.EPcbUnit.epcbUnitCurrent)

            Dim str = ""
            str &= vbCrLf

            str = str & "Number Legnth: " & found_silk.Count & vbCrLf

            For Each o In found_silk
                str &= vbLf
                str &= o.PropertyName & vbTab & vbTab & o.Value
            Next

            str &= vbCrLf


            ' Each picked object produces one tab-separated line with its refdes, type, net and
            ' find number.
            For Each obj In pick_obj

                str &= vbLf

                str &= obj.ComponentRefdes & vbTab & vbTab & vbTab
                str &= obj.Type & vbTab & vbTab & vbTab
                str &= obj.Net & vbTab & vbTab & "Find Number=" & vbTab
                str &= obj.FindNumber

                ' For Type 1, pin number 1 treats the object as a Pin and pin number 2 treats it
                ' as a Via. Only soldermask pads add X and Y lines, and those lines report the
                ' object's own position rather than the pad's.
                If obj.Type = 1 And obj.ComponentPinNumber = 1 Then
                    Dim test_pin As MGCPCB.Pin = obj
                    Dim fab_pads = test_pin.FabricationPads
                    For Each pad As MGCPCB.FabricationPad In fab_pads
                        If pad.Type = MGCPCB.EPcbFabricationPadType.epcbFabPadSoldermask Then
                            str &= vbLf
                            str &= vbTab & vbTab & vbTab & "SoldermaskX=" & vbTab & test_pin.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
                            str &= vbLf
                            str &= vbTab & vbTab & vbTab & "SoldermaskY=" & vbTab & test_pin.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)

                        End If
                    Next
                End If

                If obj.Type = 1 And obj.ComponentPinNumber = 2 Then

                    Dim test_via As MGCPCB.Via = obj
                    Dim fab_pads = test_via.FabricationPads

                    For Each pad As MGCPCB.FabricationPad In fab_pads
                        If pad.Type = MGCPCB.EPcbFabricationPadType.epcbFabPadSoldermask Then
                            str &= vbLf
                            str &= vbTab & vbTab & vbTab & "SoldermaskX=" & vbTab & test_via.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
                            str &= vbLf
                            str &= vbTab & vbTab & vbTab & "SoldermaskY=" & vbTab & test_via.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)

                        End If
                    Next

                End If

                ' Type 4 with pin number 2 gets a fixed note instead of coordinates.
                If obj.Type = 4 And obj.ComponentPinNumber = 2 Then
                    str &= vbLf
                    str &= vbTab & vbTab & vbTab & "SoldermaskX&Y=Not Needed"
                End If


                str &= vbLf
            Next

            MsgBox(str)

        End Sub

        ''' <summary>
        ''' Every installed family goes to the assembly list. The silk list gets families whose
        ''' names contain "Hershey" or "Shx", plus each .fon file under sdd_home\Font. A family
        ''' matching both substrings is added twice.
        ''' </summary>
        Sub list_fonts()

            Dim oInstalledFonts As New System.Drawing.Text.InstalledFontCollection()
            Dim aFontFamilies() As System.Drawing.FontFamily = oInstalledFonts.Families()
            Dim oFontFamily As System.Drawing.FontFamily

            For Each oFontFamily In aFontFamilies
                Dim lb_index = Me.lst_assy_fonts.Items.Add(oFontFamily.Name)

                ' InStr returns the match position, so any nonzero result counts as True.
                If InStr(oFontFamily.Name, "Hershey") Then
                    lst_silk_fonts.Items.Add(oFontFamily.Name)
                End If

                If InStr(oFontFamily.Name, "Shx") Then
                    lst_silk_fonts.Items.Add(oFontFamily.Name)
                End If
            Next oFontFamily

            ' DirectoryInfo.GetFiles throws if this folder does not exist, so sdd_home must point
            ' at a folder that contains Font.
            Dim font_dir = sdd_home & "\Font\"
            Dim directory As New IO.DirectoryInfo(font_dir)
            Dim aryFi As IO.FileInfo() = directory.GetFiles("*.fon")
            Dim fi As IO.FileInfo

            For Each fi In aryFi

                ' Replace removes every ".fon" occurrence in the name, not only the extension.
                Dim font_name = fi.Name.Replace(".fon", "")
                Dim lb_index = Me.lst_silk_fonts.Items.Add(font_name)

            Next fi

        End Sub

        ''' <summary>
        ''' Rewrites the orientation of each component's refdes fabrication texts: 180 becomes 0; on
        ''' the top side 270 becomes 90, and on any other side 90 becomes 270.
        ''' </summary>
        Sub fix_orientations()

            status_value = "Fixing orientations..."

            Dim t1 = Me._statusLabel.Invoke(New set_status_value(AddressOf set_status), status_value)

            Dim comps As MGCPCB.Components = Licensing.CadAutomation.ActiveDocument.Components()
            ' The bar takes one step per component, so it reaches Maximum exactly when the loop
            ' ends.
            Me.pb_status.Maximum = comps.Count
            Me.pb_status.Minimum = 0
            Me.pb_status.Step = 1

            For Each comp As MGCPCB.Component In comps
                Dim fab_text = comp.FabricationLayerTexts()
                For Each silktext As MGCPCB.FabricationLayerText In fab_text
                    ' The first text that is not the refdes jumps to end_of_item, so any later
                    ' texts on that component are not examined.
                    If silktext.TextString <> comp.RefDes Then
                        GoTo end_of_item
                    End If

                    ' The 180 check runs before the side checks, so a text changed to 0 here is
                    ' left alone by them. For example, a bottom text at 180 ends at 0.
                    If silktext.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 180.0 Then
                        Debug.Print(comp.RefDes & " needs to be fixed.")
                        silktext.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 0.0
                    End If

                    If comp.Side = MGCPCB.EPcbSide.epcbSideTop Then
                        If silktext.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 270.0 Then
                            silktext.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 90
                        End If
                    Else
                        If silktext.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 90.0 Then
                            silktext.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 270
                        End If
                    End If


                Next

' The label sits after the inner loop so the progress step still runs for components that were cut
' short.
end_of_item:

                Me.pb_status.PerformStep()
                ' DoEvents lets the form repaint the bar while the loop holds the UI thread.
                Windows.Forms.Application.DoEvents()
            Next

            ' Resetting the bar lets the next run start from empty.
            Me.pb_status.Value = 0

            status_value = "Done!"

            Dim t2 = Me._statusLabel.Invoke(New set_status_value(AddressOf set_status), status_value)

        End Sub

        ''' <summary>
        ''' Each call flips t1_started and PlacementTimer.Enabled together, so they stay matched
        ''' only if nothing else changes them.
        ''' </summary>
        Public Sub TogglePolling()
            If t1_started = True Then
                PlacementTimer.Enabled = False
                t1_started = False
            Else
                PlacementTimer.Enabled = True
                t1_started = True
            End If
        End Sub

        ''' <summary>
        ''' The shared fields must be set before setup_layers runs. The silk setup uses txt_type 2
        ''' and the assembly setup uses 1, both with side 1.
        ''' </summary>
        Sub setup_layers_for_silk()

            PcbGui = Licensing.CadAutomation.CadApplication.Gui
            view = Licensing.CadAutomation.ActiveDocument.ActiveView
            Display = view.DisplayControl
            side = 1
            txt_type = 2

            setup_layers()

        End Sub

        Sub setup_layers_for_assy()


            PcbGui = Licensing.CadAutomation.CadApplication.Gui
            view = Licensing.CadAutomation.ActiveDocument.ActiveView
            Display = view.DisplayControl
            side = 1
            txt_type = 1

            setup_layers()

        End Sub

        Sub save_error_list()

            Dim values As System.Text.StringBuilder
            values = New System.Text.StringBuilder
            ' The first line records txt_type after a comma (load_error_list splits on it),
            ' followed by one label per line.
            values = values.AppendLine("Slient Orientation," & txt_type)

            For Each layer_text As ListViewItem In lst_need_to_fix.Items
                values = values.AppendLine(layer_text.Text)
            Next

            ' Writes to error_file_path, the same file load_error_list reads back; the Boolean
            ' result is not acted on.
            Dim res As Boolean = save_file_with_path(values.ToString, "", error_file_path)

        End Sub

        Sub load_error_list()

            ' The list is cleared first, so a missing file leaves it empty.
            Me.lst_need_to_fix.Items.Clear()

            If IO.File.Exists(error_file_path) = False Then
                MessageBox.Show(Me, "Cannot find error_list file.  Please run scan for one-layer text on layers first.", "Missing File", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Dim error_list = read_file(error_file_path)

                Dim txt_type_line As Integer
                Dim i As Integer
                ' Every line is scanned, so if several header lines exist, the last one sets
                ' txt_type and where the items start. txt_type takes line(1) converted from text.
                For i = 0 To error_list.Count - 1
                    If InStr(error_list(i), ",") > 0 Then
                        If InStr(error_list(i), "Slient Orientation") > 0 Then
                            Dim line() As String = Split(error_list(i), ",")
                            txt_type = line(1)
                            txt_type_line = i
                        End If
                    End If
                Next

                txt_type_line += 1

                For i = txt_type_line To error_list.Count - 1

                    ' Blank lines and any line containing a comma are kept out of the list.
                    If error_list(i) <> "" And InStr(error_list(i), ",") <= 0 Then
                        Me.lst_need_to_fix.Items.Add(error_list(i))
                    End If

                Next

            End If

        End Sub

        Sub clear_user_layer(ByVal userlayername As String)

            ' Both collections are gathered before either one is deleted.
            Dim userlayer_gfxs = Licensing.CadAutomation.ActiveDocument.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectAll, userlayername, True)
            'delete existing gfxs
            Dim userlayer_text = Licensing.CadAutomation.ActiveDocument.UserLayerTexts(MGCPCB.EPcbSelectionType.epcbSelectAll, userlayername, True)

            userlayer_gfxs.Delete()
            userlayer_text.Delete()

        End Sub

        Sub lock_selected()

            Dim fab_texts = Licensing.CadAutomation.ActiveDocument.FabricationLayerTexts(MGCPCB.EPcbFabricationType.epcbFabSilkscreen, MGCPCB.EPcbSelectionType.epcbSelectSelected, MGCPCB.EPcbSide.epcbSideTopOrBottom, True)
            For Each fab_text As MGCPCB.FabricationLayerText In fab_texts
                ' Sets LOCKED to True on each selected silkscreen text on either side; unlock_all
                ' removes it.
                Dim new_prop = fab_text.PutProperty("LOCKED", True)
            Next

        End Sub

        Sub unlock_all()

            Me._statusLabel.Text = "unlock all"

            ' Covers all silkscreen texts on both sides, not only the selected ones.
            Dim fab_texts = Licensing.CadAutomation.ActiveDocument.FabricationLayerTexts(MGCPCB.EPcbFabricationType.epcbFabSilkscreen, MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbSide.epcbSideTopOrBottom, True)
            For Each fab_text As MGCPCB.FabricationLayerText In fab_texts
                Dim props = fab_text.Properties

                For Each item In props
                    ' Only the first LOCKED property of a text is deleted. The GoTo then moves on
                    ' to the next text, so iteration does not continue over the properties after a
                    ' delete.
                    If item.Name = "LOCKED" Then
                        item.Delete()
                        GoTo end_of_unlock_loop
                    End If
                Next

end_of_unlock_loop:

            Next

            Me._statusLabel.Text = "Done!"

        End Sub

    End Class


End Namespace
