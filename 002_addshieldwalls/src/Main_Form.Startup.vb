' Starts the shield-wall form: the Load event validates a license and ends the process if
' validation fails, and the Shown event connects to the PCB session. Once connected, Shown puts
' the controls and shared settings into their defaults, starts the poll timer and fills the combo
' boxes. The shared fields shield_mode, shield_side, pick_distance and the wall dimensions are
' written here for the rest of the class to read. set_shield_mode rebuilds the parameter panel for
' touching or go-through shields, and set_shield_side_mode sets the board side and swaps the layer
' combo boxes to their "_2" variants.
Option Explicit On

Imports MGCPCB
Imports LogicNP.CryptoLicensing
Imports System.Security.Cryptography

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form


#Region "Form Constructor"

    ''' <summary>
    ''' InitializeComponent creates every designer control, so any code that touches controls must
    ''' come after it.
    ''' </summary>
    Sub New()

        ''' This call is required by the designer.
        InitializeComponent()

        ''' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' Both lists are created with the form, so other members can add to them without checking for
    ''' Nothing.
    ''' </summary>
    Public nets_list As New List(Of String)
    Public uls_list As New List(Of String)

#End Region

#Region "Properties"

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class bind to the button's events once a button is
    ''' assigned to this field.
    ''' </summary>
    Private WithEvents cmd_clear_mtg_holes As Windows.Forms.Button

#End Region

#Region "Form and Component Events"

    '-------------------------------------------------------------------------------------------------------------------
    Sub Main_FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

#Region "Licensing code, don't remove..."
        ' The license check runs in Load, before the form is shown. End stops the whole process at
        ' once, so Shown never runs and no PCB connection is attempted.
        If Not get_license() Then
            End
        End If
#End Region

    End Sub
    '-------------------------------------------------------------------------------------------------------------------
    Private Sub Main_Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' The status text is set before the connection call so it is on the form while the PCB
        ' data loads.
        lbl_status.Text = "Loading PCB data, please stand by. "

#Region "Connect to PCB"
        '''''''''''''''''' connect to PCB ''''''''''''''''''''''''''''''''
        proceed = True
        ' MGCPCB_Connect signals failure by clearing proceed, which is why proceed is reset to
        ' True just before the call. A leftover False would otherwise end the program.
        MGCPCB_Connect()
        Debug.Print("mgbpcb.connected")
        If proceed = False Then
            ' A failed connection is fatal: the message is shown and End closes the application.
            MsgBox("Unable to connect to the EXpedition session.")
            End
        End If

