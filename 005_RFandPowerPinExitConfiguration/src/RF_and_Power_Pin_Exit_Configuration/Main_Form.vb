Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports MGCPCB
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO
Imports System.Random


Namespace RF_and_Power_Pin_Exit_Configuration
Partial Public Class Main_Form


    ''' <summary>
    ''' Text for the bend radius box. get_arc_ptary or get_90_degree_ptary sets it to the solved
    ''' radius rounded to two places, and the second click pushes it into txt_bend_radius.
    ''' </summary>
    Public bend_radius_value As String
    ''' <summary>
    ''' Has the same signature as set_bend_radius, so Control.Invoke can run that method on the
    ''' thread that owns the text box. The mouse click handler uses all three delegates this way.
    ''' </summary>
    Delegate Sub set_bend_radius_value(ByVal str As String)
    ''' <summary>
    ''' Holds the solved extension divided by the trace width, rounded to two places, so an
    ''' extension of 20 at width 10 becomes "2". It is a ratio, not a length.
    ''' </summary>
    Public extension_value As String
    Delegate Sub set_extension_value(ByVal str As String)
    ''' <summary>
    ''' Holds the rounded straight run between the taper end and the start of the bend.
    ''' get_arc_ptary always sets it to 0; get_90_degree_ptary can make it positive.
    ''' </summary>
    Public base_extension_value As String
    Delegate Sub set_base_extension_value(ByVal str As String)

    Public WithEvents ActiveCommand As MGCPCB.Command


    ''' <summary>
    ''' A failed license check ends the whole process with End, before any connection to the layout
    ''' session is attempted.
    ''' </summary>
    Sub Main_FormLoad(sender As Object, e As EventArgs) Handles Me.Load
        If get_license() = False Then
            End
        End If

    End Sub
    ''' <summary>
    ''' Order matters here: the session connection must succeed before doc is read for units and
    ''' paths, and each failed step closes the form and stops.
    ''' </summary>
    Private Sub Main_Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' proceed is tested after each connection step below, so it starts True and a step that
        ' fails leaves it False.
        Automation_Module.proceed = True

        'get "App"
        Automation_Module.get_id_and_mglaunch()
        If Automation_Module.proceed = False Then
            MsgBox("Unable to find registry keys needed for automation access to EXpedition.")
            Me.Close()
            Exit Sub
        End If

        'connect to Expedition
        Automation_Module.MGCPCB_Connect()
        If Automation_Module.proceed = False Then
            MsgBox("Unable to connect to the EXpedition session.")
            Me.Close()
            Exit Sub
        End If

        ' Both motion tags start at -1. The first click replaces tagMotion with a tag taken from
        ' the active view, and later motion-graphics calls draw under that tag.
        Automation_Module.tagMotion = -1
        Automation_Module.tagmotion0 = -1

        'set the unit sensitive coordinates
        Select Case Automation_Module.doc.CurrentUnit
            ' pick_d is the half-size of the square pick window used by find_first_pin, and
            ' min_pt_d pairs with it. Each unit case gives roughly the same physical size: 5 mils
            ' equals 0.005 in and is close to 0.125 mm and 125 um, and 20 mils pairs the same way
            ' with 0.02 in, 0.5 mm and 500 um. An unlisted unit leaves both values unchanged.
            Case MGCPCB.EPcbUnit.epcbUnitMils
                lbl_set_distance.Text = "Distance (mils)"
                pick_d = 5
                min_pt_d = 20
            Case MGCPCB.EPcbUnit.epcbUnitInch
                lbl_set_distance.Text = "Distance (in)"
                pick_d = 0.005
                min_pt_d = 0.02
            Case MGCPCB.EPcbUnit.epcbUnitMM
                lbl_set_distance.Text = "Distance (mm)"
                pick_d = 0.125
                min_pt_d = 0.5
            Case MGCPCB.EPcbUnit.epcbUnitUM
                lbl_set_distance.Text = "Distance (um)"
                pick_d = 125
                min_pt_d = 500
            Case Else
        End Select

        ' The configuration lives in the design's Config folder. apply_setting writes to this
        ' path, and get_parameters rebuilds the same path before reading.
        Automation_Module.file_path = Automation_Module.doc.Path & "\Config\RF_and_Power_Pin_Exit_Configuration.txt"

        ' The bend, side-exit and width-override groups start disabled, with their flags cleared.
        ' The defaults further down switch the bend group back on through its CheckedChanged
        ' handler.
        chk_add_bend.Checked = False
        grp_add_bend.Enabled = False

        chk_side_exit.Checked = False
        grp_side_exit.Enabled = False
        side_exit = False

        chk_width_override.Checked = False
        txt_width_override.Enabled = False
        lbl_width_override.Enabled = False


        Select Case Automation_Module.doc.CurrentUnit
            Case MGCPCB.EPcbUnit.epcbUnitMils
                Automation_Module.pick_d = 5
            Case MGCPCB.EPcbUnit.epcbUnitInch
                Automation_Module.pick_d = 0.005
            Case MGCPCB.EPcbUnit.epcbUnitMM
                Automation_Module.pick_d = 0.125
            Case MGCPCB.EPcbUnit.epcbUnitUM
                Automation_Module.pick_d = 125
            Case Else
        End Select

        clg_exclusion_list.Add(9)

        ' gui is used later for status-bar prompts and for TerminateCommand in cmd_OnMouseClk.
        Automation_Module.gui = Automation_Module.app.Gui

        ' Each assignment below fires its control's change handler, and most of those handlers
        ' call apply_setting. The configuration file is therefore rewritten several times while
        ' the defaults are still being filled in.
        rb_set_angle_mode_0.Checked = True
        txt_set_angle.Text = "22"
        chk_add_bend.Checked = True
        rb_right.Checked = True
        add_bend = True
        txt_bend_angle.Text = 45
        ' The module value is overwritten from txt_bend_angle on every click and every drawn
        ' frame, so the text in the box is what the shape code actually uses.
        Automation_Module.bend_angle = 90
        txt_bend_radius.Text = "0.5"
        Automation_Module.bend_radius = 0.5
        Automation_Module.bend_direction = "r"
        txt_extension.Text = ".4"
        Automation_Module.extension = 0.4
        Automation_Module.end_condition = 1

        'create mask object
        Try
            ' The mask engine is first created from its ProgID without a version suffix.
            ' Resolution of 1 nm and the document's current unit make mask coordinates line up
            ' with the point arrays, which are all passed in current units.
            Automation_Module.mskeng = Nothing
            Automation_Module.mskeng = CreateObject("MGCPCBEngines.MaskEngine", "")
            ' Every shape builder depends on these masks: ActiveMask merges shapes,
            ' intermediate_msk holds the middle section, and trim_mask_1 and trim_mask_2 are
            ' subtracted to square off round path ends.
            Automation_Module.mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit1nm
            Automation_Module.mskeng.CurrentUnit = doc.CurrentUnit
            Automation_Module.ActiveMask = Automation_Module.mskeng.Masks.Add

            intermediate_msk = Automation_Module.mskeng.Masks.Add
            end_cap_msk = Automation_Module.mskeng.Masks.Add

            trim_mask_1 = Automation_Module.mskeng.Masks.Add
            trim_mask_2 = Automation_Module.mskeng.Masks.Add

        Catch ex As Exception

            Try

                Automation_Module.mskeng = Nothing
                ' The second attempt appends Automation_Module.prog_id to the same ProgID and
                ' repeats the identical setup.
                Automation_Module.mskeng = CreateObject("MGCPCBEngines.MaskEngine" & "." & Automation_Module.prog_id.ToString, "")
                Automation_Module.mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit1nm
                Automation_Module.mskeng.CurrentUnit = doc.CurrentUnit
                Automation_Module.ActiveMask = Automation_Module.mskeng.Masks.Add

                intermediate_msk = Automation_Module.mskeng.Masks.Add
                end_cap_msk = Automation_Module.mskeng.Masks.Add

                trim_mask_1 = Automation_Module.mskeng.Masks.Add
                trim_mask_2 = Automation_Module.mskeng.Masks.Add

            Catch ex2 As Exception
                ' Only the first attempt's message is reported, and the process ends because none
                ' of the shape builders can run without the masks.
                mask_engine_error(ex.Message)
                End
            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Reads a license code from a text file in a fixed folder under local application data and
    ''' checks it with the CryptoLicensing library: user binding, status, then feature 1. Each
    ''' failure shows a message and returns False, which makes Main_FormLoad end the process; on
    ''' success the form title is extended and True is returned.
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

        lic_path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObroRix"

        ' A missing folder or file leaves sLicenseString empty, and the empty check below then
        ' reports that no license code has been applied.
        If Directory.Exists(lic_path) = True Then

            Dim lic_file = lic_path & "\Obrorix_License.txt"

            If File.Exists(lic_file) = True Then

                clg_file_contents = read_file(lic_file)

                Dim ctr As Integer

                For ctr = 0 To clg_file_contents.Count - 1

                    ' Only lines that start with "lic_code" followed by a tab count. The code is
                    ' the second tab-separated field, and a later matching line replaces an
                    ' earlier one.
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
        ' The license string and the embedded public key are passed together to CryptoLicense;
        ' Status and UserData below are read from this object.
        lic = New LogicNP.CryptoLicensing.CryptoLicense(sLicenseString, public_key)

        'Confirm that userdata in license code matches local username
        Dim userdata As String

        ' UserData must equal the SHA-512 hash of the current Windows user name in ASCII, written
        ' as hex. Its 64 bytes become 128 lowercase characters, each byte formatted with "x2", so
        ' a byte of 10 becomes "0a".
        If lic.UserData <> "" Then

            userdata = lic.UserData

            userName = Environment.UserName
            Dim bUserName() As Byte
            ' this is one possible way to hash a userName string
            bUserName = hm.ComputeHash(System.Text.Encoding.ASCII.GetBytes(userName))

            ' The hash is a byte array so we build a string of it
            Dim sUserName As String = ""
            Dim c As Byte

            ' Each hash byte adds exactly two characters, so the finished string always has 128
            ' characters whatever the user name is.
            For Each c In bUserName

                sUserName += c.ToString("x2")

            Next

            ' Any mismatch rejects the license, so a license code issued for one user name fails
            ' for every other account.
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

            ' Only Valid passes. Expired gets its own message, and every other status falls into
            ' the generic failure below.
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

        ' The license must carry feature 1. A license that is valid and bound to the user but
        ' lacks this feature still fails.
        Const EnableoldbcexportFeatureMask = 1
        If lic.IsFeaturePresentEx(EnableoldbcexportFeatureMask) = False Then

            MessageBox.Show(Me, "Your license does not include this feature.", _
                         "Licensing Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False

        End If

        ' The title is extended with the user name and the expiry date in month/day/year form,
        ' after a tab.
        Me.Text = Me.Text & vbTab & "     Licensed to " & userName & "; expires " & lic.DateExpires.ToString("MM/dd/yyyy")

        Return True

    End Function
    ''' <summary>
    ''' Mode 0 sizes the taper from an angle, and mode 1 sizes it from a fixed distance; only the
    ''' box for the active mode is enabled. If neither button is checked, mode keeps its old value.
    ''' This method does not call apply_setting, so switching mode alone rewrites the file only when
    ''' another setting changes.
    ''' </summary>
    Public Sub evaluate_radio_buttons()

        If rb_set_angle_mode_0.Checked = True Then

            mode = 0
            txt_set_distance.Enabled = False
            txt_set_angle.Enabled = True
            lbl_set_distance.Enabled = False
            lbl_set_angle.Enabled = True

        ElseIf rb_set_distance_mode_1.Checked = True Then

            mode = 1
            txt_set_distance.Enabled = True
            txt_set_angle.Enabled = False
            lbl_set_distance.Enabled = True
            lbl_set_angle.Enabled = False

        End If

    End Sub
    ''' <summary>
    ''' Stores "l" or "r" and saves it. During mouse motion the bend builders overwrite
    ''' bend_direction from the side of the cursor, so this setting mainly affects what is written
    ''' to the file.
    ''' </summary>
    Public Sub evluate_bend_radio_buttons()

        If rb_left.Checked = True Then
            bend_direction = "l"
        End If

        If rb_right.Checked = True Then
            bend_direction = "r"
        End If

        apply_setting()

    End Sub
    ''' <summary>
    ''' Builds the configuration text and saves it. A required box that is not numeric is cleared
    ''' and the method exits without writing, so the file keeps its previous content. Example with
    ''' angle mode 22, right bend of 45 at radius 0.5, extension 0.4 and no end cap:
    ''' "mode&lt;TAB&gt;0&lt;TAB&gt;'set angle", "22", blank lines, "bend_direction&lt;TAB&gt;r",
    ''' "bend_angle&lt;TAB&gt;45", "bend_radius&lt;TAB&gt;0.5", "Extension&lt;TAB&gt;0.4",
    ''' "end_cap&lt;TAB&gt;0".
    ''' </summary>
    Public Sub apply_setting()

        'write the variables to file
        'setup string when parameters are good

        Dim sb As New StringBuilder
        ' A new StringBuilder is already empty; setting Length to 0 clears it explicitly.
        sb.Length = 0

        ' The mode header and its value are written on consecutive lines. get_parameters reads the
        ' value from the line after the header, so the two lines must stay together.
        If mode = 0 Then


            ' Clearing the box here fires its TextChanged handler, which calls apply_setting again
            ' with an empty box and stops at this same check.
            If IsNumeric(txt_set_angle.Text) = False Then
                txt_set_angle.Text = ""
                Exit Sub
            Else
                sb.AppendLine("mode" & vbTab & "0" & vbTab & "'set angle")
                sb.AppendLine(CDbl(txt_set_angle.Text))
            End If

        End If
        If mode = 1 Then

            If IsNumeric(txt_set_distance.Text) = False Then
                txt_set_distance.Text = ""
                Exit Sub
            Else
                sb.AppendLine("mode" & vbTab & "1" & vbTab & "'set distance")
                sb.AppendLine(CDbl(txt_set_distance.Text))
            End If

        End If


        ' Everything from here down, including the save, sits inside the numeric-extension branch,
        ' so an invalid extension blocks the whole write.
        If IsNumeric(txt_extension.Text) = False Then
            txt_extension.Text = ""
            Exit Sub
        Else

            extension = CDbl(txt_extension.Text)
            ' An extension of zero becomes 0.2 in both the box and the variable. Setting the box
            ' text fires txt_extension_TextChanged, which runs apply_setting again before this
            ' call finishes.
            If extension = 0 Then
                txt_extension.Text = "0.2"
                extension = 0.2
            End If

            If extension <= 0 And extension >= 1 Then
                txt_extension.Text = ""
                Exit Sub
            End If

            ' Bend lines are written only while the bend box is checked. On reading, the presence
            ' of the bend_direction line is what turns add_bend back on.
            If chk_add_bend.Checked = True Then

                If IsNumeric(txt_bend_angle.Text) = False Then
                    txt_bend_angle.Text = ""
                    Exit Sub
                Else
                    bend_angle = CDbl(txt_bend_angle.Text)
                End If

                If IsNumeric(txt_bend_radius.Text) = False Then
                    txt_bend_radius.Text = ""
                    Exit Sub
                Else
                    bend_radius = CDbl(txt_bend_radius.Text)
                End If

                ' append bend parameters to the sb here


                sb.AppendLine(vbNewLine)
                ' The blank lines from vbNewLine match no key in get_parameters and are skipped
                ' there; keys are found by line prefix, so their order in the file does not
                ' matter.
                sb.AppendLine("bend_direction" & vbTab & bend_direction)
                sb.AppendLine("bend_angle" & vbTab & bend_angle)
                sb.AppendLine("bend_radius" & vbTab & bend_radius)


            End If

            sb.AppendLine("Extension" & vbTab & extension)

            ' set width override parameter here
            If chk_width_override.Checked = True Then
                Debug.Print("chk_width_override is checked")
                ' The value written is trace_width, which txt_width_override_TextChanged keeps in
                ' step with the box, not the box text itself. An empty box writes no line, so
                ' get_parameters then leaves width_override False.
                If txt_width_override.Text <> "" Then
                    sb.AppendLine("width_override" & vbTab & trace_width)
                    Debug.Print("adding width_override" & vbTab & trace_width & " to output.")
                End If
            End If

            'the output line should be "Side Exit <vbtab> 0" or 1
            If side_exit = True Then
                ' "Side Exit" gets 0 for left and 1 for right. If neither button is checked, no
                ' line is written even when side exit is on.
                If rb_side_exit_left.Checked = True Then
                    sb.AppendLine("Side Exit" & vbTab & "0")
                End If
                If rb_side_exit_right.Checked = True Then
                    sb.AppendLine("Side Exit" & vbTab & "1")
                End If
            End If

            ' end_cap is always written as 1 or 0. get_parameters has no end_cap branch, so this
            ' value does not come back through it.
            If end_cap = True Then
                sb.AppendLine("end_cap" & vbTab & 1)
            Else
                sb.AppendLine("end_cap" & vbTab & 0)
            End If

            ' The file is replaced with the full text only after every numeric check above has
            ' passed.
            Automation_Module.save_file(sb.ToString, "", Automation_Module.file_path)

        End If

    End Sub
    ''' <summary>
    ''' Loads the saved configuration into the shared fields. A first pass handles mode, bend
    ''' presence, width override, extension and side exit; a second pass fills the bend values only
    ''' when a bend line was found. A missing file only shows a message and changes nothing.
    ''' </summary>
    Public Sub get_parameters()

        Dim clg_file_contents As New ArrayList
        ' The path is rebuilt from the current document, so it matches the path apply_setting
        ' writes to.
        Automation_Module.file_path = doc.Path & "\Config\RF_and_Power_Pin_Exit_Configuration.txt"

        If IO.File.Exists(Automation_Module.file_path) = False Then

            MsgBox("You need to set the configuration before using this tool. Use the RF / Power Pin Exit Configuration Utility.")

        Else

            ' These three flags are reset so that a file without their lines means no bend and no
            ' width override. Other values keep whatever they held before when their lines are
            ' missing.
            add_bend = False
            trace_width = 0
            width_override = False

            clg_file_contents = read_file(Automation_Module.file_path)

            ' set the variables
            ' mode, set_angle, set_distance, bend_angle, bend_radius, extension, bend_direction

            Dim ctr As Integer
            Dim temp() As String

            For ctr = 0 To clg_file_contents.Count - 1

                'set_angle and set_distance
                If InStr(clg_file_contents(ctr), "mode") = 1 Then
                    ' The mode number is the second tab field of the header line, and the value
                    ' line after it becomes either set_angle or set_distance while the other is
                    ' zeroed. Example: "mode<TAB>1" followed by "0.3" sets set_distance to 0.3 and
                    ' set_angle to 0.
                    temp = Split(clg_file_contents(ctr), vbTab)
                    mode = CInt(temp(1))
                    If mode = 0 Then
                        set_angle = CDbl(clg_file_contents(ctr + 1))
                        set_distance = 0
                    ElseIf mode = 1 Then
                        set_distance = CDbl(clg_file_contents(ctr + 1))
                        set_angle = 0
                    End If
                End If

                'add_bend
                If InStr(clg_file_contents(ctr), "bend_direction") = 1 Then
                    ' Only the presence of a line beginning with bend_direction matters here; its
                    ' value is read in the second pass.
                    add_bend = True
                End If

                'width_override
                If InStr(clg_file_contents(ctr), "width_override") = 1 Then
                    ' Reading a width_override line both turns the override on and loads its
                    ' width, for example "width_override<TAB>0.25" gives trace_width 0.25.
                    width_override = True
                    temp = Split(clg_file_contents(ctr), vbTab)
                    trace_width = CDbl(temp(1))
                End If

                ' Only a line that starts with "Extension" is used; the value is the second tab
                ' field.
                If InStr(clg_file_contents(ctr), "Extension") = 1 Then
                    temp = Split(clg_file_contents(ctr), vbTab)
                    extension = CDbl(temp(1))
                End If

                ' A Side Exit line sets side_exit to True and side_exit_dir to 0 or 1. Without
                ' that line, both keep their previous values.
                If InStr(clg_file_contents(ctr), "Side Exit") = 1 Then
                    temp = Split(clg_file_contents(ctr), vbTab)
                    side_exit_dir = CInt(temp(1))
                    side_exit = True
                End If

            Next ctr

            'now check add_bend and alter looking for bend info if true
            If add_bend = True Then
                ' The bend values are read only after the first pass has confirmed a bend line, so
                ' an unbent configuration leaves the earlier bend values untouched.
                For ctr = 0 To clg_file_contents.Count - 1
                    If InStr(clg_file_contents(ctr), "bend_angle") = 1 Then
                        temp = Split(clg_file_contents(ctr), vbTab)
                        bend_angle = CDbl(temp(1))
                    End If
                    If InStr(clg_file_contents(ctr), "bend_radius") = 1 Then
                        temp = Split(clg_file_contents(ctr), vbTab)
                        bend_radius = CDbl(temp(1))
                    End If
                    If InStr(clg_file_contents(ctr), "bend_direction") = 1 Then
                        temp = Split(clg_file_contents(ctr), vbTab)
                        bend_direction = temp(1)
                    End If
                Next ctr
            End If

            Dim disp_str As String

            ' The summary is built only for the debug output.
            disp_str = "mode: " & mode & vbNewLine
            disp_str = disp_str & "set_angle: " & set_angle & vbNewLine
            disp_str = disp_str & "set_distance: " & set_distance & vbNewLine
            disp_str = disp_str & "add_bend: " & add_bend & vbNewLine
            disp_str = disp_str & "bend_direction: " & bend_direction & vbNewLine
            disp_str = disp_str & "width_override: " & width_override & vbNewLine
            disp_str = disp_str & "extension: " & extension & vbNewLine
            disp_str = disp_str & "Side Exit: " & side_exit & "; " & side_exit_dir

            Debug.Print(disp_str)

            Dim selected_pins As Pins
            selected_pins = doc.Pins(EPcbSelectionType.epcbSelectSelected)

        End If

    End Sub
    ''' <summary>
    ''' Each move clears both motion-graphics layers, so only the current frame is shown. Nothing
    ''' new is drawn until the first click sets mouse_ctr to 1. The snapped point from get_point is
    ''' used when it returns one, otherwise the raw cursor. MotionGfxDrawAnyUndrawn then puts the
    ''' new frame on screen.
    ''' </summary>
    Public Function cmd_OnMouseMove(ByVal button As EPcbMouseButton, ByVal flags As EPcbKeyboardFlags, ByVal x As Double, ByVal y As Double) As Boolean

        ClearMotionGraphics()
        ClearMotionGraphics0()

        Dim pt As Point2D
        pt = get_point(x, y)

        If mouse_ctr = 1 Then
            If Not pt Is Nothing Then
                do_plane_shape_setup(pt.x, pt.y)
            Else
                do_plane_shape_setup(x, y)
            End If

        End If

        doc.ActiveView.MotionGfxDrawAnyUndrawn()

    End Function
    Public Function cmd_OnMouseMove_test(ByVal button As EPcbMouseButton, ByVal flags As EPcbKeyboardFlags, ByVal x As Double, ByVal y As Double) As Boolean

    End Function
    ''' <summary>
    ''' mouse_ctr holds the click state: 0 means waiting for a pin, 1 means waiting for the end
    ''' point. A bend-angle box that is empty or not numeric makes every click do nothing, including
    ''' the first pick.
    ''' </summary>
    Public Function cmd_OnMouseClk(ByVal button As EPcbMouseButton, ByVal flags As EPcbKeyboardFlags, ByVal x As Double, ByVal y As Double) As Boolean

        If txt_bend_angle.Text <> "" Then
            If IsNumeric(txt_bend_angle.Text) Then
                bend_angle = CDbl(txt_bend_angle.Text)
            Else
                Exit Function
            End If
        Else
            Exit Function
        End If

        ' First click: clears old graphics, takes a fresh motion tag and looks for a pin under the
        ' cursor.
        If mouse_ctr = 0 Then
            ' Resetting draw_ctr allows one commit for this new pick; add_the_conductive_shape
            ' refuses to commit once it is above zero.
            draw_ctr = 0
            ClearMotionGraphics()
            ClearMotionGraphics0()
            tagMotion = doc.ActiveView.MotionGfxGetTag

            'find first pin
            start_pin = find_first_pin(x, y)

            ' If no pin lies under the click, the command ends at once rather than waiting for a
            ' second click.
            If start_pin Is Nothing Then
                gui.TerminateCommand()

            Else
                gui.StatusBarText("NOW MOVE THE CURSOR TO THE POINT YOU WANT THE PIN EXIT SHAPE TO END", EPcbStatusField.epcbStatusFieldPrompt)
                mouse_ctr = 1
            End If

        Else

            ' Second click: the point is stored for any button, but only the left button clears
            ' graphics, optionally commits and ends the command. mouse_ctr goes back to 0 for any
            ' button, so another button returns the tool to waiting for a new pin.
            If mouse_ctr = 1 Then

                Point2X = x
                Point2Y = y

                If button = EPcbMouseButton.epcbMouseButtonLeft Then

                    ClearMotionGraphics()
                    ClearMotionGraphics0()

                    If draw_shape = True Then
                        add_the_conductive_shape()
                    End If

                    ' Invoke runs the set_* methods on the thread that owns the boxes. Writing the
                    ' radius and extension boxes fires their TextChanged handlers, which call
                    ' apply_setting and so store the solved values in the file; the base-extension
                    ' handler does nothing.
                    txt_bend_radius.Invoke(New set_bend_radius_value(AddressOf set_bend_radius), bend_radius_value)
                    txt_extension.Invoke(New set_extension_value(AddressOf set_extension), extension_value)
                    txt_base_extension.Invoke(New set_base_extension_value(AddressOf set_base_extension), base_extension_value)

                    gui.StatusBarText("", EPcbStatusField.epcbStatusFieldPrompt)
                    gui.TerminateCommand()

                End If

                ' Reset after every second click, so the next click starts again with a pin pick.
                mouse_ctr = 0

            End If
        End If
    End Function


    ''' <summary>
    ''' Commits last_ptary, the outline from the most recent frame, as one conductive area on the
    ''' component's layer in the start pin's net. Inside the transaction DRC is turned off. draw_ctr
    ''' limits this to one area per pin pick. last_ptary must already hold an outline from a drawn
    ''' frame.
    ''' </summary>
    Public Sub add_the_conductive_shape()

        ' After a commit, draw_ctr is 1 until the next first click, so repeated calls add nothing.
        If draw_ctr > 0 Then
            Exit Sub
        End If

        Debug.Print("in add_the_conductive_shape")

        Dim net As Net
        Dim start_pin As Pin
        start_pin = Automation_Module.start_pin
        ' The component supplies the layer, so the area goes on the side where the part sits.
        Dim comp As Component = start_pin.Component

        Try
            ' If TransactionStart returns False, nothing is added and no message is shown.
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then

                Dim ca As MGCPCB.ConductiveArea
                ' The point count is the upper bound of the array's second dimension plus one; for
                ' example, a 13-column outline gives 13.
                ca = doc.PutConductiveArea(comp.Layer, start_pin.Net, UBound(last_ptary, 2) + 1, _
                                           last_ptary, Nothing, MGCPCB.EPcbAnchorType.epcbAnchorNone, _
                                           MGCPCB.EPcbUnit.epcbUnitCurrent)
                draw_ctr += 1

                doc.TransactionEnd(True)
            End If

        Catch ex As Exception

            ' On any exception the transaction is ended with False, which discards partial
            ' changes, and the error text is shown.
            doc.TransactionEnd(False)
            MsgBox("Unable to add the conductive area: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' May be called from a thread other than the form's. In that case Invoke re-enters this method
    ''' on the form's thread and the outer call returns without doing more.
    ''' </summary>
    Public Sub cmd_onterminate()

        Debug.Print("in cmd_onterminate")

        If InvokeRequired Then

            Invoke(New MethodInvoker(AddressOf cmd_onterminate))

        Else

            ClearMotionGraphics()
            ClearMotionGraphics0()

            Debug.Print("about to draw shape, draw_shape is " & draw_shape.ToString)
            ' Ending the command also commits when draw_shape is set and a pin was picked. draw_ctr
            ' keeps this from adding a second copy after a second-click commit.
            If draw_shape = True And Not start_pin Is Nothing Then
                add_the_conductive_shape()
            End If


        End If

    End Sub
    ''' <summary>
    ''' Finds the pin under a board point. Padstacks picked in a small square window are matched to
    ''' a component pin at exactly the same position; the first match is returned, and Nothing is
    ''' returned when there is none.
    ''' </summary>
    Public Function find_first_pin(ByVal x As Double, ByVal y As Double) As Pin

        Dim tp As Pin
        Dim pt As New Point2D
        Debug.Print("in find_first_pin with x: " & x & ", y: " & y)
        Dim comp As MGCPCB.Component
        Dim pins As MGCPCB.Pins
        Dim pad As MGCPCB.PadstackObject

        ' The window spans pick_d on each side. In mils a click at (1000, 2000) searches 995 to
        ' 1005 in x and 1995 to 2005 in y.
        For Each obj In doc.Pick(x - pick_d, y - pick_d, x + pick_d, y + pick_d, EPcbObjectClassType.epcbObjectClassPadstackObject, Nothing, True, True, EPcbUnit.epcbUnitCurrent)

            pad = CType(obj, MGCPCB.PadstackObject)

            Dim p_x As Double = pad.PositionX(EPcbUnit.epcbUnitCurrent)
            Dim p_y As Double = pad.PositionY(EPcbUnit.epcbUnitCurrent)

            comp = pad.Component
            ' Padstacks that belong to no component have no pins to match, so they are skipped.
            If comp Is Nothing Then
                Continue For
            End If
            pins = comp.Pins("*")

            For Each pin As Pin In pins

                ' Positions must be exactly equal, which holds when the padstack is the pin's own
                ' pad. If several padstacks are picked, the pick order decides which pin wins.
                If pin.PositionX(EPcbUnit.epcbUnitCurrent) = p_x And pin.PositionY(EPcbUnit.epcbUnitCurrent) = p_y Then

                    tp = pin

                    Return tp

                End If

            Next

        Next

        ' tp is still Nothing when nothing in the window matched, so the caller then ends the
        ' command.
        Return tp

    End Function
    ''' <summary>
    ''' Merges base_ptary and the intermediate shape in ActiveMask and draws the merged outline as
    ''' static motion graphics. When base_ptary is missing or no intermediate shape can be built, an
    ''' X is drawn at (cx, cy) instead.
    ''' </summary>
    Public Sub do_modular_pin_exit_shape(ByVal x As Double, ByVal y As Double, ByVal cx As Double, ByVal cy As Double)

        Dim sw As Stopwatch = New Stopwatch()

        Dim proceed As Boolean

        proceed = True

        ' proceed here is a local variable, separate from the shared proceed flag.
        If base_ptary Is Nothing Then
            proceed = False
        End If

        Dim intermediate_ptary

        If proceed = True Then
            intermediate_ptary = get_intermediate_shape(x, y)
            If intermediate_ptary Is Nothing Then
                proceed = False
            End If
        End If

        Dim end_cap_ptary

        If proceed = True Then
            If end_cap = True Then

            End If
        End If

        If proceed = False Then
            draw_motiongraphics_X_at_point(cx, cy, Spacing)

        Else

            ' Old shapes are deleted first. Both point arrays are then added as closed polygons,
            ' and OR-ing the mask with itself fuses overlapping polygons into one outline.
            ActiveMask.Shapes.Delete()
            Dim count As Integer

            count = UBound(base_ptary, 2) + 1
            ActiveMask.Shapes.AddByPointsArray(count, base_ptary, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)

            count = UBound(intermediate_ptary, 2) + 1
            ActiveMask.Shapes.AddByPointsArray(count, intermediate_ptary, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)

            If end_cap_ptary Is Nothing = False Then
            End If

            ActiveMask.BooleanOp(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineBooleanOp.emeBooleanOpOR, ActiveMask)

            ' Each resulting shape is mapped back to board coordinates and drawn; last_ptary ends
            ' up holding the last shape, which is what a commit uses.
            For Each ActiveShape In ActiveMask.Shapes

                last_ptary = ActiveShape(EMaskEngineUnit.emeUnitCurrent)
                last_ptary = send_ptary_back_to_pin(last_ptary)

                doc.ActiveView.MotionGfxPutPointsArray(last_ptary, _
                                                           MGCPCB.EPcbMotionGfxPointType.epcbMotionGfxPointStatic, _
                                                           tagMotion, 0, Nothing, doc.CurrentUnit)

            Next

        End If
    End Sub
    Public Function get_normalized_pin_ptary(ByVal pin As Pin)

    End Function
    ''' <summary>
    ''' Maps a board point into the pin frame: subtracts the start pin position, rotates by
    ''' comp_n_rot, then rotates by -dir. send_ptary_back_to_pin applies the reverse steps, so a
    ''' point taken through both ends where it began.
    ''' </summary>
    Public Function translate_cursor_position(ByVal x As Double, ByVal y As Double) As Point2D

        'this algorithm needs to translate and rotate the cursor position to the origin

        x -= start_pin.PositionX(EPcbUnit.epcbUnitCurrent)
        ' Translation comes first so that both rotations turn about the pin centre rather than the
        ' board origin.
        y -= start_pin.PositionY(EPcbUnit.epcbUnitCurrent)

        Dim new_coords() As Double

        new_coords = get_rotated_coordinate(x, y, comp_n_rot)
        x = new_coords(0)
        y = new_coords(1)

        new_coords = get_rotated_coordinate(x, y, -dir)
        x = new_coords(0)
        y = new_coords(1)

        Dim tpt2 As New Point2D
        tpt2.x = x
        tpt2.y = y

        Return tpt2

    End Function
    Public Function get_base_shape_with_taper()

        'get concatenated base and taper shape

    End Function
    ''' <summary>
    ''' Chooses the intermediate builder from bend_angle. Case clauses are tested in order, so 120
    ''' falls to the between-90-and-180 builder only after the "&lt; 90" and "= 90" tests fail. With
    ''' the bend off, the straight builder is used. Nothing is returned whenever the chosen builder
    ''' yields no shape.
    ''' </summary>
    Public Function get_intermediate_shape(ByVal x As Double, ByVal y As Double)

        Dim ia

        If add_bend = True Then

            Select Case bend_angle
                Case Is < 90
                    ia = get_intermediate_less_than_90(x, y)
                Case Is = 90
                    ia = get_intermediate_90(x, y)
                Case Is < 180
                    ia = get_intermediate_between_90_and_180(x, y)
                Case Is = 180
                    ia = get_intermediate_180(x, y)
                Case Is > 180
                    ia = get_intermediate_greater_than_180(x, y)
            End Select

        Else

            'not adding a bend
            ia = get_straight_intermediate(x, y)

        End If

        If Not ia Is Nothing Then
            'concatenate to end of base_and taper shape
            Return ia
        Else
            Return Nothing
        End If


    End Function
    ''' <summary>
    ''' Builds the straight middle section in the pin frame: a bar of width Spacing from the taper
    ''' end at global_td.x to the cursor x, with square ends, returned as the mask's point array.
    ''' </summary>
    Public Function get_straight_intermediate(ByVal x As Double, ByVal y As Double)

        'this function will process a rotated cursor position for the pin exit shape for a simple trace.
        'this function will render the shape using the coordinate system with the pin position as the origin

        'the coordinate system has the pin as global x and y
        'the coordinate system is oriented with global x pointing away from the pin
        'dir is the pin rotation in degrees

        Dim new_ptary(2, 1)
        Dim arc_ptary(2, 4)
        Dim trim_ptary(2, 4)
        Dim result_ptary
        Dim tempptary
        Dim td As Double

        ' global_td.x is the taper end set by get_arc_ptary, measured in the pin frame.
        td = global_td.x

        ' A cursor behind the taper end has no valid straight section, so Nothing is returned.
        If x < td Then
            Return Nothing
        End If

        Debug.Print("xo: " & td & vbTab & "x: " & x)

        ' A two-point path along y = 0. The third row is 0 because neither point is an arc centre.
        new_ptary(0, 0) = td
        new_ptary(1, 0) = 0
        new_ptary(2, 0) = 0
        new_ptary(0, 1) = x
        new_ptary(1, 1) = 0
        new_ptary(2, 1) = 0

        intermediate_msk.Clear()
        ' AddByPath widens the path to Spacing with round ends, which stick out Spacing/2 past
        ' both endpoints.
        intermediate_msk.Shapes.AddByPath(2, new_ptary, Spacing, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        ' This rectangle runs from td - Spacing to td across the full width, so it covers the
        ' round start cap, whose radius is Spacing/2.
        arc_ptary(0, 0) = td - Spacing
        arc_ptary(1, 0) = Spacing / 2
        arc_ptary(2, 0) = 0
        arc_ptary(0, 1) = td
        arc_ptary(1, 1) = Spacing / 2
        arc_ptary(2, 1) = 0
        arc_ptary(0, 2) = td
        arc_ptary(1, 2) = -Spacing / 2
        arc_ptary(2, 2) = 0
        arc_ptary(0, 3) = td - Spacing
        arc_ptary(1, 3) = -Spacing / 2
        arc_ptary(2, 3) = 0
        arc_ptary(0, 4) = td - Spacing
        arc_ptary(1, 4) = Spacing / 2
        arc_ptary(2, 4) = 0

        trim_mask_1.Clear()
        trim_mask_1.Shapes.AddByPointsArray(UBound(arc_ptary, 2) + 1, arc_ptary, True, EMaskEngineUnit.emeUnitCurrent)

        ' This rectangle runs from x to x + Spacing/2, exactly covering the round cap at the
        ' cursor end.
        trim_ptary(0, 0) = x
        trim_ptary(1, 0) = Spacing / 2
        trim_ptary(2, 0) = 0
        trim_ptary(0, 1) = x + Spacing / 2
        trim_ptary(1, 1) = Spacing / 2
        trim_ptary(2, 1) = 0
        trim_ptary(0, 2) = x + Spacing / 2
        trim_ptary(1, 2) = -Spacing / 2
        trim_ptary(2, 2) = 0
        trim_ptary(0, 3) = x
        trim_ptary(1, 3) = -Spacing / 2
        trim_ptary(2, 3) = 0
        trim_ptary(0, 4) = x
        trim_ptary(1, 4) = Spacing / 2
        trim_ptary(2, 4) = 0

        trim_mask_2.Clear()
        trim_mask_2.Shapes.AddByPointsArray(UBound(trim_ptary, 2) + 1, trim_ptary, True, EMaskEngineUnit.emeUnitCurrent)

        ' After both subtractions a plain rectangle remains. Example: Spacing 10, td 20, cursor x
        ' 100 gives 20 to 100 along x and -5 to 5 across.
        intermediate_msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, trim_mask_1)
        intermediate_msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, trim_mask_2)

        ' Only the last shape in the mask is kept; a single bar normally yields one shape.
        For Each ActiveShape In intermediate_msk.Shapes
            result_ptary = ActiveShape(EMaskEngineUnit.emeUnitCurrent)
        Next

        If result_ptary Is Nothing = False Then
            Return result_ptary
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Builds a bend of less than 90 degrees as a widened path in the pin frame: a straight run
    ''' from the taper end, an arc of radius |y|, then a straight leg to the cursor. It also stores
    ''' extension, bend_radius and base_extension. It returns Nothing when the cursor is too close
    ''' to the axis or the arc would start before the taper end.
    ''' </summary>
    Public Function get_intermediate_less_than_90(ByVal x As Double, ByVal y As Double)

        Dim td As Double
        Dim r As Double
        Dim h As Double
        Dim m As Double
        Dim b As Double
        Dim xi As Double
        Dim yi As Double
        Dim rotated() As Double
        Dim slope As Double
        Dim yint As Double
        Dim shift As Double
        Dim mag As Double
        Dim new_l1 As Line2D
        Dim new_l2 As Line2D
        Dim base_l As Line2D
        Dim trim_l As Line2D
        Dim ip1 As line_intersection
        Dim ip2 As line_intersection
        Dim ip3 As line_intersection

        Dim new_ptary
        Dim result_ptary
        Dim arc_ptary(2, 4)
        Dim trim_ptary(2, 4)

        ' td comes from get_arc_ptary's global_td, measured from the pin centre.
        td = global_td.x

        Dim orig_td As Double = td

        Dim awa As Double
        Dim bangle As Double
        Dim oa As Double
        Dim va As Double

        awa = bend_angle
        bangle = bend_angle

        ' The cursor side decides the direction: y below zero gives a right bend and a negative
        ' awa, used later to rotate the end trim. This overrides the saved bend_direction.
        If y < 0 Then
            bangle = 180 - bangle
            oa = 90
            va = 90 - awa
            awa = -awa
            bend_direction = "r"
        Else
            bangle += 180
            oa = 270
            va = 270 + awa
            bend_direction = "l"
        End If

        ' The offset of the cursor from the exit axis becomes the bend radius.
        h = Math.Abs(y)

        Dim langle As Double
        langle = bend_angle

        Dim bangle_rad As Double
        bangle_rad = convert_degrees_to_radians(langle)

        Dim nangle As Double
        ' cos(90 - a) equals sin(a), so r = h / sin(a) is the distance along the axis from the
        ' bend start to the cursor.
        nangle = 90 - langle

        Dim nangle_rad As Double
        nangle_rad = convert_degrees_to_radians(nangle)


        ' An offset smaller than half the path width cannot hold the arc, so the frame is
        ' rejected.
        If h < Spacing / 2 Then
            Debug.Print("fail r")
            Return Nothing
        Else
            ' Example: y = 10 and a bend of 45 give r = 10 / 0.7071 = 14.142.
            r = h / Math.Cos(nangle_rad)
        End If

        ' The bend may not start before the taper end. With x = 40, r = 14.142 and td = 5, the
        ' start at 25.858 passes this check.
        If x - r < td Then
            Debug.Print("fail h")
            Return Nothing
        End If

        ' b is the offset of the arc's end from the cursor line; 10 * cos 45 = 7.071 in the
        ' example.
        b = h * Math.Cos(bangle_rad)

        Dim p_int As New Point2D
        p_int.x = x - r
        p_int.y = 0

        Dim p_ext As New Point2D
        p_ext.x = p_int.x + h * Math.Sin(bangle_rad)

        ' The arc end sits b inside the cursor line on the cursor's side. In the example p_ext is
        ' (25.858 + 7.071, 10 - 7.071), which is (32.929, 2.929).
        If y > 0 Then
            p_ext.y = y - b
        Else
            p_ext.y = y + b
        End If

        ' The final leg runs from the arc end to the cursor and is tangent to the arc. In the
        ' example it is sqrt(50 + 50) = 10 long, bend_radius is 10, and the straight run before
        ' the bend is 25.858 - 5 = 20.858.
        extension = get_distance_between_points(x, y, p_ext.x, p_ext.y)
        bend_radius = Math.Abs(h)
        base_extension = p_int.x - td

        ' Five path points. The third holds the arc centre (p_int.x, y) with the radius -y in the
        ' third row, so the path curves from (p_int.x, 0) to p_ext before running straight to the
        ' cursor.
        new_ptary = New Object(2, 4) {} 'define a new point array to hold the final intermediate shape
        new_ptary(0, 0) = td
        new_ptary(1, 0) = 0
        new_ptary(2, 0) = 0
        new_ptary(0, 1) = p_int.x
        new_ptary(1, 1) = 0
        new_ptary(2, 1) = 0
        new_ptary(0, 2) = p_int.x
        new_ptary(1, 2) = y
        new_ptary(2, 2) = -y
        new_ptary(0, 3) = p_ext.x
        new_ptary(1, 3) = p_ext.y
        new_ptary(2, 3) = 0
        new_ptary(0, 4) = x
        new_ptary(1, 4) = y
        new_ptary(2, 4) = 0


        intermediate_msk.Clear()
        ' The path is widened to Spacing with round ends; the trims below then square them off.
        intermediate_msk.Shapes.AddByPath(UBound(new_ptary, 2) + 1, new_ptary, Spacing, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        ' Same start trim as the straight builder, placed at the taper end so the round start cap
        ' is removed.
        arc_ptary(0, 0) = orig_td - Spacing
        arc_ptary(1, 0) = Spacing / 2
        arc_ptary(2, 0) = 0
        arc_ptary(0, 1) = orig_td
        arc_ptary(1, 1) = Spacing / 2
        arc_ptary(2, 1) = 0
        arc_ptary(0, 2) = orig_td
        arc_ptary(1, 2) = -Spacing / 2
        arc_ptary(2, 2) = 0
        arc_ptary(0, 3) = orig_td - Spacing
        arc_ptary(1, 3) = -Spacing / 2
        arc_ptary(2, 3) = 0
        arc_ptary(0, 4) = orig_td - Spacing
        arc_ptary(1, 4) = Spacing / 2
        arc_ptary(2, 4) = 0

        trim_mask_1.Clear()
        trim_mask_1.Shapes.AddByPointsArray(UBound(arc_ptary, 2) + 1, arc_ptary, True, EMaskEngineUnit.emeUnitCurrent)

        ' With end_cap on, the round end at the cursor is kept; otherwise a Spacing/2 square built
        ' at the origin is used to cut it off.
        If end_cap = False Then
            trim_ptary(0, 0) = 0
            trim_ptary(1, 0) = Spacing / 2
            trim_ptary(2, 0) = 0
            trim_ptary(0, 1) = Spacing / 2
            trim_ptary(1, 1) = Spacing / 2
            trim_ptary(2, 1) = 0
            trim_ptary(0, 2) = Spacing / 2
            trim_ptary(1, 2) = -Spacing / 2
            trim_ptary(2, 2) = 0
            trim_ptary(0, 3) = 0
            trim_ptary(1, 3) = -Spacing / 2
            trim_ptary(2, 3) = 0
            trim_ptary(0, 4) = 0
            trim_ptary(1, 4) = Spacing / 2
            trim_ptary(2, 4) = 0


            ' The square is rotated by awa to line up with the final leg, whose direction is the
            ' bend angle, and then moved onto the cursor.
            For ctr = 0 To UBound(trim_ptary, 2)
                rotated = get_rotated_coordinate(trim_ptary(0, ctr), trim_ptary(1, ctr), awa)
                trim_ptary(0, ctr) = rotated(0)
                trim_ptary(1, ctr) = rotated(1)
            Next

            For ctr = 0 To UBound(trim_ptary, 2)
                trim_ptary(0, ctr) += x
                trim_ptary(1, ctr) += y
            Next

            trim_mask_2.Clear()
            trim_mask_2.Shapes.AddByPointsArray(UBound(trim_ptary, 2) + 1, trim_ptary, True, EMaskEngineUnit.emeUnitCurrent)

            intermediate_msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, trim_mask_2)

        End If

        ' The start trim is subtracted in both cases, with or without the end cap.
        intermediate_msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, trim_mask_1)

        Dim i_ptary
        i_ptary = Nothing

        ' Only the last mask shape is kept as the result.
        For Each ActiveShape In intermediate_msk.Shapes
            i_ptary = ActiveShape(EMaskEngineUnit.emeUnitCurrent)
        Next

        If i_ptary Is Nothing Then
            Return Nothing
        Else
            Return i_ptary
        End If


    End Function
    ''' <summary>
    ''' Builds the same kind of bend by intersecting lines instead: back along the final leg from
    ''' the cursor, and through the taper end at two fixed angles. The arc centre sits at (td, r),
    ''' the path runs centre to tangent point to cursor, and base_extension is always 0.
    ''' </summary>
    Public Function get_intermediate_less_than_90_old(ByVal x As Double, ByVal y As Double)

        ' This function will take a locally translated and rotated cursor endpoint and generate the shape
        ' from the end of the base shape to the cursor position.  The coordinate system is such that the pin-end
        ' of the base shape is the origin. The x-axis of this coordinate system is in the antipodal direction to
        ' the pin exit direction.
        '
        ' The return value of this function is the point array that represents the bend shape.

        'the coordinate system has the pin as global x and y
        'the coordinate system is oriented with global x pointing away from the pin
        'dir is the pin rotation in degrees

        Dim td As Double
        Dim r As Double
        Dim b As Double
        Dim h As Double
        Dim rotated() As Double
        Dim new_l1 As Line2D
        Dim ip3 As line_intersection

        Dim new_ptary
        Dim result_ptary
        Dim arc_ptary(2, 4)
        Dim trim_ptary(2, 4)

        Debug.Print(x & vbTab & y)

        ' Same taper-end position as the other builders.
        td = global_td.x

        Dim orig_td As Double = td

        Dim awa As Double
        Dim bangle As Double
        Dim oa As Double
        Dim va As Double

        awa = bend_angle
        bangle = bend_angle

        If y < 0 Then
            bangle = 180 - bangle
            oa = 90
            va = 90 - awa
            awa = -awa
            bend_direction = "r"
        Else
            bangle += 180
            oa = 270
            va = 270 + awa
            bend_direction = "l"
        End If

        Dim l1 As Line2D
        ' Each construction line is Spacing × 10000 long so that it reaches far past the shape and
        ' the intersections can be found.
        l1 = create_line(x, y, bangle, Spacing * 10000)

        Dim base_line As Line2D
        base_line = create_line(td, 0, oa, Spacing * 10000)

        Dim trim_line As Line2D
        trim_line = create_line(td, 0, va, Spacing * 10000)

        Dim int1 As line_intersection
        int1 = line_intersection_with_line(l1, base_line)
        ' Any result other than "INTERSECTION" means the lines do not meet, and the frame is
        ' rejected.
        If int1.status <> "INTERSECTION" Then
            Return Nothing
        End If

        Dim int2 As line_intersection
        int2 = line_intersection_with_line(l1, trim_line)
        If int2.status <> "INTERSECTION" Then
            Return Nothing
        End If

        ' Each line is cut at its intersection, so its length becomes the distance to that point;
        ' set_vector refreshes the line's direction after the end point changes.
        l1.x2 = int1.pt.x
        l1.y2 = int1.pt.y
        l1.set_vector()

        base_line.x2 = int1.pt.x
        base_line.y2 = int1.pt.y

        trim_line.x2 = int2.pt.x
        trim_line.y2 = int2.pt.y
        trim_line.set_vector()

        b = trim_line.length
        h = get_distance_between_points(td, 0, l1.x2, l1.y2)
        ' The radius comes from the two measured lengths as h·b/(h - b); for example, h = 20 and b
        ' = 5 give 100/15 = 6.667.
        r = h * b / (h - b)

        Debug.Print("r: " & r)

        ' Radii below half the path width are rejected, as in the other builders.
        If r < Spacing / 2 Then
            Return Nothing
        End If

        ' A right bend moves the centre below the axis by making r negative.
        If y < 0 Then
            r = -r
        End If

        ' b is reused as the arc radius stored in the third row, with the opposite sign to the
        ' centre offset.
        b = -r

        ' This line starts from the arc centre at the same angle as the trim line; where it meets
        ' the leg line is the tangent point.
        new_l1 = create_line(td, r, va, Spacing * 10000)

        ip3 = line_intersection_with_line(l1, new_l1)
        If ip3.status <> "INTERSECTION" Then
            Return Nothing
        End If

        new_l1.x2 = ip3.pt.x
        new_l1.y2 = ip3.pt.y
        new_l1.set_vector()

        ' extension is measured from the cursor to the tangent point, and bend_radius is the
        ' absolute value of r.
        extension = get_distance_between_points(l1.x1, l1.y1, new_l1.x2, new_l1.y2)
        bend_radius = Math.Abs(r)
        base_extension = 0

        ' Four path points: the taper end, the arc centre with its radius, the tangent point and
        ' the cursor.
        new_ptary = New Object(2, 3) {}
        new_ptary(0, 0) = td
        new_ptary(1, 0) = 0
        new_ptary(2, 0) = 0
        new_ptary(0, 1) = td
        new_ptary(1, 1) = r
        new_ptary(2, 1) = b
        new_ptary(0, 2) = new_l1.x2
        new_ptary(1, 2) = new_l1.y2
        new_ptary(2, 2) = 0
        new_ptary(0, 3) = l1.x1
        new_ptary(1, 3) = l1.y1
        new_ptary(2, 3) = 0

        intermediate_msk.Clear()
        intermediate_msk.Shapes.AddByPath(UBound(new_ptary, 2) + 1, new_ptary, Spacing, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        arc_ptary(0, 0) = orig_td - Spacing
        arc_ptary(1, 0) = Spacing / 2
        arc_ptary(2, 0) = 0
        arc_ptary(0, 1) = orig_td
        arc_ptary(1, 1) = Spacing / 2
        arc_ptary(2, 1) = 0
        arc_ptary(0, 2) = orig_td
        arc_ptary(1, 2) = -Spacing / 2
        arc_ptary(2, 2) = 0
        arc_ptary(0, 3) = orig_td - Spacing
        arc_ptary(1, 3) = -Spacing / 2
        arc_ptary(2, 3) = 0
        arc_ptary(0, 4) = orig_td - Spacing
        arc_ptary(1, 4) = Spacing / 2
        arc_ptary(2, 4) = 0

        trim_mask_1.Clear()
        trim_mask_1.Shapes.AddByPointsArray(UBound(arc_ptary, 2) + 1, arc_ptary, True, EMaskEngineUnit.emeUnitCurrent)

        ' The end trim and start trim follow the same steps as in get_intermediate_less_than_90.
        If end_cap = False Then

            trim_ptary(0, 0) = 0
            trim_ptary(1, 0) = Spacing / 2
            trim_ptary(2, 0) = 0
            trim_ptary(0, 1) = Spacing / 2
            trim_ptary(1, 1) = Spacing / 2
            trim_ptary(2, 1) = 0
            trim_ptary(0, 2) = Spacing / 2
            trim_ptary(1, 2) = -Spacing / 2
            trim_ptary(2, 2) = 0
            trim_ptary(0, 3) = 0
            trim_ptary(1, 3) = -Spacing / 2
            trim_ptary(2, 3) = 0
            trim_ptary(0, 4) = 0
            trim_ptary(1, 4) = Spacing / 2
            trim_ptary(2, 4) = 0


            For ctr = 0 To UBound(trim_ptary, 2)
                rotated = get_rotated_coordinate(trim_ptary(0, ctr), trim_ptary(1, ctr), awa)
                trim_ptary(0, ctr) = rotated(0)
                trim_ptary(1, ctr) = rotated(1)
            Next

            For ctr = 0 To UBound(trim_ptary, 2)
                trim_ptary(0, ctr) += x
                trim_ptary(1, ctr) += y
            Next

            trim_mask_2.Clear()
            trim_mask_2.Shapes.AddByPointsArray(UBound(trim_ptary, 2) + 1, trim_ptary, True, EMaskEngineUnit.emeUnitCurrent)

            intermediate_msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, trim_mask_2)

        End If

        intermediate_msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, trim_mask_1)

        result_ptary = Nothing

        For Each ActiveShape In intermediate_msk.Shapes
            result_ptary = ActiveShape(EMaskEngineUnit.emeUnitCurrent)
        Next

        If result_ptary Is Nothing = False Then
            Return result_ptary
        Else
            Return Nothing
        End If

    End Function
    Public Function get_intermediate_90(ByVal x As Double, ByVal y As Double)


    End Function
    Public Function get_intermediate_between_90_and_180(ByVal x As Double, ByVal y As Double)


    End Function
    Public Function get_intermediate_180(ByVal x As Double, ByVal y As Double)


    End Function
    Public Function get_intermediate_greater_than_180(ByVal x As Double, ByVal y As Double)


    End Function
    Public Function get_round_end_cap(ByVal x As Double, ByVal y As Double)

        ' returns the locally translated polygon as the point array

    End Function
    ''' <summary>
    ''' Maps a pin-frame point array back to board coordinates: rotate by dir, rotate by
    ''' -comp_n_rot, then add the start pin position. This reverses translate_cursor_position. The
    ''' array passed in is changed in place and also returned.
    ''' </summary>
    Public Function send_ptary_back_to_pin(ByVal ptary)

        Dim ctr As Integer
        Dim rotated() As Double

        ' Only rows 0 and 1 are moved; the third row holds radii, which rotation and translation
        ' do not change.
        For ctr = 0 To UBound(ptary, 2)
            rotated = get_rotated_coordinate(ptary(0, ctr), ptary(1, ctr), dir)
            ptary(0, ctr) = rotated(0)
            ptary(1, ctr) = rotated(1)
        Next

        For ctr = 0 To UBound(ptary, 2)
            rotated = get_rotated_coordinate(ptary(0, ctr), ptary(1, ctr), -comp_n_rot)
            ptary(0, ctr) = rotated(0)
            ptary(1, ctr) = rotated(1)
        Next

        ' Translation comes last so that the rotations turn about the pin centre.
        For ctr = 0 To UBound(ptary, 2)
            ptary(0, ctr) = ptary(0, ctr) + start_pin.PositionX(EPcbUnit.epcbUnitCurrent)
            ptary(1, ctr) = ptary(1, ctr) + start_pin.PositionY(EPcbUnit.epcbUnitCurrent)
        Next

        Return ptary

    End Function
    ''' <summary>
    ''' Runs once per mouse move after a pin is picked. It builds the pin frame from the first pad's
    ''' geometry, picks the trace width, asks get_arc_ptary to solve the bend, and then draws either
    ''' the outline or an X at the cursor.
    ''' </summary>
    Public Sub do_plane_shape_setup(ByVal x As Double, ByVal y As Double)

        'GOAL: this function will call the point-array-rendering function
        '	- get ptary for rule-based base and taper shapes
        '		- get base shape
        '			- or extended base shape if base extension <> 0
        '		- get taper

        'INPUT: X, Y position of cursor
        '		- this is needed to determine the bend parameters
        '			- bend radius is determined by the cursor y
        '			- bend angle is also cursor y
        '			- bend direction is also cursor y
        '			- when drawing the shape to the pin, these parameters will already be
        '				determined and no longer need to be set using the y value

        'OUTPUT:
        '- point array for the base and taper

        'go through coordinate transformations


        Dim base_and_taper_ptary As New List(Of DoublePoint)
        Dim intermediate_ptary As New List(Of DoublePoint)
        Dim end_cap_ptary As New List(Of DoublePoint)

        Dim dir As Integer
        Dim comp_n_rot As Double

        Dim new_x As Double
        Dim new_y As Double

        Dim pad_param As New ArrayList

        Dim new_coords() As Double

        ' The original board coordinates are kept so that a failed frame can mark the real cursor
        ' position.
        new_x = x
        new_y = y

        Dim pin As Pin
        pin = start_pin

        Dim comp As Component
        comp = pin.Component

        ' Two-pin parts use get_dir alone; other parts add the component orientation in degrees.
        ' CInt rounds the sum, so 90 + 45.6 gives 136.
        If comp.Pins("*").Count = 2 Then
            dir = get_dir(pin)
        Else
            dir = CInt(get_dir(pin) + pin.Component.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees))
        End If

        Dim p As MGCPCB.Pad
        Dim ps As MGCPCB.Pads

        ' Only the first pad on the component's layer is used; the loop leaves p on the first
        ' item.
        ps = pin.Pads(comp.Layer, False)

        For Each p In ps

            Exit For

        Next

        Dim gs As MGCPCB.Geometries
        ' If a pad has several geometries, pad_geo keeps the point array of the last one.
        gs = p.Geometries

        Dim geo As MGCPCB.Geometry

        Dim pad_geo

        For Each geo In gs

            pad_geo = geo(EPcbUnit.epcbUnitCurrent)

        Next

        ' translate pad geometry
        For ctr = 0 To UBound(pad_geo, 2) Step 1

            ' Pad points are made relative to the pin centre, the same origin that
            ' translate_cursor_position uses.
            pad_geo(0, ctr) -= pin.PositionX(EPcbUnit.epcbUnitCurrent)
            pad_geo(1, ctr) -= pin.PositionY(EPcbUnit.epcbUnitCurrent)

        Next

        'translate the cursor position
        x = x - pin.PositionX(EPcbUnit.epcbUnitCurrent)
        y = y - pin.PositionY(EPcbUnit.epcbUnitCurrent)

        ' Pad and cursor are both rotated by -dir, so they share one frame whose origin is the pin
        ' centre.
        For ctr = 0 To UBound(pad_geo, 2) Step 1
            new_coords = get_rotated_coordinate(pad_geo(0, ctr), pad_geo(1, ctr), -dir)
            pad_geo(0, ctr) = new_coords(0)
            pad_geo(1, ctr) = new_coords(1)
        Next

        new_coords = get_rotated_coordinate(x, y, -dir)
        x = new_coords(0)
        y = new_coords(1)

        ' Spacing comes from the override box or from the net class value for the component's
        ' layer and the "(Master)" entry. The intermediate builders read this same shared Spacing.
        If width_override = True Then

            Spacing = CDbl(txt_width_override.Text)

        Else

            Dim net_class_all As MGCPCB.IMGCPCBNetClass
            net_class_all = pin.Net.NetClass

            Spacing = net_class_all(pin.Component.Layer, "(Master)", EPcbUnit.epcbUnitCurrent)

        End If

        Dim pad_ptary

        pad_ptary = pad_geo

        ' A True result means the bend fields were solved and the outline can be drawn. False
        ' marks the board cursor position with an X sized by the trace width.
        If get_arc_ptary(pad_ptary, x, y, Spacing, dir, comp_n_rot) = True Then
            draw_plane_shape_motiongraphics_on_pin(pad_geo, x, y, Spacing, dir, comp_n_rot)
        Else
            draw_motiongraphics_X_at_point(new_x, new_y, Spacing)
        End If

    End Sub
    ''' <summary>
    ''' Solves the taper end and the bend for a cursor in the pin frame. It sets global_td,
    ''' extension, bend_radius, base_extension and their rounded display strings, and returns True
    ''' when a shape fits. A cursor too close to the pin, a bend over 90 or a radius under half the
    ''' width returns False.
    ''' </summary>
    Public Function get_arc_ptary(ByVal ptary As Object, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal dir As Integer, ByVal comp_n_rot As Double) As Boolean

        Dim r As Double
        Dim b As Double
        Dim a As Double
        Dim m As Double
        Dim td As Double
        Dim ctr As Integer
        Dim line As Line2D
        Dim tpt2 As Point2D

        ' The extents are swapped against their names: miny and maxy collect row 0, which holds x
        ' values, and minx and maxx collect row 1, which holds y values.
        Dim miny As Double = 10000000000
        Dim minx As Double = 10000000000
        Dim maxy As Double = -1000000000000000
        Dim maxx As Double = -1000000000000000

        For ctr = 0 To UBound(ptary, 2)

            If ptary(0, ctr) < miny Then
                miny = ptary(0, ctr)
            End If

            If ptary(0, ctr) > maxy Then
                maxy = ptary(0, ctr)

            End If

            If ptary(1, ctr) < minx Then
                minx = ptary(1, ctr)
            End If

            If ptary(1, ctr) > maxx Then
                maxx = ptary(1, ctr)
            End If

        Next ctr

        Dim innerw As Double

        ' innerw is the pad's size across the exit axis, and maxy is the pad's far edge along it.
        innerw = maxx - minx
        a = maxy

        Dim tpt As Pin
        tpt = start_pin

        Dim tang As Double
        Dim awa As Double
        Dim oa As Double
        Dim va As Double
        Dim vo As Double
        Dim l1 As Line2D
        Dim l2 As Line2D
        Dim l3 As Line2D
        Dim int1 As line_intersection
        Dim int2 As line_intersection
        Dim new_l3 As Line2D
        Dim int3 As line_intersection
        Dim oax As Double
        Dim oay As Double

        oax = x
        oay = y


        ' In angle mode the taper length is the side step divided by the tangent of the angle. A
        ' trace of width 10 on a pad 6 across gives r = 2, and at 22 degrees td = 2 / 0.404 ≈
        ' 4.95.
        If mode = 0 Then

            tang = CDbl(txt_set_angle.Text)
            'get td from ref angle and ref distance
            r = (w - innerw) / 2
            Debug.Print("d: " & r)

            ' A pad wider than the trace needs no taper, so td becomes 0.
            If r < 0 Then
                td = 0
            Else
                td = r / Math.Tan(convert_degrees_to_radians(tang))
            End If

        Else

            ' In distance mode the box gives the taper length directly.
            td = CDbl(txt_set_distance.Text)

        End If

        ' global_td is stored before the pad's far edge is added, so the intermediate builders get
        ' the taper length measured from the pin centre.
        global_td = New Point2D
        global_td.x = td
        global_td.y = 0

        ' The cursor must lie at least half a width beyond the taper end, for example x ≥ 4.95 + 5
        ' with the numbers above.
        If x < td + w / 2 Then
            Debug.Print("INTX fail: too close to pin, td: " & td & ", td + w / 2: " & td + w / 2 & ", x: " & x)
            Return False
        End If

        If Math.Abs(y) < w / 2 Then

        End If

        ' From here on, td is measured from the pin centre to the taper end past the pad edge, for
        ' example 4.95 + 4 = 8.95.
        td += maxy

        ' Exactly 90 degrees has its own simple solution, and anything above 90 is rejected.
        If bend_angle = 90 Then

            Return get_90_degree_ptary(td, x, y, w)

        ElseIf bend_angle > 90 Then
            Debug.Print("INTX fail: bend angle > 90")
            Return False
        Else

            awa = bend_angle
            oa = bend_angle

            ' The cursor side chooses a right or left bend and the matching line angles, and
            ' overrides the saved bend_direction.
            If y < 0 Then

                oa = 180 - oa
                va = 90
                vo = 90 - awa
                bend_direction = "r"

            Else

                oa += 180
                va = 270
                vo = 270 + awa
                bend_direction = "l"

            End If

            ' l1 runs back from the cursor along the final leg, while l2 and l3 leave the taper
            ' end at the fixed and bend-related angles.
            l1 = create_line(x, y, oa, w * 10000)
            l2 = create_line(td, 0, va, w * 10000)
            l3 = create_line(td, 0, vo, w * 10000)

            ' If either intersection is missing, the bend cannot be built and the frame is
            ' rejected.
            int1 = line_intersection_with_line(l1, l2)
            If int1.status <> "INTERSECTION" Then
                Debug.Print("INTX fail 1")
                Return False

            End If

            int3 = line_intersection_with_line(l1, l3)
            If int3.status <> "INTERSECTION" Then
                Return False
            End If

            ' Cutting l1 and l3 at their intersections turns their lengths into the two distances
            ' the radius formula uses.
            l1.x2 = int1.pt.x
            l1.y2 = int1.pt.y
            l1.set_vector()

            l2.x2 = int1.pt.x
            l2.y2 = int1.pt.y
            l3.x2 = int3.pt.x
            l3.y2 = int3.pt.y
            l3.set_vector()

            m = l3.length
            b = get_distance_between_points(td, 0, l1.x2, l1.y2)
            ' r = b·m/(b - m); for example, b = 20 and m = 5 give 100/15 ≈ 6.67.
            r = (b * m) / (b - m)

            ' A radius below half the trace width would fold the inner edge, so such a frame is
            ' rejected.
            If r < w / 2 Then
                Return False
            End If

            ' A right bend moves the centre below the axis.
            If y < 0 Then
                r = -r
            End If

            b = -r
            ' A line from the centre (td, r) at the bend angle meets l1 at the tangent point where
            ' the straight leg begins.
            new_l3 = create_line(td, r, vo, w * 10000)

            int2 = line_intersection_with_line(l1, new_l3)
            If int2.status <> "INTERSECTION" Then
                Debug.Print("INTX fail 2")
                Return False
            End If

            new_l3.x2 = int2.pt.x
            new_l3.y2 = int2.pt.y
            new_l3.set_vector()

            ' The extension display is the ratio of extension to width, for example 20 over 10
            ' gives 2. The draw step reads the full lengths from extension and bend_radius.
            extension = get_distance_between_points(l1.x1, l1.y1, new_l3.x2, new_l3.y2)
            extension_value = Math.Round(extension / w, 2)
            bend_radius = Math.Abs(r)
            bend_radius_value = Math.Round(bend_radius, 2)
            base_extension = 0
            base_extension_value = Math.Round(base_extension, 2)
            ' ptary is a ByVal copy of the reference, so clearing it leaves the caller's pad array
            ' intact for the draw step.
            ptary = Nothing
            Return True

        End If

    End Function
    ''' <summary>
    ''' Builds the full outline (pad section, taper, optional bend, leg) in the pin frame, maps it
    ''' to board coordinates, draws it as motion graphics and keeps it in last_ptary for a commit.
    ''' It depends on extension, bend_radius and base_extension having just been set by
    ''' get_arc_ptary or get_90_degree_ptary.
    ''' </summary>
    Public Sub draw_plane_shape_motiongraphics_on_pin(ByVal ptary As Object, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal dir As Integer, ByVal comp_n_rot As Double)

        'GOAL: this function will get the base and intermediate shape for the cursor position and draw them on the pin

        'INPUT:
        '- cursor position
        '- base shape point array
        '- bend parameters

        'OUTPUT: views draw call

        '-get new base and taper shape
        '       - send center of pad geometry as x, y
        '           - returns base and taper ptaries
        '-get intermediate
        '-insert into view


        Dim base_and_taper_ptary As New List(Of DoublePoint)
        Dim intermediate_ptary As New List(Of DoublePoint)
        Dim end_cap_ptary As New List(Of DoublePoint)

        Dim pad_param As New ArrayList

        Dim ctr As Integer

        ' get rotated coordinate
        Dim rotated() As Double

        rotated = New Double(1) {}

        Dim tpin As Pin
        tpin = start_pin

        ' The bend angle is read from the box on every frame, and the direction again follows the
        ' cursor side.
        bend_angle = CDbl(txt_bend_angle.Text)

        If y < 0 Then
            bend_direction = "r"
        Else
            bend_direction = "l"
        End If

        ' trace_width comes from the same two sources as Spacing in do_plane_shape_setup, so both
        ' hold the same width.
        If width_override = True Then

            trace_width = CDbl(txt_width_override.Text)

        Else

            Dim net_class_all As MGCPCB.IMGCPCBNetClass
            net_class_all = tpin.Net.NetClass

            trace_width = net_class_all(tpin.Component.Layer, "(Master)", EPcbUnit.epcbUnitCurrent)

        End If

        Dim trace_half_width As Double
        trace_half_width = trace_width / 2

        ' Without a bend, the straight builder is used. With a bend and no base extension, the
        ' choice is between the plain and end-cap builders; a base extension, which only
        ' get_90_degree_ptary produces, gets its own builder.
        If add_bend = False Then
            ptary = get_new_ptary(ptary, trace_half_width)
        Else
            If base_extension = 0 Then

                If end_cap = True Then
                    ptary = get_new_ptary_with_bend_with_end_cap(ptary, trace_half_width)
                Else
                    ptary = get_new_ptary_with_bend(ptary, trace_half_width)
                End If

            Else
                ptary = get_new_ptary_with_bend_with_base_extension(ptary, trace_half_width, y)
            End If

        End If

        ' proceed is cleared by the end-cap builder when the bend radius is too small, and then
        ' nothing is drawn.
        If proceed = False Then
            Exit Sub
        End If

        ' rotate the found points
        For ctr = 0 To UBound(ptary, 2)
            ' The same rotate, rotate, translate sequence as send_ptary_back_to_pin moves the
            ' outline onto the board.
            rotated = get_rotated_coordinate(ptary(0, ctr), ptary(1, ctr), dir)
            ptary(0, ctr) = rotated(0)
            ptary(1, ctr) = rotated(1)
        Next

        For ctr = 0 To UBound(ptary, 2)
            rotated = get_rotated_coordinate(ptary(0, ctr), ptary(1, ctr), -comp_n_rot)
            ptary(0, ctr) = rotated(0)
            ptary(1, ctr) = rotated(1)
        Next

        For ctr = 0 To UBound(ptary, 2)
            ptary(0, ctr) = ptary(0, ctr) + tpin.PositionX(EPcbUnit.epcbUnitCurrent)
            ptary(1, ctr) = ptary(1, ctr) + tpin.PositionY(EPcbUnit.epcbUnitCurrent)
        Next

        Try
            ' NoMove points stay where they are placed. A failed put is swallowed, so that frame
            ' simply shows nothing.
            doc.ActiveView.MotionGfxPutPointsArray(ptary, MGCPCB.EPcbMotionGfxPointType.epcbMotionGfxPointNoMove, tagMotion, 0, Nothing, doc.CurrentUnit)
        Catch ex As Exception

        End Try

        ' last_ptary is updated even when the put above failed.
        last_ptary = ptary

    End Sub
    ''' <summary>
    ''' Solves an exact 90 degree bend: the radius is the smaller of the cursor offset and the room
    ''' ahead of the taper end, and whatever is left over becomes extension or base_extension.
    ''' Example with td 10 and width 10: cursor (50, 25) gives r 25, extension 0, base_extension 15;
    ''' cursor (30, -40) gives r 20, extension 20, base_extension 0.
    ''' </summary>
    Public Function get_90_degree_ptary(ByVal td As Double, ByVal x As Double, ByVal y As Double, ByVal w As Double) As Boolean

        ' The cursor must be at least half a width off the axis, or the bend would overlap the
        ' straight part.
        If Math.Abs(y) < w / 2 Then
            Return False
        End If

        ' At least half a width of room must remain ahead of the taper end.
        If x - td < w / 2 Then
            Return False
        End If

        Debug.Print("td = " & td)

        Dim r As Double

        ' Taking the smaller value keeps the bend inside both limits.
        If Math.Abs(y) > x - td Then
            r = x - td
        Else
            r = Math.Abs(y)
        End If

        Debug.Print("r: " & r)

        ' extension is the leftover sideways offset, and its display value is divided by the
        ' width, so 20 over 10 gives 2.
        extension = Math.Abs(y) - Math.Abs(r)
        extension_value = Math.Round(extension / w, 2)
        bend_radius = r
        bend_radius_value = Math.Round(bend_radius, 2)
        ' base_extension is the leftover room along the axis. A non-zero value makes the draw step
        ' use the base-extension builder.
        base_extension = x - r - td
        base_extension_value = Math.Round(base_extension, 2)

        Return True

    End Function
    ''' <summary>
    ''' Returns a segment of length l starting at (x, y) at angle a: the point (l, 0) is rotated by
    ''' a and both ends are shifted by (x, y).
    ''' </summary>
    Public Function create_line(ByVal x As Double, ByVal y As Double, ByVal a As Double, ByVal l As Double) As Line2D

        Dim line As Line2D
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double

        x1 = 0
        y1 = 0

        'rotate from (0,0) to (l, 0) by angle a
        x2 = l
        ' Building the segment at the origin lets one rotation of its far end set its direction.
        y2 = 0

        Dim rotated() As Double
        ' The angle convention follows get_rotated_coordinate, so the line angles used by the
        ' solvers follow the same convention.
        rotated = get_rotated_coordinate(x2, y2, a)
        x2 = rotated(0)
        y2 = rotated(1)

        ' set_vector is called after the end point is set so the line's direction matches it.
        line = New Line2D(x1 + x, y1 + y, x2 + x, y2 + y)
        line.set_vector()

        Return line

    End Function
    ''' <summary>
    ''' Plain Euclidean distance between two points; for example, (0, 0) and (3, 4) give 5.
    ''' </summary>
    Public Function get_distance_between_points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

        'd = ((x2 - x1)^2 + (y2 - y1)^2)^0.5

        Dim d As Double
        d = ((x2 - x1) ^ 2 + (y2 - y1) ^ 2) ^ 0.5

        Return d

    End Function
    ''' <summary>
    ''' Builds the outline for a pad with a straight exit: pad top edge, taper out to the half width
    ''' r, a straight run of length extension, and back along the bottom. It returns 9 points in the
    ''' pin frame, last equal to first. If the pad is wider than the trace, it returns a trace-width
    ''' rectangle instead.
    ''' </summary>
    Public Function get_new_ptary(ByVal ptary As Object, ByVal r As Double)

        Dim new_ptary(2, 8) As Object

        'trim line needs point array method for directionality

        Dim l As Double
        Dim w As Double
        Dim m As Double
        Dim b As Double
        Dim mag As Double
        Dim dir As Double
        Dim oz As Double
        Dim str As String
        Dim set_angle_rad As Double
        Dim slope As Double
        Dim yint As Double
        Dim shift As Double
        Dim td As Double

        Dim minx As Double = 10000000000
        Dim miny As Double = 10000000000
        Dim maxx As Double = -1000000000000000
        Dim maxy As Double = -1000000000000000

        ' Unlike get_arc_ptary, the names here match the rows: minx and maxx are x, miny and maxy
        ' are y.
        For ctr = 0 To UBound(ptary, 2)

            If ptary(0, ctr) < minx Then
                minx = ptary(0, ctr)
            End If

            If ptary(0, ctr) > maxx Then
                maxx = ptary(0, ctr)

            End If

            If ptary(1, ctr) < miny Then
                miny = ptary(1, ctr)
            End If

            If ptary(1, ctr) > maxy Then
                maxy = ptary(1, ctr)
            End If

        Next ctr

        ' extension already holds a length here, set by get_arc_ptary or get_90_degree_ptary
        ' before this runs.

        l = maxx - minx
        ' w is the pad's size across the exit axis. m is half its length and sets the start point
        ' -(m·0.1), just behind the pin centre.
        w = maxy - miny
        m = (maxx - minx) / 2
        b = (maxy - miny) / 2
        ' td is first the side step per edge, r - w/2. For example, r = 5 and a pad 6 across give
        ' 2.
        td = (2 * r - w) / 2

        ' set_angle and set_distance are the values loaded by get_parameters, not the text boxes
        ' that get_arc_ptary reads.
        If mode = 0 Then
            set_angle_rad = convert_degrees_to_radians(set_angle)
            oz = Math.Tan(set_angle_rad)
            mag = td / oz
        ElseIf mode = 1 Then
            mag = set_distance
        End If

        ' td now marks where the taper reaches full width. With a pad edge at 4, a side step of 2
        ' and 22 degrees: 4 + 4.95 = 8.95.
        td = maxx + mag

        ' A pad wider than the trace gets a plain rectangle from just behind the centre to 2r past
        ' the pad edge, with no taper or extension. A pad 12 across with r = 5 and edge 4 gives x
        ' from -0.4 to 14 and y from -5 to 5.
        If w > 2 * r Then

            'if the total length is greater than r + r
            '	generate subordinate shape of r + r

            Dim sub_ptary(2, 4)

            sub_ptary(0, 0) = -(m * 0.1)
            sub_ptary(1, 0) = r
            sub_ptary(2, 0) = 0

            sub_ptary(0, 1) = maxx + r * 2
            sub_ptary(1, 1) = r
            sub_ptary(2, 1) = 0

            sub_ptary(0, 2) = maxx + r * 2
            sub_ptary(1, 2) = -r
            sub_ptary(2, 2) = 0

            sub_ptary(0, 3) = -(m * 0.1)
            sub_ptary(1, 3) = -r
            sub_ptary(2, 3) = 0

            sub_ptary(0, 4) = -(m * 0.1)
            sub_ptary(1, 4) = r
            sub_ptary(2, 4) = 0

            Return sub_ptary

        End If

        ' The outline runs along the pad top from -0.4 to 4, tapers to (8.95, 5), runs to 8.95 +
        ' extension, and comes back mirrored; with an extension of 30 the far edge is at 38.95.
        new_ptary(0, 0) = -(m * 0.1)
        new_ptary(1, 0) = maxy
        new_ptary(2, 0) = 0

        new_ptary(0, 1) = maxx
        new_ptary(1, 1) = maxy
        new_ptary(2, 1) = 0

        new_ptary(0, 2) = td
        new_ptary(1, 2) = r
        new_ptary(2, 2) = 0

        new_ptary(0, 3) = maxx + mag + extension
        new_ptary(1, 3) = r
        new_ptary(2, 3) = 0

        new_ptary(0, 4) = maxx + mag + extension
        new_ptary(1, 4) = -r
        new_ptary(2, 4) = 0

        new_ptary(0, 5) = td
        new_ptary(1, 5) = -r
        new_ptary(2, 5) = 0

        new_ptary(0, 6) = maxx
        new_ptary(1, 6) = miny
        new_ptary(2, 6) = 0

        new_ptary(0, 7) = -(m * 0.1)
        new_ptary(1, 7) = miny
        new_ptary(2, 7) = 0

        new_ptary(0, 8) = -(m * 0.1)
        new_ptary(1, 8) = maxy
        new_ptary(2, 8) = 0

        Return new_ptary

    End Function
    ''' <summary>
    ''' Builds the bent outline: 13 points holding the pad section, taper, an arc round the bend
    ''' centre, a straight leg of length extension and the return arc. The third row is zero for
    ''' ordinary corners and holds an arc radius where the point is the bend centre.
    ''' </summary>
    Public Function get_new_ptary_with_bend(ByVal ptary As Object, ByVal r As Double)

        Dim new_ptary(2, 12) As Object

        'trim line needs point array method for directionality

        Dim l As Double
        Dim w As Double
        Dim m As Double
        Dim b As Double
        Dim mag As Double
        Dim dir As Double
        Dim oz As Double
        Dim str As String
        Dim set_angle_rad As Double
        Dim slope As Double
        Dim yint As Double
        Dim shift As Double
        Dim td As Double

        Dim minx As Double = 10000000000
        Dim miny As Double = 10000000000
        Dim maxx As Double = -1000000000000000
        Dim maxy As Double = -1000000000000000

        For ctr = 0 To UBound(ptary, 2)

            If ptary(0, ctr) < minx Then
                minx = ptary(0, ctr)
            End If

            If ptary(0, ctr) > maxx Then
                maxx = ptary(0, ctr)

            End If

            If ptary(1, ctr) < miny Then
                miny = ptary(1, ctr)
            End If

            If ptary(1, ctr) > maxy Then
                maxy = ptary(1, ctr)
            End If

        Next ctr

        ' Same pad extents, side step and taper length as get_new_ptary.
        l = maxx - minx
        w = maxy - miny
        m = (maxx - minx) / 2
        b = (maxy - miny) / 2
        td = (2 * r - w) / 2


        If mode = 0 Then
            set_angle_rad = convert_degrees_to_radians(set_angle)
            oz = Math.Tan(set_angle_rad)
            mag = td / oz
        ElseIf mode = 1 Then
            mag = set_distance
        End If

        ' A negative taper length, which angle mode gives when the pad is wider than the trace, is
        ' clamped to 0 so the bend starts at the pad edge.
        If mag < 0 Then
            mag = 0
        End If

        td = maxx + mag

        ' A pad wider than the trace is cut to the trace width at ±r. Otherwise the pad's own top
        ' and bottom are used. Either way, points 0, 1 and 10 to 12 form the pad section.
        If w > 2 * r Then

            new_ptary(0, 0) = -(m * 0.1)
            new_ptary(1, 0) = r
            new_ptary(2, 0) = 0

            new_ptary(0, 1) = maxx
            new_ptary(1, 1) = r
            new_ptary(2, 1) = 0

            new_ptary(0, 10) = maxx
            new_ptary(1, 10) = -r
            new_ptary(2, 10) = 0

            new_ptary(0, 11) = -(m * 0.1)
            new_ptary(1, 11) = -r
            new_ptary(2, 11) = 0

            new_ptary(0, 12) = -(m * 0.1)
            new_ptary(1, 12) = r
            new_ptary(2, 12) = 0



        Else

            new_ptary(0, 0) = -(m * 0.1)
            new_ptary(1, 0) = maxy
            new_ptary(2, 0) = 0

            new_ptary(0, 1) = maxx
            new_ptary(1, 1) = maxy
            new_ptary(2, 1) = 0

            new_ptary(0, 10) = maxx
            new_ptary(1, 10) = miny
            new_ptary(2, 10) = 0

            new_ptary(0, 11) = -(m * 0.1)
            new_ptary(1, 11) = miny
            new_ptary(2, 11) = 0

            new_ptary(0, 12) = -(m * 0.1)
            new_ptary(1, 12) = maxy
            new_ptary(2, 12) = 0

        End If


        ' Point 2 is the end of the taper on the top edge, where the bend begins.
        new_ptary(0, 2) = td
        new_ptary(1, 2) = r
        new_ptary(2, 2) = 0

        ' A right bend turns about a centre below the axis at (td, -bend_radius). The top edge is
        ' the outer side there, so the first arc has radius bend_radius + r: with a radius of 10
        ' and half width 2.5, 12.5 out and 7.5 in.
        If bend_direction = "r" Then

            new_ptary(0, 3) = td
            new_ptary(1, 3) = -bend_radius
            new_ptary(2, 3) = bend_radius + r

            'get point 4
            Dim x_new As Double
            Dim y_new As Double
            x_new = 0
            ' Each leg corner is set out relative to the bend centre, first at distance R ± r on
            ' the y axis and then extension along x. Rotating by the bend and shifting by the
            ' centre swings it to the end of the bend.
            y_new = bend_radius + r

            Dim rotated() As Double
            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 4) = x_new
            new_ptary(1, 4) = y_new
            new_ptary(2, 4) = 0

            'get point 5 [extension, bend_radius + r, 0]

            x_new = extension
            ' Point 5 is the far outer corner of the leg: the same rotation applied to a point
            ' extension along.
            y_new = bend_radius + r

            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 5) = x_new
            new_ptary(1, 5) = y_new
            new_ptary(2, 5) = 0

            'get point 6 [extension, bend_radius - r, 0]

            x_new = extension
            y_new = bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 6) = x_new
            new_ptary(1, 6) = y_new
            new_ptary(2, 6) = 0


            'get point 7 [0, bend_radius - r, 0]

            x_new = 0
            y_new = bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 7) = x_new
            new_ptary(1, 7) = y_new
            new_ptary(2, 7) = 0

            ' The return arc uses the same centre, and the inner radius is negated because the
            ' outline passes it in the opposite sense.
            new_ptary(0, 8) = td
            new_ptary(1, 8) = -bend_radius
            new_ptary(2, 8) = (bend_radius - r) * -1

        Else
            ' A left bend mirrors the right one: the centre is at (td, bend_radius), the top edge
            ' is the inner side, and the rotation is +bend_angle.
            new_ptary(0, 3) = td
            new_ptary(1, 3) = bend_radius
            new_ptary(2, 3) = (bend_radius - r) * -1

            'get point 4
            Dim x_new As Double
            Dim y_new As Double
            x_new = 0
            y_new = -bend_radius + r

            Dim rotated() As Double
            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 4) = x_new
            new_ptary(1, 4) = y_new
            new_ptary(2, 4) = 0

            'get point 5 [extension, -bend_radius + r, 0]

            x_new = extension
            y_new = -bend_radius + r

            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 5) = x_new
            new_ptary(1, 5) = y_new
            new_ptary(2, 5) = 0

            'get point 6 [extension, -bend_radius - r, 0]

            x_new = extension
            y_new = -bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 6) = x_new
            new_ptary(1, 6) = y_new
            new_ptary(2, 6) = 0


            'get point 7 [0, -bend_radius - r, 0]

            x_new = 0
            y_new = -bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 7) = x_new
            new_ptary(1, 7) = y_new
            new_ptary(2, 7) = 0

            new_ptary(0, 8) = td
            new_ptary(1, 8) = bend_radius
            new_ptary(2, 8) = bend_radius + r

        End If

        ' Point 9 closes the bend back at the taper end on the bottom edge, before the pad section
        ' resumes.
        new_ptary(0, 9) = td
        new_ptary(1, 9) = -r
        new_ptary(2, 9) = 0

        Return new_ptary

    End Function
    ''' <summary>
    ''' The same 13-point bend outline as get_new_ptary_with_bend, plus one arc point that rounds
    ''' the end of the leg, giving 14 points.
    ''' </summary>
    Public Function get_new_ptary_with_bend_with_end_cap(ByVal ptary As Object, ByVal r As Double)

        Dim new_ptary(2, 13) As Object

        'trim line needs point array method for directionality

        Dim l As Double
        Dim w As Double
        Dim m As Double
        Dim b As Double
        Dim mag As Double
        Dim dir As Double
        Dim oz As Double
        Dim str As String
        Dim set_angle_rad As Double
        Dim slope As Double
        Dim yint As Double
        Dim shift As Double
        Dim td As Double

        Dim minx As Double = 10000000000
        Dim miny As Double = 10000000000
        Dim maxx As Double = -1000000000000000
        Dim maxy As Double = -1000000000000000

        For ctr = 0 To UBound(ptary, 2)

            If ptary(0, ctr) < minx Then
                minx = ptary(0, ctr)
            End If

            If ptary(0, ctr) > maxx Then
                maxx = ptary(0, ctr)

            End If

            If ptary(1, ctr) < miny Then
                miny = ptary(1, ctr)
            End If

            If ptary(1, ctr) > maxy Then
                maxy = ptary(1, ctr)
            End If

        Next ctr

        ' Both debug prints report the pad's length along the axis, labelled as a width.
        Debug.Print("width is " & maxx - minx)

        ' A bend radius this small stops here and is logged. proceed is set False so the caller
        ' draws nothing, and the input array comes back unchanged.
        If bend_radius <= r Then
            Debug.Print("The bend radius must be greater than half of the trace width. ")
            proceed = False
            Return ptary
        End If

        ' The rest of the setup is the same as get_new_ptary_with_bend, including the clamp of the
        ' taper length at zero.
        l = maxx - minx
        Debug.Print("w is " & l)
        w = maxy - miny
        m = (maxx - minx) / 2
        b = (maxy - miny) / 2
        td = (2 * r - w) / 2


        If mode = 0 Then
            set_angle_rad = convert_degrees_to_radians(set_angle)
            oz = Math.Tan(set_angle_rad)
            mag = td / oz
        ElseIf mode = 1 Then
            mag = set_distance
        End If

        If mag < 0 Then
            mag = 0
        End If

        td = maxx + mag

        If w > 2 * r Then

            new_ptary(0, 0) = -(m * 0.1)
            new_ptary(1, 0) = r
            new_ptary(2, 0) = 0

            new_ptary(0, 1) = maxx
            new_ptary(1, 1) = r
            new_ptary(2, 1) = 0

            new_ptary(0, 11) = maxx
            new_ptary(1, 11) = -r
            new_ptary(2, 11) = 0

            new_ptary(0, 12) = -(m * 0.1)
            new_ptary(1, 12) = -r
            new_ptary(2, 12) = 0

            new_ptary(0, 13) = -(m * 0.1)
            new_ptary(1, 13) = r
            new_ptary(2, 13) = 0



        Else

            new_ptary(0, 0) = -(m * 0.1)
            new_ptary(1, 0) = maxy
            new_ptary(2, 0) = 0

            new_ptary(0, 1) = maxx
            new_ptary(1, 1) = maxy
            new_ptary(2, 1) = 0

            new_ptary(0, 11) = maxx
            new_ptary(1, 11) = miny
            new_ptary(2, 11) = 0

            new_ptary(0, 12) = -(m * 0.1)
            new_ptary(1, 12) = miny
            new_ptary(2, 12) = 0

            new_ptary(0, 13) = -(m * 0.1)
            new_ptary(1, 13) = maxy
            new_ptary(2, 13) = 0

        End If


        new_ptary(0, 2) = td
        new_ptary(1, 2) = r
        new_ptary(2, 2) = 0

        If bend_direction = "r" Then

            ' The right bend uses the same centre and outer radius as get_new_ptary_with_bend;
            ' only the leg end differs.
            new_ptary(0, 3) = td
            new_ptary(1, 3) = -bend_radius
            new_ptary(2, 3) = bend_radius + r

            'get point 4
            Dim x_new As Double
            Dim y_new As Double
            x_new = 0
            y_new = bend_radius + r

            Dim rotated() As Double
            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 4) = x_new
            new_ptary(1, 4) = y_new
            new_ptary(2, 4) = 0

            'get point 5 [extension, bend_radius + r, 0]

            Dim x_5 As Double = extension
            Dim y_5 As Double = bend_radius + r

            rotated = get_rotated_coordinate(x_5, y_5, 360 - bend_angle)
            x_5 = rotated(0)
            y_5 = rotated(1)

            x_5 += td
            y_5 -= bend_radius
            new_ptary(0, 5) = x_5
            new_ptary(1, 5) = y_5
            new_ptary(2, 5) = 0

            'get point 6 [extension, bend_radius - r, 0]
            Dim x_6 As Double = extension
            Dim y_6 As Double = bend_radius - r

            rotated = get_rotated_coordinate(x_6, y_6, 360 - bend_angle)
            x_6 = rotated(0)
            y_6 = rotated(1)

            x_6 += td
            y_6 -= bend_radius

            ' The cap centre is halfway between the two far leg corners, with radius r (half the
            ' trace width), so the arc spans the leg end as a semicircle.
            Dim x_end_cap As Double = (x_5 + x_6) / 2
            Dim y_end_cap As Double = (y_5 + y_6) / 2
            Dim r_end_cap As Double = r

            ' Point 6 is the cap centre inserted between the far corners, which shifts the later
            ' points up by one compared with the plain bend.
            new_ptary(0, 6) = x_end_cap
            new_ptary(1, 6) = y_end_cap
            new_ptary(2, 6) = r_end_cap

            new_ptary(0, 7) = x_6
            new_ptary(1, 7) = y_6
            new_ptary(2, 7) = 0

            'get point 7 [0, bend_radius - r, 0]

            x_new = 0
            y_new = bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)

            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 8) = x_new
            new_ptary(1, 8) = y_new
            new_ptary(2, 8) = 0

            ' The inner return arc is negated here as well; the indices are one higher than in the
            ' plain builder.
            new_ptary(0, 9) = td
            new_ptary(1, 9) = -bend_radius
            new_ptary(2, 9) = (bend_radius - r) * -1

        Else
            new_ptary(0, 3) = td
            new_ptary(1, 3) = bend_radius
            new_ptary(2, 3) = (bend_radius - r) * -1

            'get point 4
            Dim x_new As Double
            Dim y_new As Double
            x_new = 0
            y_new = -bend_radius + r

            Dim rotated() As Double
            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 4) = x_new
            new_ptary(1, 4) = y_new
            new_ptary(2, 4) = 0

            'get point 5 [extension, -bend_radius + r, 0]

            Dim x_5 As Double = extension
            Dim y_5 As Double = -bend_radius + r

            rotated = get_rotated_coordinate(x_5, y_5, bend_angle)
            x_5 = rotated(0)
            y_5 = rotated(1)

            x_5 += td
            y_5 += bend_radius
            new_ptary(0, 5) = x_5
            new_ptary(1, 5) = y_5
            new_ptary(2, 5) = 0

            'get point 6 [extension, -bend_radius - r, 0]
            Dim x_6 As Double = extension
            Dim y_6 As Double = -bend_radius - r

            rotated = get_rotated_coordinate(x_6, y_6, bend_angle)
            x_6 = rotated(0)
            y_6 = rotated(1)

            x_6 += td
            y_6 += bend_radius

            Dim x_end_cap As Double = (x_5 + x_6) / 2
            Dim y_end_cap As Double = (y_5 + y_6) / 2
            Dim r_end_cap As Double = r

            new_ptary(0, 6) = x_end_cap
            new_ptary(1, 6) = y_end_cap
            new_ptary(2, 6) = r_end_cap

            new_ptary(0, 7) = x_6
            new_ptary(1, 7) = y_6
            new_ptary(2, 7) = 0

            'get point 7 [0, -bend_radius - r, 0]

            x_new = 0
            y_new = -bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)

            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 8) = x_new
            new_ptary(1, 8) = y_new
            new_ptary(2, 8) = 0

            new_ptary(0, 9) = td
            new_ptary(1, 9) = bend_radius
            new_ptary(2, 9) = bend_radius + r

        End If

        ' The bottom edge at the taper end follows the bend, then the pad section from index 11.
        new_ptary(0, 10) = td
        new_ptary(1, 10) = -r
        new_ptary(2, 10) = 0

        ' The point list is printed only to the debug output.
        Debug.Print(vbNewLine & vbNewLine & "ptary: ")

        'debug the point array
        For ctr = 0 To UBound(new_ptary, 2)
            Debug.Print(ctr & ": " & new_ptary(0, ctr) & vbTab & new_ptary(1, ctr) & vbTab & new_ptary(2, ctr))
        Next


        Return new_ptary

    End Function
    ''' <summary>
    ''' The same bend outline with a straight run of length base_extension between the taper end and
    ''' the bend, 15 points in all. get_90_degree_ptary is the only solver that sets base_extension
    ''' above zero.
    ''' </summary>
    Public Function get_new_ptary_with_bend_with_base_extension(ByVal ptary As Object, ByVal r As Double, ByVal cursor_y As Double)

        Dim new_ptary(2, 14) As Object

        'trim line needs point array method for directionality

        Dim l As Double
        Dim w As Double
        Dim m As Double
        Dim b As Double
        Dim mag As Double
        Dim dir As Double
        Dim oz As Double
        Dim str As String
        Dim set_angle_rad As Double
        Dim slope As Double
        Dim yint As Double
        Dim shift As Double
        Dim td As Double

        Dim minx As Double = 10000000000
        Dim miny As Double = 10000000000
        Dim maxx As Double = -1000000000000000
        Dim maxy As Double = -1000000000000000

        For ctr = 0 To UBound(ptary, 2)

            If ptary(0, ctr) < minx Then
                minx = ptary(0, ctr)
            End If

            If ptary(0, ctr) > maxx Then
                maxx = ptary(0, ctr)

            End If

            If ptary(1, ctr) < miny Then
                miny = ptary(1, ctr)
            End If

            If ptary(1, ctr) > maxy Then
                maxy = ptary(1, ctr)
            End If

        Next ctr

        If bend_radius <= r / 2 Then


        End If

        l = maxx - minx
        w = maxy - miny
        m = (maxx - minx) / 2
        b = (maxy - miny) / 2
        ' The pad section, taper and clamp are the same as in the other bend builders.
        td = (2 * r - w) / 2


        If mode = 0 Then
            set_angle_rad = convert_degrees_to_radians(set_angle)
            oz = Math.Tan(set_angle_rad)
            mag = td / oz
        ElseIf mode = 1 Then
            mag = set_distance
        End If

        If mag < 0 Then
            mag = 0
        End If

        td = maxx + mag

        If w > 2 * r Then

            new_ptary(0, 0) = -(m * 0.1)
            new_ptary(1, 0) = r
            new_ptary(2, 0) = 0

            new_ptary(0, 1) = maxx
            new_ptary(1, 1) = r
            new_ptary(2, 1) = 0

            new_ptary(0, 12) = maxx
            new_ptary(1, 12) = -r
            new_ptary(2, 12) = 0

            new_ptary(0, 13) = -(m * 0.1)
            new_ptary(1, 13) = -r
            new_ptary(2, 13) = 0

            new_ptary(0, 14) = -(m * 0.1)
            new_ptary(1, 14) = r
            new_ptary(2, 14) = 0



        Else

            new_ptary(0, 0) = -(m * 0.1)
            new_ptary(1, 0) = maxy
            new_ptary(2, 0) = 0

            new_ptary(0, 1) = maxx
            new_ptary(1, 1) = maxy
            new_ptary(2, 1) = 0

            new_ptary(0, 12) = maxx
            new_ptary(1, 12) = miny
            new_ptary(2, 12) = 0

            new_ptary(0, 13) = -(m * 0.1)
            new_ptary(1, 13) = miny
            new_ptary(2, 13) = 0

            new_ptary(0, 14) = -(m * 0.1)
            new_ptary(1, 14) = maxy
            new_ptary(2, 14) = 0

        End If


        ' Point 2 is where the taper reaches full width.
        new_ptary(0, 2) = td
        new_ptary(1, 2) = r
        new_ptary(2, 2) = 0

        ' td is moved forward by base_extension so that the bend centre and every leg point are
        ' placed after the straight run.
        td += base_extension

        ' Point 3 ends the straight run on the top edge.
        new_ptary(0, 3) = td
        new_ptary(1, 3) = r
        new_ptary(2, 3) = 0
        'base_extension

        If bend_direction = "r" Then

            ' From here the right bend repeats get_new_ptary_with_bend, based on the moved td and
            ' with indices one higher.
            new_ptary(0, 4) = td
            new_ptary(1, 4) = -bend_radius
            new_ptary(2, 4) = bend_radius + r

            'get point 4
            Dim x_new As Double
            Dim y_new As Double
            x_new = 0
            y_new = bend_radius + r

            Dim rotated() As Double
            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 5) = x_new
            new_ptary(1, 5) = y_new
            new_ptary(2, 5) = 0

            'get point 5 [extension, bend_radius + r, 0]

            x_new = extension
            y_new = bend_radius + r

            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 6) = x_new
            new_ptary(1, 6) = y_new
            new_ptary(2, 6) = 0

            'get point 6 [extension, bend_radius - r, 0]

            x_new = extension
            y_new = bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 7) = x_new
            new_ptary(1, 7) = y_new
            new_ptary(2, 7) = 0


            'get point 7 [0, bend_radius - r, 0]

            x_new = 0
            y_new = bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, 360 - bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new -= bend_radius

            new_ptary(0, 8) = x_new
            new_ptary(1, 8) = y_new
            new_ptary(2, 8) = 0

            new_ptary(0, 9) = td
            new_ptary(1, 9) = -bend_radius
            new_ptary(2, 9) = (bend_radius - r) * -1

        Else
            new_ptary(0, 4) = td
            new_ptary(1, 4) = bend_radius
            new_ptary(2, 4) = (bend_radius - r) * -1

            'get point 4
            Dim x_new As Double
            Dim y_new As Double
            x_new = 0
            y_new = -bend_radius + r

            Dim rotated() As Double
            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 5) = x_new
            new_ptary(1, 5) = y_new
            new_ptary(2, 5) = 0

            'get point 5 [extension, -bend_radius + r, 0]

            x_new = extension
            y_new = -bend_radius + r

            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 6) = x_new
            new_ptary(1, 6) = y_new
            new_ptary(2, 6) = 0

            'get point 6 [extension, -bend_radius - r, 0]

            x_new = extension
            y_new = -bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 7) = x_new
            new_ptary(1, 7) = y_new
            new_ptary(2, 7) = 0


            'get point 7 [0, -bend_radius - r, 0]

            x_new = 0
            y_new = -bend_radius - r

            rotated = get_rotated_coordinate(x_new, y_new, bend_angle)
            x_new = rotated(0)
            y_new = rotated(1)

            x_new += td
            y_new += bend_radius

            new_ptary(0, 8) = x_new
            new_ptary(1, 8) = y_new
            new_ptary(2, 8) = 0

            new_ptary(0, 9) = td
            new_ptary(1, 9) = bend_radius
            new_ptary(2, 9) = bend_radius + r

        End If

        ' The bottom edge after the bend starts at the moved td.
        new_ptary(0, 10) = td
        new_ptary(1, 10) = -r
        new_ptary(2, 10) = 0

        ' Stepping td back by base_extension closes the straight run on the bottom edge at the
        ' taper end.
        td -= base_extension
        new_ptary(0, 11) = td
        new_ptary(1, 11) = -r
        new_ptary(2, 11) = 0

        Return new_ptary

    End Function
    ''' <summary>
    ''' side_exit_dir is 0 for left and 1 for right, the same codes apply_setting writes. The choice
    ''' is saved at once.
    ''' </summary>
    Public Sub set_side_exit_dir()

        If rb_side_exit_left.Checked = True Then
            side_exit_dir = 0
        Else
            side_exit_dir = 1
        End If

        apply_setting()

    End Sub
    ''' <summary>
    ''' Runs through Invoke on the form's thread. Setting the text fires txt_bend_radius_TextChanged
    ''' and so apply_setting; DoEvents lets the box repaint before the command continues.
    ''' </summary>
    Public Sub set_bend_radius(ByVal str As String)
        txt_bend_radius.Text = str
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Public Sub set_extension(ByVal str As String)
        txt_extension.Text = str
        System.Windows.Forms.Application.DoEvents()

    End Sub
    Public Sub set_base_extension(ByVal str As String)
        txt_base_extension.Text = str
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Copies the checkbox into end_cap, which the intermediate builders and
    ''' draw_plane_shape_motiongraphics_on_pin read, and saves the configuration.
    ''' </summary>
    Public Sub evaluate_end_cap()

        If Me.chk_add_end_cap.Checked = True Then
            end_cap = True
        Else
            end_cap = False

        End If

        apply_setting()

    End Sub
    ''' <summary>
    ''' Switching mode fires this handler and the other button's handler, so evaluate_radio_buttons
    ''' runs twice with the same result.
    ''' </summary>
    Public Sub Rb_set_angle_mode_0CheckedChanged(sender As Object, e As EventArgs) Handles rb_set_angle_mode_0.CheckedChanged

        evaluate_radio_buttons()

    End Sub
    Public Sub Rb_set_distance_mode_1CheckedChanged(sender As Object, e As EventArgs) Handles rb_set_distance_mode_1.CheckedChanged

        evaluate_radio_buttons()

    End Sub
    ''' <summary>
    ''' Saves the current settings on request, with the same checks as the automatic saves.
    ''' </summary>
    Public Sub Cmd_apply_settingClick(sender As Object, e As EventArgs) Handles cmd_apply_setting.Click

        apply_setting()

    End Sub
    ''' <summary>
    ''' Enabling the bend group and add_bend together keeps the draw step and the saved file
    ''' consistent with the checkbox.
    ''' </summary>
    Public Sub Chk_add_bendCheckedChanged(sender As Object, e As EventArgs) Handles chk_add_bend.CheckedChanged
        If chk_add_bend.Checked = True Then
            grp_add_bend.Enabled = True
            add_bend = True
        Else
            grp_add_bend.Enabled = False
            add_bend = False
        End If

        apply_setting()
    End Sub
    ''' <summary>
    ''' Like the mode buttons, both bend buttons fire on a switch, so the setting is saved twice.
    ''' </summary>
    Public Sub Rb_leftCheckedChanged(sender As Object, e As EventArgs) Handles rb_left.CheckedChanged

        evluate_bend_radio_buttons()

    End Sub
    Public Sub Rb_rightCheckedChanged(sender As Object, e As EventArgs) Handles rb_right.CheckedChanged

        evluate_bend_radio_buttons()

    End Sub
    ''' <summary>
    ''' Only the controls are enabled here. The width_override flag that the drawing code tests is
    ''' set by get_parameters from the saved file.
    ''' </summary>
    Public Sub Chk_width_overrideCheckedChanged(sender As Object, e As EventArgs) Handles chk_width_override.CheckedChanged
        If chk_width_override.Checked = True Then
            lbl_width_override.Enabled = True
            txt_width_override.Enabled = True
        Else
            lbl_width_override.Enabled = False
            txt_width_override.Enabled = False
        End If
        apply_setting()
    End Sub
    ''' <summary>
    ''' side_exit decides whether apply_setting writes a Side Exit line.
    ''' </summary>
    Private Sub chk_side_exit_CheckedChanged(sender As Object, e As EventArgs) Handles chk_side_exit.CheckedChanged
        If chk_side_exit.Checked = True Then
            grp_side_exit.Enabled = True
            side_exit = True
        Else
            grp_side_exit.Enabled = False
            side_exit = False
        End If

        apply_setting()

    End Sub
    ''' <summary>
    ''' Either side-exit button change re-reads both buttons and saves.
    ''' </summary>
    Private Sub rb_side_exit_left_CheckedChanged(sender As Object, e As EventArgs) Handles rb_side_exit_left.CheckedChanged
        set_side_exit_dir()
    End Sub
    Private Sub rb_side_exit_right_CheckedChanged(sender As Object, e As EventArgs) Handles rb_side_exit_right.CheckedChanged
        set_side_exit_dir()
    End Sub
    ''' <summary>
    ''' Each keystroke saves the file; a value that is not numeric is cleared by apply_setting.
    ''' </summary>
    Private Sub txt_set_angle_TextChanged(sender As Object, e As EventArgs) Handles txt_set_angle.TextChanged
        apply_setting()
    End Sub
    Private Sub txt_set_distance_TextChanged(sender As Object, e As EventArgs) Handles txt_set_distance.TextChanged
        apply_setting()

    End Sub
    ''' <summary>
    ''' A lone "." is what a user types first for a value like .4. IsNumeric rejects it, and
    ''' apply_setting would clear the box, so the handler waits for the next character.
    ''' </summary>
    Private Sub txt_extension_TextChanged(sender As Object, e As EventArgs) Handles txt_extension.TextChanged
        ' Only the exact text "." is skipped; every other text goes through apply_setting's
        ' checks.
        If txt_extension.Text = "." Then
            Exit Sub
        End If

        apply_setting()
    End Sub
    Private Sub txt_bend_angle_TextChanged(sender As Object, e As EventArgs) Handles txt_bend_angle.TextChanged
        apply_setting()
    End Sub
    ''' <summary>
    ''' Same reason as the extension box: a lone decimal point would be cleared before the number is
    ''' finished. This handler also runs when the second click writes a solved radius into the box.
    ''' </summary>
    Private Sub txt_bend_radius_TextChanged(sender As Object, e As EventArgs) Handles txt_bend_radius.TextChanged
        If txt_bend_radius.Text = "." Then
            Exit Sub
        End If

        If txt_bend_radius.Text = "." Then
            Exit Sub
        End If

        apply_setting()
    End Sub
    ''' <summary>
    ''' An empty box or a lone point is ignored. Text that is not numeric restores the last good
    ''' width and clears the box, while a number updates both trace_width and trace_width_old before
    ''' saving.
    ''' </summary>
    Private Sub txt_width_override_TextChanged(sender As Object, e As EventArgs) Handles txt_width_override.TextChanged

        If txt_width_override.Text = "" Then
            Exit Sub
        End If

        If txt_width_override.Text = "." Then
            Exit Sub
        End If

        ' trace_width_old always holds the last numeric width typed, so bad input falls back to it
        ' rather than to zero.
        If IsNumeric(txt_width_override.Text) = False Then
            trace_width = trace_width_old
            txt_width_override.Text = ""
        Else
            trace_width = CDbl(txt_width_override.Text)
            trace_width_old = trace_width
        End If

        apply_setting()
    End Sub
    Private Sub Cmd_compute_radius_Click(sender As Object, e As EventArgs) Handles cmd_compute_radius.Click

        compute_radius()

    End Sub
    Private Sub Txt_base_extension_TextChanged(sender As Object, e As EventArgs) Handles txt_base_extension.TextChanged

    End Sub
    ''' <summary>
    ''' draw_shape controls whether the second left click or the end of the command commits the
    ''' outline as a conductive area.
    ''' </summary>
    Private Sub Chk_draw_on_2nd_click_CheckedChanged(sender As Object, e As EventArgs) Handles chk_draw_on_2nd_click.CheckedChanged

        If chk_draw_on_2nd_click.Checked = True Then
            draw_shape = True
        Else
            draw_shape = False
        End If

    End Sub
    Private Sub Rb_end_condition_square_CheckedChanged(sender As Object, e As EventArgs)

        evaluate_end_cap()

    End Sub
    Private Sub cmd_test_Click(sender As Object, e As EventArgs) Handles cmd_test.Click

        Dim the_id As Integer

        Dim pin As Pin

        Dim pins As Pins

    End Sub
    ''' <summary>
    ''' The end-cap choice is saved at once and is used from the next drawn frame.
    ''' </summary>
    Private Sub chk_add_end_cap_CheckedChanged(sender As Object, e As EventArgs) Handles chk_add_end_cap.CheckedChanged
        evaluate_end_cap()
    End Sub
    ''' <summary>
    ''' Closing the form runs FormClosing, which releases the automation references.
    ''' </summary>
    Private Sub cmd_exit_Click(sender As Object, e As EventArgs) Handles cmd_exit.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The mask engine, document and application references are released so the form holds no
    ''' automation objects after it closes.
    ''' </summary>
    Private Sub Main_Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        mskeng = Nothing
        doc = Nothing
        app = Nothing
    End Sub
    ''' <summary>
    ''' TopMost keeps the form above other windows, including the layout window, while the box is
    ''' checked.
    ''' </summary>
    Private Sub chk_keep_on_top_CheckedChanged(sender As Object, e As EventArgs) Handles chk_keep_on_top.CheckedChanged
        If chk_keep_on_top.Checked = True Then
            Me.TopMost = True
        Else
            Me.TopMost = False
        End If
    End Sub
End Class
End Namespace
