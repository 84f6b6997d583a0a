Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>Recommended lengthwise (x) and crosswise (y) via separations, in the design unit,
    ''' from the last update_calculations.</summary>
    Private recommended_x As Double
    Private recommended_y As Double

    ''' <summary>
    ''' Checks the licence file under LocalApplicationData\ObroRix (the "lic_code" line) with the
    ''' licence library, as the other tools of the suite do. False when it does not pass.
    ''' </summary>
    Public Function get_license() As Boolean

        'Define the public key
        Dim public_key As String = "AAAGgAGpQmWsnYrl1+L2OASEIe60SklbC743p3zYHCGngN9SVVrUg9QULULwv8ckU1GmND4xDjwoHZovMqukwd25C7E3JNRWbtMfDx5N7UPB0CM9Wgg6GS9zXCTdmB3DrSh7YSQV2ObKIz2h2mCeHIq0Don8YoiNdq0qwTC79Wd5p0PLoTiuFP5NZuewu+Dm6/gv+NuuapidsFxB8sQk0CTUpoaCleCooISSk4fpILQTiPVh0eHMrNWhZix+vfKmgn8qNQB3ON1y8IPOoHyIuIH9UxyCRK5u7cZD/+hELr21ptxv0A67zrhe30EZBXlH8MOVxAPviUBDQq4//SLW/88CFZjBB6AEBIKZaOxS4HZ1FIb1sJKB4w+MSeDsVJnrsqrw3qVAnERrW/uMF+3BnF1F8PFm3FOk91EatbCvSg6KzI5u8FuJQJwVa0g+NH44OMtk4gaoQvjyJ+B8/Co+xKG6HWT6EKazFgjH1eHVDkiSvcagnk41r4Tnnq/vdCGenvAheG0DAAEAAQ=="

        Dim hm As System.Security.Cryptography.SHA512CryptoServiceProvider
        hm = New System.Security.Cryptography.SHA512CryptoServiceProvider
        Dim lic_path As String = ""
        Dim sLicenseString As String = ""
        Dim userName As String = ""

        Dim clg_file_contents As New ArrayList

        ' The license file lives under the user's local application data folder.
        lic_path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObroRix"

        If IO.Directory.Exists(lic_path) = True Then

            Dim lic_file = lic_path & "\Obrorix_License.txt"

            If IO.File.Exists(lic_file) = True Then

                clg_file_contents = read_file(lic_file)

                Dim ctr As Integer

                ' A line must start with lic_code and a tab, and the text after that tab is the
                ' code. If several lines match, the last one wins.
                For ctr = 0 To clg_file_contents.Count - 1

                    If InStr(clg_file_contents(ctr), "lic_code" & vbTab) = 1 Then
                        Dim temp() As String = Split(clg_file_contents(ctr), vbTab)
                        sLicenseString = temp(1)
                    End If

                Next

            End If

        End If

        If sLicenseString = "" Then
            MsgBox("No license code has been applied.  Please use the ObroRix Licensing tool to apply your license code.")
            Return False
        End If

        ' Create a crypto object from the license string 
        Dim lic As LogicNP.CryptoLicensing.CryptoLicense
        lic = New LogicNP.CryptoLicensing.CryptoLicense(sLicenseString, public_key)

        'Confirm that userdata in license code matches local username
        Dim userdata As String

        ' UserData must equal the SHA-512 of the Windows user name as ASCII bytes, written as two
        ' lowercase hex digits per byte (64 bytes, 128 characters). The issuing side must hash the
        ' same way, which ties the code to one user name.
        If lic.UserData <> "" Then

            userdata = lic.UserData

            userName = Environment.UserName
            Dim bUserName() As Byte
            ' this is one possible way to hash a userName string
            bUserName = hm.ComputeHash(System.Text.Encoding.ASCII.GetBytes(userName))

            ' The hash is a byte array so we build a string of it
            Dim sUserName As String = ""
            Dim c As Byte

            For Each c In bUserName

                ' x2 pads to two digits, so byte 10 becomes 0a.
                sUserName += c.ToString("x2")

            Next

            If sUserName <> userdata Then

                MessageBox.Show(Me, "User data in license code not valid.", _
                             "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False

            End If

        Else

            MessageBox.Show(Me, "No user data in License Code.", _
                         "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False

        End If


        ' Validate the license status

        Select Case lic.Status

            ' Only Valid passes. Expired gets its own message, and every other status gets the
            ' generic one.
            Case LogicNP.CryptoLicensing.LicenseStatus.Valid

                ' do nothing

            Case LogicNP.CryptoLicensing.LicenseStatus.Expired
                MessageBox.Show(Me, "Your license has expired.", _
                            "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False

            Case Else
                MessageBox.Show(Me, "License validation failed.", _
                            "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False

        End Select

        ' The code must carry feature bit 1 as well as being valid.
        Const EnableoldbcexportFeatureMask = 1
        If lic.IsFeaturePresentEx(EnableoldbcexportFeatureMask) = False Then

            MessageBox.Show(Me, "Your license does not include this feature.", _
                         "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False

        End If

        ' The title gets the user name and the expiry as MM/dd/yyyy.
        Me.Text = Me.Text & vbTab & "     Licensed to " & userName & "; expires " & lic.DateExpires.ToString("MM/dd/yyyy")

        Return True

    End Function
    ''' <summary>
    ''' Acquires the net(s) to follow: the target net (and with differential pairs the second net)
    ''' become long_net / short_net and nets_list, and their traces become the host's selection, so
    ''' that adding stitching vias finds them.
    ''' </summary>
    Public Sub go()
        ' The combos fill while the form loads; nothing is acquired before the load is complete.
        If go_run = False Then Exit Sub

        long_net = doc.FindNet(cbo_target_net.Text)
        short_net = Nothing
        If diff_pair_nets Then short_net = doc.FindNet(cbo_second_target_net.Text)

        If long_net Is Nothing Then
            lbl_status.Text = "Net " & cbo_target_net.Text & " not found."
            Exit Sub
        End If

        nets_list.Clear()
        nets_list.Add(long_net.Name)
        If short_net IsNot Nothing Then nets_list.Add(short_net.Name)

        For Each t As MGCPCB.Trace In doc.Traces(MGCPCB.EPcbSelectionType.epcbSelectSelected)
            t.Selected = False
        Next
        For Each net_name As String In nets_list
            For Each t As MGCPCB.Trace In doc.FindNet(net_name).Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)
                t.Selected = True
            Next
        Next

        lbl_status.Text = "Following " & String.Join(" and ", nets_list.ToArray()) & "."
    End Sub

    ''' <summary>
    ''' Fills the recommendations from the spacing calculator: lengthwise via separation at most
    ''' 1/20 of the wavelength (never below two pads and the gap), crosswise separation of the two
    ''' via rows so that each via pad keeps the plane gap from the trace.
    ''' </summary>
    Public Sub update_calculations()
        If load_complete = False Then Exit Sub
        For Each c As Control In {txt_freqency, txt_er, txt_via_diameter, txt_via_pad_diameter, txt_trace_width, txt_trace_plane_gap}
            If Not IsNumeric(c.Text) Then Exit Sub
        Next

        do_units_conversion()

        Dim wavelength As Double = fifth_wavelength * 5
        Dim min_pitch As Double = via_pad_diameter + gap
        recommended_x = Math.Max(wavelength / 20, min_pitch)
        recommended_y = trace_width + 2 * gap + via_pad_diameter

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("Via " & cbo_select_via.Text & ": drill " & Math.Round(via_drill_diameter, 4) & " " & unit_name & ", pad " & Math.Round(via_pad_diameter, 4) & " " & unit_name)
        sb.AppendLine("Lengthwise separation (x): " & Math.Round(recommended_x, 3) & " " & unit_name & " (1/20 wavelength, at least " & Math.Round(min_pitch, 3) & ")")
        sb.AppendLine("Crosswise separation (y): " & Math.Round(recommended_y, 3) & " " & unit_name & " (trace width + 2 x gap + pad)")
        txt_recommendation_results.Text = sb.ToString()
    End Sub

    ''' <summary>Puts the recommended separations into the via separation boxes (x and y).</summary>
    Public Sub apply_results()
        update_calculations()
        txt_x.Text = Math.Round(recommended_x, 3)
        txt_y.Text = Math.Round(recommended_y, 3)
    End Sub

    ''' <summary>
    ''' Runs the shape group: with the cavity boxes it waits for a click inside a shape cutout in
    ''' the host (add_vias_to_cavity_loop_starter); otherwise each selected plane or shape gets its
    ''' via loop(s) half a pad inside or outside its outline and/or its interior grid of vias.
    ''' </summary>
    Public Sub add_vias_to_shape()
        setup_via_loop()
        evaluate_fill_interior_checkboxes()

        If chk_cavity_loop.Checked Or chk_fill_cavity_interior.Checked Then
            do_shape_loop = chk_cavity_loop.Checked
            fill_shape_with_vias = chk_fill_cavity_interior.Checked
            cmd = app.Gui.RegisterCommand("Fill Cavity with Vias")
            AddHandler cmd.OnMouseClk, AddressOf add_vias_to_cavity_loop_starter
            lbl_status.Text = "Click inside a shape cutout in the PCB window . . ."
            Exit Sub
        End If

        If Not do_shape_loop And Not fill_shape_with_vias Then
            MsgBox("Choose a via loop or an interior fill first.")
            Exit Sub
        End If

        Dim areas As MGCPCB.ConductiveAreas = doc.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectSelected)
        If areas.Count = 0 Then
            MsgBox("You need to select at least one plane or shape first.")
            Exit Sub
        End If

        lbl_status.Text = "Adding vias to shapes . . ."
        System.Windows.Forms.Application.DoEvents()

        Dim loop_wanted As Boolean = do_shape_loop
        Dim fill_wanted As Boolean = fill_shape_with_vias
        Dim loop_offset_val As Double = CDbl(txt_via_pad_diameter.Text) / 2
        If loop_mode = 1 Then loop_offset_val = -loop_offset_val

        mskeng.Masks.Delete()
        msk = mskeng.Masks.Add()

        For Each area As MGCPCB.ConductiveArea In areas
            Dim pts As Object = area.Geometry.PointsArray(MGCPCB.EPcbUnit.epcbUnitCurrent)
            Try
                If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                    If loop_wanted Then
                        msk.Clear()
                        msk.Shapes.AddByPointsArray(UBound(pts, 2) + 1, pts, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                        msk.Oversize(loop_offset_val, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                        ptarys.Clear()
                        For Each s As MASKENGINEAUTOMATIONCONTROLLERLib.Shape In msk.Shapes
                            ptarys.Add(s.PointsArray(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent))
                        Next
                        do_shape_loop = True
                        fill_shape_with_vias = False
                        process_ptarys()
                    End If
                    If fill_wanted Then
                        ptarys.Clear()
                        ptarys.Add(pts)
                        do_shape_loop = False
                        fill_shape_with_vias = True
                        process_ptarys()
                    End If
                    doc.TransactionEnd(True)
                End If
            Catch ex As Exception
                doc.TransactionEnd(False)
                MsgBox("Adding vias to the shape failed: " & ex.Message)
            End Try
        Next

        do_shape_loop = loop_wanted
        fill_shape_with_vias = fill_wanted
        lbl_status.Text = "Done adding vias to shapes."
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Places ground vias for each point array in ptarys: with do_shape_loop along the outline
    ''' (get_via_locs_from_ptary; more loops from get_via_loc_loops, or get_via_loc_loops_new when
    ''' nested), with fill_shape_with_vias on the via grid (spacing, offset, stagger) inside the
    ''' outline, half a pad clear of its edge. The caller holds the transaction; with DRC on each
    ''' via is placed in its own checked transaction.
    ''' </summary>
    Public Sub process_ptarys()
        Dim sp As span = spans(cbo_via_span.Text)
        Dim ps As MGCPCB.Padstack = doc.PutPadstack(sp.start_layer, sp.end_layer, cbo_select_via.Text, False, False)
        Dim gnd As MGCPCB.Net = doc.FindNet(cbo_ground_plane_net.Text)
        Dim locs As New List(Of pt_loc)
        Dim m As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add()

        For Each ptary As Object In ptarys
            m.Clear()
            Dim s As MASKENGINEAUTOMATIONCONTROLLERLib.Shape = m.Shapes.AddByPointsArray(UBound(ptary, 2) + 1, ptary, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)

            If do_shape_loop Then
                Dim loop_locs As List(Of pt_loc) = get_via_locs_from_ptary(ptary)
                If multiple_loops Then
                    If nested_loops Then
                        loop_locs = get_via_loc_loops_new(loop_locs, s)
                    Else
                        loop_locs = get_via_loc_loops(loop_locs, s)
                    End If
                    If loop_locs Is Nothing Then Exit Sub
                End If
                locs.AddRange(loop_locs)
            End If

            If fill_shape_with_vias Then
                If Not IsNumeric(txt_spacing_x.Text) OrElse Not IsNumeric(txt_spacing_y.Text) OrElse CDbl(txt_spacing_x.Text) <= 0 OrElse CDbl(txt_spacing_y.Text) <= 0 Then
                    MsgBox("Via grid spacing needs two numbers above zero.")
                    Exit Sub
                End If
                Dim sx As Double = CDbl(txt_spacing_x.Text)
                Dim sy As Double = CDbl(txt_spacing_y.Text)
                Dim ox As Double = If(IsNumeric(txt_offset_x.Text), CDbl(txt_offset_x.Text), 0)
                Dim oy As Double = If(IsNumeric(txt_offset_y.Text), CDbl(txt_offset_y.Text), 0)
                Dim minx As Double = Double.MaxValue, miny As Double = Double.MaxValue, maxx As Double = Double.MinValue, maxy As Double = Double.MinValue
                For i As Integer = 0 To UBound(ptary, 2)
                    minx = Math.Min(minx, ptary(0, i)) : maxx = Math.Max(maxx, ptary(0, i))
                    miny = Math.Min(miny, ptary(1, i)) : maxy = Math.Max(maxy, ptary(1, i))
                Next
                m.Oversize(-CDbl(txt_via_pad_diameter.Text) / 2, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                Dim row As Integer = 0
                Dim y As Double = miny + oy
                While y <= maxy
                    Dim x As Double = minx + ox + If(stagger_vias And row Mod 2 = 1, sx / 2, 0)
                    While x <= maxx
                        If m.ContainsPoint(x, y, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent) Then
                            Dim p As New pt_loc
                            p.x = x
                            p.y = y
                            locs.Add(p)
                        End If
                        x += sx
                    End While
                    y += sy
                    row += 1
                End While
            End If
        Next

        For Each p As pt_loc In locs
            Dim v As MGCPCB.Via = Nothing
            If drc_mode = True Then
                If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeDRC) Then
                    Try
                        v = doc.PutVia(p.x, p.y, ps, gnd, Nothing, MGCPCB.EPcbAnchorType.epcbAnchorNone, MGCPCB.EPcbUnit.epcbUnitCurrent)
                        If v IsNot Nothing And add_property_to_vias Then add_property_to_via(v)
                        doc.TransactionEnd(True)
                    Catch ex As Exception
                        doc.TransactionEnd(False)
                    End Try
                End If
            Else
                v = doc.PutVia(p.x, p.y, ps, gnd, Nothing, MGCPCB.EPcbAnchorType.epcbAnchorNone, MGCPCB.EPcbUnit.epcbUnitCurrent)
                If v IsNot Nothing And add_property_to_vias Then add_property_to_via(v)
            End If
        Next
    End Sub

End Class