#End Region

        Dim size As System.Drawing.Point

        ' Without a running PCB session, none of the defaults below are applied and only a debug
        ' line is written.
        If pcb_running = False Then
            Debug.Print("PCB not running")

        Else
            proceed = True
            ' The checkbox and the form's TopMost are set together so the checkbox matches the
            ' window state.
            chk_topmost.Checked = True
            Me.TopMost = True

            rb_shields_touch.Checked = True
            rb_shields_touch.ForeColor = System.Drawing.Color.DarkBlue
            rb_shields_go_through.ForeColor = System.Drawing.Color.Black
            ' shield_mode 0 means touching shields, the same value set_shield_mode assigns when
            ' rb_shields_touch is checked. set_shield_mode then lays out the panel for that mode.
            shield_mode = 0
            rb_top_shield.Checked = True
            rb_top_shield.ForeColor = System.Drawing.Color.DarkBlue
            set_shield_mode()

            ' pick_distance comes to about one mil in each unit: 1 mil, 0.001 inch, 0.025 mm (1
            ' mil is 0.0254 mm) and 25 um. A unit not listed here leaves lbl_units and
            ' pick_distance unchanged.
            Select Case doc.CurrentUnit
                Case EPcbUnit.epcbUnitMils
                    lbl_units.Text = "Design Units: mils"
                    pick_distance = 1

                Case EPcbUnit.epcbUnitInch
                    lbl_units.Text = "Design Units: inches"
                    pick_distance = 0.001

                Case EPcbUnit.epcbUnitMM
                    lbl_units.Text = "Design Units: mm"
                    pick_distance = 0.025

                Case EPcbUnit.epcbUnitUM
                    ' Only in micrometres is the cutout-to-route clearance default replaced. The
                    ' text box and route_clearance both get 250 so the field matches the UI.
                    txt_cutout_to_route_clearance.Text = 250
                    route_clearance = 250
                    lbl_units.Text = "Design Units: um"
                    pick_distance = 25

            End Select

            Try
                ' CDbl throws on empty or non-numeric text, and the Catch turns that into 0. For
                ' example, "1.5" gives 1.5 and "" gives 0.
                bend_radius = CDbl(txt_wall_bend_radius.Text)
            Catch ex As Exception
                bend_radius = 0
            End Try

            Try
                wall_thickness = CDbl(txt_wall_thickness.Text)
            Catch ex As Exception
                wall_thickness = 0
            End Try

            ' The integer 2 becomes the text "2" through implicit conversion.
            txt_smoothing_factor.Text = 2
            chk_sm_board_outine.Checked = True     ' make boardoutline enclose screw mount holes
            ' bo_sm_clearance is set together with its checkbox so the flag matches what the user
            ' sees.
            bo_sm_clearance = True
            ' Trace and via removal are both on by default.
            trace_removal = True
            via_removal = True

            ' The timer is set to poll every 200 ms before setup and the combo-box load run.
            PollTimer.Enabled = True
            PollTimer.Interval = 200
            PollTimer.Start()

            setup()

#Region "Load combo boxes"

            ' The flag is cleared before load_comboboxes so it shows that the net and layer load
            ' is only just starting.
            nets_load_complete = False

            load_comboboxes()

#End Region

        End If
    End Sub
    '-------------------------------------------------------------------------------------------------------------------
#End Region

