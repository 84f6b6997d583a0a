' Reads an RF control file with a fixed name from the open PCB document's folder and turns lines
' that begin with marker characters into the form's pin exit settings. It then shows or closes the
' form depending on what is selected in the design. A line is matched by its first character. A
' first pass fills mode, angle, distance, width, extension, side exit and the load flag, and a
' second, wider pass reads bend values only while bending is still enabled. Results go into
' form-level fields rather than being returned.
Imports System.IO
Imports Licensing

Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

#Region "Main"
    '///////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub ApplyPinExitSettings()
        Dim select_obj As MGCPCB.Pins
        Dim pads As ArrayList = New ArrayList
        Dim param() As String
        Dim i As Integer
        Dim temp As String
        Dim condat As MGCPCB.ConductiveAreas
        Dim temp_con As MGCPCB.ConductiveArea
        Dim vias As MGCPCB.Vias
        ' The file name never changes, so only a file named Test.rf next to the document is read.
        file_path = Path.Combine(PcbHelpers.PcbDocument.Path, "Test.rf")

        If File.Exists(file_path) = False Then
            MsgBox("Select an RF Control File", MsgBoxStyle.OkOnly)
        Else

            ' Defaults are reset on every call, so settings from an earlier file do not carry over
            ' unless the new file repeats them.
            add_bend = CBool(True)
            trace_width = CType(10, Double)
            pads = PcbHelpers.ReadLinesToList(file_path)

            With pads
                For i = 4 To (.Count - 4) Step 1
                    ' InStr = 1 means the line starts with the marker. Each marked value is taken
                    ' from the second comma field, so a marked line with no comma makes param(1)
                    ' throw.
                    If InStr(CType(.Item(i), String), "+") = 1 Then
                        param = Split(CType(pads.Item(i), String), ",")
                        mode = CInt(param(1))
                        If mode = 1 Then
                            ' Mode 1 reads the angle from the next line and fixes the distance at
                            ' 5. Mode 2 reads the distance from the next line and sets the angle
                            ' to 0. Any other mode keeps the defaults.
                            set_angle = CType(.Item(i + 1), Double)
                            set_distance = CType(5, Double)
                        ElseIf mode = 2 Then
                            set_distance = CType(.Item(i + 1), Double)
                            set_angle = CType(0, Integer)
                        End If

                    End If
                    If InStr(CType(.Item(i), String), "-") = 1 Then
                        add_bend = CType(CBool(0), Boolean)
                    End If
                    If InStr(CType(.Item(i), String), "&") = 1 Then
                        width_override = CType(CBool(0), Boolean)
                        param = Split(CType(pads.Item(i), String), ",")
                        trace_width = CType(param(1), Double)
                    End If
                    If InStr(CType(.Item(i), String), "/") = 1 Then
                        param = Split(CType(pads.Item(i), String), ",")
                        [extension] = CType(param(1), Double)

                    End If
                    If InStr(CType(.Item(i), String), "*") = 1 Then
                        param = Split(CType(pads.Item(i), String), ",")
                        side_exit_dir = CInt(param(1))
                        side_exit = CType(CBool(0), Boolean)

                    End If
                    If InStr(CType(.Item(i), String), ">") = 1 Then
                        param = Split(CType(pads.Item(i), String), ",")
                        ' A zero in the field clears the shared loaded flag, and any other number
                        ' sets it.
                        If CType(param(1), Double) = 0 Then
                            PcbHelpers.IsLoaded = False
                        Else
                            PcbHelpers.IsLoaded = True
                        End If

                    End If

                Next
                If add_bend = True Then
                    ' This range, 1 to Count-2, is wider than the first pass. A "-" line at index
                    ' 4 through Count-4 has already cleared add_bend, so when this pass runs, the
                    ' bend direction comes from a "-" line outside that range.
                    For i = 1 To (.Count - 2) Step 1
                        If InStr(CType(.Item(i), String), "@") = 1 Then
                            param = Split(CType(pads.Item(i), String), ",")
                            bend_angle = CType(param(1), Double)
                        End If
                        If InStr(CType(.Item(i), String), "#") = 1 Then
                            param = Split(CType(pads.Item(i), String), ",")
                            bend_radius = CType(param(1), Double)
                        End If
                        If InStr(CType(.Item(i), String), "-") = 1 Then
                            param = Split(CType(pads.Item(i), String), ",")
                            bend_direction = param(1)
                        End If

                    Next
                End If
                temp = "MODE: " + CStr(mode) + vbCrLf
                temp = temp + "ANGLE: " + CStr(set_angle) + vbCrLf
                temp = temp + "DISTANCE: " + CStr(set_distance) + vbCrLf
                temp = temp + "ADD BEND: " + CStr(add_bend) + vbCrLf
                temp = temp + "BEND DIRECTION: " + bend_direction + vbCrLf
                temp = temp + "TRACE WIDTH: " + CStr(width_override) + vbCrLf
                temp = temp + "EXTENSION: " + CStr([extension]) + vbCrLf
                temp = temp + "SIDE EXIT: " + CStr(side_exit) + vbCrLf + "SIDE EXIT DIRECTION: " + CStr(side_exit_dir)

                select_obj = PcbHelpers.PcbDocument.Pins(MGCPCB.EPcbSelectionType.epcbSelectSelected)
                condat = PcbHelpers.PcbDocument.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectSelected, 0)
                ' The form is shown when pins and conductive areas are both selected, and closed
                ' when only pins are. With no pins selected, the form is left as it is.
                If condat.Count > 0 And select_obj.Count > 0 Then
                    Call Me.Show()
                ElseIf select_obj.Count > 0 Then
                    Call Me.Close()
                End If
            End With

        End If

    End Sub

#End Region

#Region "Dump Log"
#End Region


End Class

End Namespace
