' Prepares the reference-designator placement form and starts assembly placement.
' setup_initial_values reads a support config file in two passes: first it fills the assembly and
' silk font lists from marked blocks, then it applies item~value settings to both the form text
' boxes and module fields. get_license and check_date each show a message and return False on
' failure, so a caller can stop before placement. place_assy_refdes_starter reads those text boxes
' back into the fields, switches the document to mils after saving its unit in current_unit, and
' hands the work to place_assy_refdes on a background thread. Setup must therefore run before
' placement, because placement parses text boxes that setup fills.
Imports MGCPCB
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Cryptography
Imports System.Globalization
Imports Licensing
Namespace place_designators
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only after the whole file is applied. It returns False, after a message box,
    ''' when the file is missing, when any non-font value is not numeric, or when a selected font is
    ''' absent from its list. Fonts are collected in a full first pass, so a font selection line may
    ''' come before or after its font block.
    ''' </summary>
    Public Function setup_initial_values() As Boolean
        Dim all_data As New ArrayList()
        Dim startup_path As String
        Dim in_path As String
        Dim line As Integer
        Dim entries() As String
        Dim item As String
        Dim value As String
        Dim test_single As Double
        Dim message As String
        Dim result As DialogResult

        startup_path = System.Windows.Forms.Application.StartupPath & "\support_files\"

        in_path = startup_path & "config.txt"

        If Not File.Exists(in_path) Then
            message = "The startup.txt file normally found at: "
            message = message & in_path
            result = MessageBox.Show(Me, message, title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' read_file yields the file's lines, which are then indexed by position.
        all_data = read_file(in_path)
        For line = 0 To all_data.Count - 1

            ' get the assy fonts
            If InStr(all_data.Item(line), "========ASSY FONTS========") > 0 Then
                ' The inner loop advances the same counter the For loop uses, so after a block the
                ' outer loop resumes past the block's end marker. That end marker has to be
                ' present for the loop to stop inside the list.
                line += 1
                Do Until InStr(all_data.Item(line), "========END OF ASSY FONTS========") > 0
                    ' Empty and single-space lines are skipped, and Contains drops repeated font
                    ' names, so each font appears once.
                    If all_data(line) <> "" And all_data(line) <> " " Then
                        If Not lst_assy_fonts.Items.Contains(all_data(line)) Then
                            Dim temp As Integer = lst_assy_fonts.Items.Add(all_data(line))
                        End If
                    End If
                    line += 1
                Loop
            End If
            lst_assy_fonts.Sorted = True

            ' get the silk fonts
            If InStr(all_data.Item(line), "========SILK FONTS========") > 0 Then
                line += 1
                Do Until InStr(all_data.Item(line), "========END OF SILK FONTS========") > 0
                    If all_data(line) <> "" And all_data(line) <> " " Then
                        If Not lst_silk_fonts.Items.Contains(all_data(line)) Then
                            Dim temp As Integer = lst_silk_fonts.Items.Add(all_data(line))
                        End If
                    End If
                    line += 1
                Loop
            End If
            lst_silk_fonts.Sorted = True
        Next

        For line = 0 To all_data.Count - 1

            ' Only lines containing ~ are settings: text before the first ~ is the item name and
            ' text after it, up to any next ~, is the value.
            If InStr(all_data.Item(line), "~") > 0 Then
                entries = Split(all_data.Item(line), "~")
                item = entries(0)
                value = entries(1)
                If item <> "assy_fonts" And item <> "silk_fonts" Then
                    Try

                        ' Assigning the string to a Double works as a numeric check. Every item
                        ' except the two font items must parse, including names this method never
                        ' uses, and one bad value aborts the entire setup.
                        test_single = value
                    Catch ex As Exception
                        message = "Attempting to pull out parameter settings from the file at: "
                        message = message & item & " which should be"
                        message = message & " a number: " & value & " but is not.  Thus you need to check the file to ensure that it is correct." & vbCrLf & vbCrLf
                        message = message & "You may need to rerun the installer as you may have modified the original config.txt file."
                        message = message & vbCrLf & vbCrLf
                        message = message & startup_path
                        result = MessageBox.Show(Me, message, title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End Try
                End If

                ' The value must match an entry gathered in the first pass; setting Text then
                ' selects that entry in the list.
                If item = "assy_fonts" Then
                    If lst_assy_fonts.Items.Contains(value) Then
                        lst_assy_fonts.Text = value
                    Else
                        message = value & " font not found.  You need to correct this by looking at the config.txt file in the support_files folder and adding a line with the desired font.  If you are working with PADS then you need to add font data to the g0000.fnt file located in your \sys directory and re-run the program so that the font will be available.  For Allegro make sure that you have run the readfont command so that the font is available or edit the fonts.y60 file in your installation but you really should "
                        message = message & "run readfonts and the program will pick up the new fonts."
                        message = message & vbCrLf & vbCrLf
                        message = message & startup_path
                        result = MessageBox.Show(Me, message, title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                End If
                If item = "silk_fonts" Then
                    If lst_silk_fonts.Items.Contains(value) Then
                        lst_silk_fonts.Text = value
                    Else
                        message = value & " font not found.  You need to correct this by looking at the config.txt file in the support_files folder and adding a line with the desired font.  If you are working with PADS then you need to add font data to the g0000.fnt file located in your \sys directory and re-run the program so that the font will be available.  For Allegro make sure that you have run the readfont command so that the font is available or edit the fonts.y60 file in your installation but you really should "
                        message = message & "run readfonts and the program will pick up the new fonts."
                        message = message & vbCrLf & vbCrLf
                        message = message & startup_path
                        result = MessageBox.Show(Me, message, title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                End If

                If item = "silklfactor" Then
                    txt_silklfactor.Text = value
                    silklfactor = value
                End If
                If item = "silkplace_l_factor" Then
                    txt_silkplace_l_factor.Text = value
                    silkplace_l_factor = value
                End If
                If item = "silkplace_h_factor" Then
                    txt_silkplace_h_factor.Text = value
                    silkplace_h_factor = value
                End If
                If item = "silk_refdes_ht_start" Then
                    txt_silk_refdes_ht_start.Text = value
                    ' CDbl followed by CInt rounds to the nearest integer, with halves going to
                    ' even: "12.5" gives 12 and "13.5" gives 14.
                    silk_refdes_ht_start = CInt(CDbl(value))
                End If
                If item = "min_silk_refdes_ht" Then
                    MinSilkRefdesHeightBox.Text = value
                    min_silk_refdes_ht = CInt(CDbl(value))
                End If

                If item = "stroke_factor" Then
                    txt_stroke_factor.Text = value
                    ' The text as loaded is kept in old_stroke_factor as well as in the text box.
                    old_stroke_factor = txt_stroke_factor.Text
                    stroke_factor = value
                End If


                If item = "assylfactor" Then
                    txt_assylfactor.Text = value
                    assylfactor = value
                End If
                If item = "assyplace_l_factor" Then
                    txt_assyplace_l_factor.Text = value
                    assyplace_l_factor = value
                End If
                If item = "assyplace_h_factor" Then
                    txt_assyplace_h_factor.Text = value
                    assyplace_h_factor = value
                End If
                If item = "assy_refdes_ht_start" Then
                    txt_assy_refdes_ht_start.Text = value
                    assy_refdes_ht_start = CInt(CDbl(value))
                End If
                If item = "min_assy_refdes_ht" Then
                    _minRefdesHeightBox.Text = value
                    min_assy_refdes_ht = CInt(CDbl(value))
                End If
                If item = "dist_past_part_edge" Then
                    DistPastPartEdgeBox.Text = value
                    dist_past_part_edge = CInt(CDbl(value))
                End If

                If item = "max_cross_dist" Then
                    MaxCrossDistBox.Text = value
                    max_cross_dist = CInt(CDbl(value))
                End If

                If item = "aspect_ratio" Then
                    txt_aspect_ratio.Text = value
                    aspect_ratio = value
                    old_aspect_ratio = value
                End If

            End If

        Next
        ' A stroke_factor that is missing from the file or read as 0 falls back to 0.16, and the
        ' text box and old value are updated to match.
        If stroke_factor = 0 Then
            stroke_factor = 0.16
            txt_stroke_factor.Text = "0.16"
            old_stroke_factor = txt_stroke_factor.Text
        End If

        ' Both hide-block-name boxes start unchecked on every setup, whatever the file contains.
        chk_assy_hide_managed_block_names.Checked = False
        chk_silk_hide_managed_block_names.Checked = False
        Return True
    End Function
    ''' <summary>
    ''' Looks for the license in a text file named after title_string under the user's local
    ''' application data folder, in the company_name subfolder. An ActivationRecord is built from
    ''' that license and high_text. It passes only if the record's Name equals the lowercase hex
    ''' SHA-512 of the current user name, Status is None, and feature 1 is enabled.
    ''' </summary>
    Public Function get_license() As Boolean
        Dim high_text As String = "2019-05-06  08:03"
        Dim entries() As String
        Dim shaM As New System.Security.Cryptography.SHA512CryptoServiceProvider
        Dim license As String
        Dim all_data As New ArrayList
        Dim original_license As String
        Dim test_name As String
        Dim snt_name As String
        Dim results As MsgBoxResult
        Dim app_data_path As String
        Dim local_in_file As String
        Dim hash As Byte()
        Dim line As Integer

        Dim o As ActivationRecord

        original_license = ""
        app_data_path = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & company_name

        If Directory.Exists(app_data_path) Then
            local_in_file = app_data_path & "\" & title_string & ".txt"
            If File.Exists(local_in_file) Then
                all_data = read_file(local_in_file)
                For line = 0 To all_data.Count - 1
                    ' Only lines that begin with the marker count. The text after the first ~ is
                    ' taken, and if several lines match, the last one wins.
                    If InStr(all_data(line), "**LICENSED COPY**") = 1 Then
                        entries = Split(all_data(line), "~")
                        original_license = entries(1)
                    End If
                Next
            End If
        End If

        If original_license = "" Then
            results = MsgBox("Failed to find the application data file that contains your license.  Restart the application and supply the license to have things working correctly.")
            Return False
        End If

        o = New ActivationRecord(original_license, high_text)
        If o.Name <> "" Then
            license = o.Name
            snt_name = System.Environment.UserName
            ' The user name is encoded as ASCII, so any non-ASCII character becomes '?' before
            ' hashing. The 64-byte digest becomes 128 hex characters.
            hash = shaM.ComputeHash(System.Text.Encoding.ASCII.GetBytes(snt_name))
            For Each b As Byte In hash
                ' test_name starts as Nothing, which VB string concatenation treats as an empty
                ' string.
                test_name &= b.ToString("x2")
            Next b
            If test_name <> license Then
                MessageBox.Show(Me, "The software does not appear to be licensed.  Please inquire.", title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Else
            MessageBox.Show(Me, "Error purchasing the product", title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Only ExportOptions.None continues. Flag4 and every other status fail, each with its own
        ' message.
        Select Case o.Status
            Case Is = ExportOptions.None
                ' nothing to do
            Case Is = ExportOptions.Flag4
                MessageBox.Show(Me, "License error", title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Case Else
                Dim result As DialogResult = MessageBox.Show(Me, "There is a licensing issue", title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
        End Select


        If o.IsFeatureEnabled(1) = False Then
            MessageBox.Show(Me, "License expired", title_string, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            ' The title shows the user name and the record's Expires value in the general
            ' date/long time format.
            Me.Text = Me.Text & " licensed to: " & snt_name & " with license file dated: " & o.Expires.ToString("G")
            Return True


        End If

    End Function

    ''' <summary>
    ''' Returns False once the server's date is later than the cutoff. Otherwise it shows the whole
    ''' days remaining, which diff.Days truncates, and returns True. A server date exactly equal to
    ''' the cutoff gives comparison 0 and reports 0 days.
    ''' </summary>
    Public Function check_date() As Boolean
        Dim nist As DateTime = GetNistTime()
        Dim diff As TimeSpan
        Dim cutoffNIST As DateTime = DateTime.ParseExact("2023-01-01T07:59", my_format, CultureInfo.InvariantCulture.DateTimeFormat, DateTimeStyles.AssumeUniversal)
        Debug.Print("Cutoff: " & cutoffNIST.ToString("G"))
        Debug.Print("Now: " & nist.ToString)
        Dim comparison As Integer = DateTime.Compare(cutoffNIST, nist)

        ' Is it past the cutoff date?
        diff = cutoffNIST - nist
        Debug.Print(CStr(diff.Days))
        Debug.Print("Comparison: " & CStr(comparison))
        ' DateTime.Compare is negative when the cutoff is earlier than the server date.
        If comparison < 0 Then
            Return False
        End If

        Dim result = MsgBox("You have " & CStr(diff.Days) & " days left.")
        Return True

    End Function
    ''' <summary>
    ''' Performs an HTTP request to the NIST web site and reads its Date response header. Network or
    ''' parse errors are not caught here, so they propagate to the caller. The request and response
    ''' are held as Object, so GetResponse and Headers are bound late, at run time.
    ''' </summary>
    Public Shared Function GetNistTime() As DateTime
        Dim myHttpWebRequest As Object = CType(System.Net.WebRequest.Create("http://www.nist.gov/"), System.Net.HttpWebRequest)
        Dim response As Object = myHttpWebRequest.GetResponse
        Dim todaysDates As String = response.Headers("date")
        Debug.Print(todaysDates)

        Dim dt() As String
        ' The header is split on spaces and tokens 1 to 3, the day, month and year, are kept. The
        ' weekday, time and zone are dropped, so the value is parsed with my_format as a date
        ' only, assumed to be UTC.
        dt = Split(todaysDates, " ")
        todaysDates = dt(1) & " " & dt(2) & " " & dt(3)
        Return DateTime.ParseExact(todaysDates, my_format, CultureInfo.InvariantCulture.DateTimeFormat, DateTimeStyles.AssumeUniversal)
    End Function
    ''' <summary>
    ''' Starts assembly refdes placement. txt_type 1 marks the assembly pass, and 2 would mark silk.
    ''' In single-component mode (one_comp True), the side, layer setup and need-to-fix listbox are
    ''' left as they are. Otherwise side is forced to top and the listbox is cleared. The document
    ''' unit is saved in current_unit before switching to mils, so the worker can restore it.
    ''' </summary>
    Public Sub place_assy_refdes_starter()

        clear_user_layer(assy_refdes_layer)

        current_unit = CadAutomation.ActiveDocument.CurrentUnit

        ' The distances read below are treated as mils from this point on.
        CadAutomation.ActiveDocument.CurrentUnit = EPcbUnit.epcbUnitMils

        Dim pcb_gui As Gui = CadAutomation.CadApplication.Gui

        Dim active_view As View = CadAutomation.ActiveDocument.ActiveView

        Dim display_control As DisplayControl = active_view.DisplayControl

        ' setup the type information 1 for assembly 2 for silk
        txt_type = 1
        If one_comp <> True Then
            ' then set the global variable for all components to TOP.
            side = 1
            setup_layers()
        End If
        ' clear out the list so as not to get duplicates
        need_to_fix.Clear()

        ' fetch the values from the form and put them into the program space.
        assyfont_str = lst_assy_fonts.Text
        ' The values are read again from the form, so any edits made since setup take effect. CInt
        ' throws if a box holds non-numeric text, and that happens before the thread starts.
        assy_refdes_ht_start = CInt(txt_assy_refdes_ht_start.Text)
        min_assy_refdes_ht = CInt(_minRefdesHeightBox.Text)
        max_cross_dist = CInt(MaxCrossDistBox.Text)
        dist_past_part_edge = CInt(DistPastPartEdgeBox.Text)
        If one_comp <> True Then
            ' clear out the needs_to_fix listbox.
            lst_need_to_fix.Items.Clear()
        End If

        status_value = "Placing Assy Refdes"
        ' The status label is updated through Invoke so the change runs on the label's UI thread.
        _statusLabel.Invoke(New set_status_value(AddressOf set_status), status_value)
        Dim myThread2 As New Thread(AddressOf place_assy_refdes)
        ' As a background thread, the placement worker does not keep the process alive when the
        ' form closes.
        myThread2.IsBackground = True
        myThread2.Start()

    End Sub

End Class
End Namespace