#Region "Licensing Code, don't remove..."

    ''' <summary>
    ''' Returns True only when every check passes: a code is found, the user data matches the
    ''' current user, the status is Valid and feature 1 is present. Each failure shows its own
    ''' message and returns False.
    ''' </summary>
    Function get_license() As Boolean
        '' THIS CODE MUST BE INCLUDED IN ORDER TO PROVIDE LICENSE CONTROL ''

        Dim public_key As String = "AAAGgAGpQmWsnYrl1+L2OASEIe60SklbC743p3zYHCGngN9SVVrUg9QULULwv8ckU1GmND4xDjwoHZovMqukwd25C7E3JNRWbtMfDx5N7UPB0CM9Wgg6GS9zXCTdmB3DrSh7YSQV2ObKIz2h2mCeHIq0Don8YoiNdq0qwTC79Wd5p0PLoTiuFP5NZuewu+Dm6/gv+NuuapidsFxB8sQk0CTUpoaCleCooISSk4fpILQTiPVh0eHMrNWhZix+vfKmgn8qNQB3ON1y8IPOoHyIuIH9UxyCRK5u7cZD/+hELr21ptxv0A67zrhe30EZBXlH8MOVxAPviUBDQq4//SLW/88CFZjBB6AEBIKZaOxS4HZ1FIb1sJKB4w+MSeDsVJnrsqrw3qVAnERrW/uMF+3BnF1F8PFm3FOk91EatbCvSg6KzI5u8FuJQJwVa0g+NH44OMtk4gaoQvjyJ+B8/Co+xKG6HWT6EKazFgjH1eHVDkiSvcagnk41r4Tnnq/vdCGenvAheG0DAAEAAQ=="

        Dim license_lines() As String
        Dim license_folder As String
        Dim license_file As String
        Dim license_code As String = ""

        '------- This block will read the license from the user's appdata/obrorix folder ----------------

        license_folder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) + "\ObroRix"

        ' read_file returns the license file's lines as an ArrayList.
        Dim all_lines As New ArrayList

        ' If the folder or the file is missing, license_code stays empty and the empty-code
        ' message below is shown.
        If IO.Directory.Exists(license_folder) Then
            license_file = license_folder + "\Obrorix_License.txt"

            If IO.File.Exists(license_file) Then
                all_lines = read_file(license_file)

                ' Each line that starts with "lic_code" and a tab counts, so the last such line
                ' wins. The code is the second tab-separated field: "lic_code<TAB>ABC" gives
                ' "ABC".
                For i = 0 To all_lines.Count - 1

                    If InStr(all_lines.Item(i), "lic_code" + vbTab) = 1 Then
                        license_lines = Split(all_lines.Item(i), vbTab)
                        license_code = license_lines(1)
                    End If
                Next
            End If
        End If

        '------- This block checks the license code. ----------------

        If license_code = "" Then
            MsgBox("No license code has been applied.  Please use the ObroRix Licensing tool to apply your license code.")
            Return False
        End If

        Dim l As CryptoLicense

        ' CryptoLicense checks the code against the embedded public key. Status, UserData and the
        ' feature flags below come from that object.
        l = New CryptoLicense(license_code, public_key)

        ' UserData ties the license to one Windows account. It must equal the lowercase hex
        ' SHA-512 of Environment.UserName, and empty UserData is rejected outright.
        If l.UserData <> "" Then
            Dim local_name As String
            Dim user_data As String = l.UserData
            Dim username As String = Environment.UserName
            Dim sha512 As SHA512CryptoServiceProvider
            Dim bytes() As Byte
            Dim bt As Byte
            sha512 = New SHA512CryptoServiceProvider
            ' The user name is hashed from its ASCII bytes exactly as given, so a different letter
            ' case gives a different hash.
            bytes = sha512.ComputeHash(System.Text.Encoding.ASCII.GetBytes(username))

            ' Each byte becomes two lowercase hex digits, for example byte 10 gives "0a", so 64
            ' bytes give 128 characters. local_name starts as Nothing, which VB string
            ' concatenation treats as "".
            For Each bt In bytes
                local_name = local_name & bt.ToString("x2")
            Next

            ' The default binary string comparison is case-sensitive, so user data in uppercase
            ' hex would fail.
            If local_name <> user_data Then
                MessageBox.Show(Me, "User data in license code not valid.", "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

        Else
            MessageBox.Show(Me, "No user data in License Code.", "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Only LicenseStatus.Valid lets execution continue. Expired gets its own message and every
        ' other status gets a generic one.
        Select Case l.Status
            Case LicenseStatus.Valid
                ' OK
            Case LicenseStatus.Expired
                MessageBox.Show(Me, "Your license has expired.", "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Case Else
                MessageBox.Show(Me, "License validation failed.", "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
        End Select

        ' check if feature present
        If l.IsFeaturePresentEx(1) Then
            ' OK
        Else
            ' Reached when the license lacks feature 1, even though it is otherwise valid.
            MessageBox.Show(Me, "Your license does not include this feature.", "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' The title shows the current user and the license expiry date in month/day/year form.
        Me.Text = Me.Text + vbTab + "     Licensed to " + Environment.UserName + "; expires " + l.DateExpires.ToString("MM/dd/yyyy")

        Return True     ' returns TRUE if the utility should be allowed to run; FALSE if license validation fails. 

    End Function
    '-------------------------------------------------------------------------------------------------------------------
#End Region

    '-------------------------------------------------------------------------------------------------------------------
    Public Sub set_shield_mode()

        ' Both branches stack text boxes at x=10 with labels at x=60, starting at y=285 with
        ' labels 5 px lower. Each visible row adds 30 px.
        Dim size As System.Drawing.Point
        Dim top_of_controls As Integer
        Dim top_of_labels As Integer

        ' Touch layout: external thickness at 285, internal at 315, cutout-to-solder-mask at 345,
        ' boss at 375, smoothing at 405 and mousehole at 435. The side label then sits at 500
        ' after a 65 px gap, with the side buttons at 520.
        If rb_shields_touch.Checked = True Then
            shield_mode = 0

            top_of_controls = 285
            top_of_labels = top_of_controls + 5

            ' One side button is always left selected: if bottom is not checked, top is forced on.
            If rb_bottom_shield.Checked = False Then
                rb_top_shield.Checked = True
            End If

            rb_shields_touch.ForeColor = System.Drawing.Color.DarkBlue
            rb_shields_go_through.ForeColor = System.Drawing.Color.Black

            txt_wall_thickness_ext.Visible = True
            txt_wall_thickness_ext.Location = New Point(10, top_of_controls)
            lbl_wall_thickness_external.Visible = True
            lbl_wall_thickness_external.Location = New Point(60, top_of_labels)

            top_of_controls += 30
            top_of_labels += 30

            txt_wall_thickness.Visible = True
            txt_wall_thickness.Location = New Point(10, top_of_controls)
            lbl_wall_thickness.Visible = True
            lbl_wall_thickness.Location = New Point(60, top_of_labels)
            ' In touch mode this box holds the internal wall, since the external wall has its own
            ' box above it.
            lbl_wall_thickness.Text = "Internal Wall Thickness"

            top_of_controls += 30
            top_of_labels += 30

            txt_wall_cutout_clearance.Visible = False
            lbl_wall_cutout_clearance.Visible = False

            txt_cutout_to_route_clearance.Visible = False
            lbl_cutout_to_route_clearance.Visible = False

            txt_cutout_to_sm_clearance.Visible = True
            txt_cutout_to_sm_clearance.Location = New Point(10, top_of_controls)
            lbl_cutout_to_sm_clearance.Visible = True
            lbl_cutout_to_sm_clearance.Location = New Point(60, top_of_labels)

            chk_sm_board_outine.Visible = False

            top_of_controls += 30
            top_of_labels += 30

            txt_screw_mount_boss_diameter.Visible = True
            txt_screw_mount_boss_diameter.Location = New Point(10, top_of_controls)
            lbl_screw_mount_boss_diameter.Visible = True
            lbl_screw_mount_boss_diameter.Location = New Point(60, top_of_labels)

            top_of_controls += 30
            top_of_labels += 30

            txt_smoothing_factor.Visible = True
            txt_smoothing_factor.Location = New Point(10, top_of_controls)
            lbl_smoothing_factor.Visible = True
            lbl_smoothing_factor.Location = New Point(60, top_of_labels)

            top_of_controls += 30
            top_of_labels += 30

            txt_mousehole_clearance.Visible = True
            txt_mousehole_clearance.Location = New Point(10, top_of_controls)
            lbl_mousehole_clearance.Visible = True
            lbl_mousehole_clearance.Location = New Point(60, top_of_labels)

            top_of_controls += 65
            top_of_labels += 65


            txt_route_border_offset.Visible = False
            lbl_route_border_offset.Visible = False
            ' Gate removal is available only in go-through mode.
            grp_gate_removal.Enabled = False

            lbl_select_side.Visible = True
            lbl_select_side.Location = New Point(10, top_of_controls)

            top_of_controls += 20
            top_of_labels += 20

            rb_top_shield.Visible = True
            rb_top_shield.Location = New Point(15, top_of_controls)
            rb_bottom_shield.Visible = True
            rb_bottom_shield.Location = New Point(160, top_of_controls)

            top_of_controls += 25
            top_of_labels += 25


            ' The controls from here to the end of the branch (board-outline, combine, chassis net
            ' and the user-layer combo boxes) are shown only for touching shields.
            cmd_add_touch_shields_to_board_outline.Visible = True
            lbl_add_touch_shields_to_board_outline.Visible = True

            lbl_select_chassis_net.Visible = True
            cbo_select_chassis_net.Visible = True

            cmd_combine_shapes.Visible = True
            lbl_combine_shapes.Visible = True

            lbl_rf_walls_output_userlayer.Visible = True
            cbo_rf_walls_output_userlayer.Visible = True

            lbl_internal_walls_source.Visible = True
            cbo_internal_walls_source.Visible = True

            lbl_external_walls_boss_source.Visible = True
            cbo_external_walls_boss_source.Visible = True

            lbl_rf_walls_clear_userlayer.Visible = True
            cbo_rf_walls_clear_userlayer.Visible = True

        Else
            ' Go-through layout, shield_mode 1: wall thickness at 285, wall cutout at 315,
            ' cutout-to-route at 345, cutout-to-solder-mask at 375, boss at 405, smoothing at 435
            ' and route border offset at 465.
            top_of_controls = 285
            top_of_labels = top_of_controls + 5

            shield_mode = 1

            rb_shields_touch.ForeColor = System.Drawing.Color.Black
            rb_shields_go_through.ForeColor = System.Drawing.Color.DarkBlue

            ' The external-thickness pair is hidden but still moved, so its position is set in
            ' both modes.
            txt_wall_thickness_ext.Visible = False
            txt_wall_thickness_ext.Location = New Point(10, top_of_controls)
            lbl_wall_thickness_external.Visible = False
            lbl_wall_thickness_external.Location = New Point(60, top_of_labels)

            txt_wall_thickness.Visible = True
            txt_wall_thickness.Location = New Point(10, top_of_controls)
            lbl_wall_thickness.Visible = True
            lbl_wall_thickness.Location = New Point(60, top_of_labels)
            lbl_wall_thickness.Text = "Wall Thickness"

            top_of_controls += 30
            top_of_labels += 30

            txt_wall_cutout_clearance.Visible = True
            txt_wall_cutout_clearance.Location = New Point(10, top_of_controls)
            lbl_wall_cutout_clearance.Visible = True
            lbl_wall_cutout_clearance.Location = New Point(60, top_of_labels)

            top_of_controls += 30
            top_of_labels += 30

            txt_cutout_to_route_clearance.Visible = True
            txt_cutout_to_route_clearance.Location = New Point(10, top_of_controls)
            lbl_cutout_to_route_clearance.Visible = True
            lbl_cutout_to_route_clearance.Location = New Point(60, top_of_labels)


            top_of_controls += 30
            top_of_labels += 30

            txt_cutout_to_sm_clearance.Visible = True
            txt_cutout_to_sm_clearance.Location = New Point(10, top_of_controls)
            lbl_cutout_to_sm_clearance.Visible = True
            lbl_cutout_to_sm_clearance.Location = New Point(60, top_of_labels)

            ' The option for the board outline to enclose screw mount holes is visible only in
            ' go-through mode.
            chk_sm_board_outine.Visible = True

            top_of_controls += 30
            top_of_labels += 30

            txt_screw_mount_boss_diameter.Visible = True
            txt_screw_mount_boss_diameter.Location = New Point(10, top_of_controls)
            lbl_screw_mount_boss_diameter.Visible = True
            lbl_screw_mount_boss_diameter.Location = New Point(60, top_of_labels)

            top_of_controls += 30
            top_of_labels += 30

            txt_smoothing_factor.Visible = True
            txt_smoothing_factor.Location = New Point(10, top_of_controls)
            lbl_smoothing_factor.Visible = True
            lbl_smoothing_factor.Location = New Point(60, top_of_labels)

            top_of_controls += 30
            top_of_labels += 30

            txt_route_border_offset.Visible = True
            txt_route_border_offset.Location = New Point(10, top_of_controls)
            lbl_route_border_offset.Visible = True
            lbl_route_border_offset.Location = New Point(60, top_of_labels)

            grp_gate_removal.Enabled = True

            ' Hiding the side buttons leaves shield_side at whatever value it last had.
            lbl_select_side.Visible = False

            rb_top_shield.Visible = False
            rb_bottom_shield.Visible = False

            cmd_add_touch_shields_to_board_outline.Visible = False
            lbl_add_touch_shields_to_board_outline.Visible = False

            lbl_select_chassis_net.Visible = False
            cbo_select_chassis_net.Visible = False

            cmd_combine_shapes.Visible = False
            lbl_combine_shapes.Visible = False

            lbl_rf_walls_output_userlayer.Visible = False
            cbo_rf_walls_output_userlayer.Visible = False

            lbl_internal_walls_source.Visible = False
            cbo_internal_walls_source.Visible = False

            lbl_external_walls_boss_source.Visible = False
            cbo_external_walls_boss_source.Visible = False

            lbl_rf_walls_clear_userlayer.Visible = False
            cbo_rf_walls_clear_userlayer.Visible = False

            txt_mousehole_clearance.Visible = False
            lbl_mousehole_clearance.Visible = False

        End If

        ' set_cutout_clearance runs after every layout change, in both modes.
        set_cutout_clearance()

    End Sub

    ''' <summary>
    ''' Sets shield_side from the side buttons: 0 for top, 1 for bottom. If neither is checked,
    ''' nothing changes except the debug line.
    ''' </summary>
    Public Sub set_shield_side_mode()

        Dim rfw_output_layer As String
        Dim rfw_clear_layer As String
        Dim internal_walls_source As String

        If rb_top_shield.Checked Then
            rb_top_shield.ForeColor = System.Drawing.Color.DarkBlue
            rb_bottom_shield.ForeColor = System.Drawing.Color.Black
            shield_side = 0

            '---- strip off "_2" if present 

            rfw_output_layer = cbo_rf_walls_output_userlayer.Text
            rfw_clear_layer = cbo_rf_walls_clear_userlayer.Text
            internal_walls_source = cbo_internal_walls_source.Text

            ' Replace removes every "_2" in the name, not only a trailing one, so "A_2B_2" becomes
            ' "AB". The combo box switches only if the stripped name is one of its items;
            ' otherwise its text stays as it was.
            If cbo_rf_walls_output_userlayer.Items.Contains(rfw_output_layer.Replace("_2", "")) Then
                cbo_rf_walls_output_userlayer.Text = rfw_output_layer.Replace("_2", "")
            End If
            If cbo_rf_walls_clear_userlayer.Items.Contains(rfw_clear_layer.Replace("_2", "")) Then
                cbo_rf_walls_clear_userlayer.Text = rfw_clear_layer.Replace("_2", "")
            End If
            If cbo_internal_walls_source.Items.Contains(internal_walls_source.Replace("_2", "")) Then
                cbo_internal_walls_source.Text = internal_walls_source.Replace("_2", "")
            End If

        ElseIf rb_bottom_shield.Checked Then

            rb_top_shield.ForeColor = System.Drawing.Color.Black
            rb_bottom_shield.ForeColor = System.Drawing.Color.DarkBlue
            shield_side = 1

            '---- append "_2" if not present 

            rfw_output_layer = cbo_rf_walls_output_userlayer.Text
            rfw_clear_layer = cbo_rf_walls_clear_userlayer.Text
            internal_walls_source = cbo_internal_walls_source.Text

            ' "_2" is appended to the current text and used only if that name is an item. Text
            ' already ending in "_2" becomes "..._2_2" and normally stays unchanged.
            If cbo_rf_walls_output_userlayer.Items.Contains(rfw_output_layer + "_2") Then
                cbo_rf_walls_output_userlayer.Text = rfw_output_layer + "_2"
            End If
            If cbo_rf_walls_clear_userlayer.Items.Contains(rfw_clear_layer + "_2") Then
                cbo_rf_walls_clear_userlayer.Text = rfw_clear_layer + "_2"
            End If
            If cbo_internal_walls_source.Items.Contains(internal_walls_source + "_2") Then
                cbo_internal_walls_source.Text = internal_walls_source + "_2"
            End If
        End If

        ' CStr turns the side number into text for the debug output.
        Debug.Print("shield_side is " + CStr(shield_side))

    End Sub


End Class
