Imports MGCPCB
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text.RegularExpressions
Imports LogicNP.CryptoLicensing

Module Automation_Module
    Public app As MGCPCB.Application
    Public doc As Document
    Public gui As Gui
    Public pcb_running As Boolean
    Public bin_path As String
    Public setup_path As String
    Public datasheet_path As String
    Public proceed As Boolean

    Public prog_id As Integer
    Public mglaunch_path As String
    Public version_set_path As String
    Public local_app_data As String

    Public Sub MGCPCB_Connect()
        get_id_and_mglaunch()

        Dim rcode As Short
        Dim rstring As String
        Dim rpath As String

        Try
            ' The first attempt uses the version-independent ProgID. A licensing result other than
            ' 1 clears doc so the versioned ProgID below is tried.
            app = DirectCast(GetObject(, "MGCPCB.ExpeditionPCBApplication"), MGCPCB.Application)
            doc = app.ActiveDocument

            rcode = licenseDoc(doc)
            If rcode <> 1 Then doc = Nothing
        Catch ex As System.Exception
            'Do nothing
        End Try

        If (doc Is Nothing) Then
            Try
                ' prog_id is still -1 when neither the settings file nor the registry gave an id,
                ' so this lookup fails and the Catch leaves doc Nothing.
                app = DirectCast(GetObject(, "MGCPCB.ExpeditionPCBApplication." & prog_id.ToString), MGCPCB.Application)
                doc = app.ActiveDocument

                rcode = licenseDoc(doc)
                If rcode <> 1 Then doc = Nothing
            Catch ex As System.Exception
                'Do nothing
            End Try
        End If

        ' proceed is only ever set to False and pcb_running only to True here, so callers must set
        ' their starting values before connecting.
        If (doc Is Nothing) Then
            proceed = False
        Else
            pcb_running = True
        End If

    End Sub

    Public Sub MGCPCB_Disconnect()
        ' Release PCB objects
        doc = Nothing
        app = Nothing

    End Sub

    Public Sub get_id_and_mglaunch()
        Dim str_arr_line As New ArrayList
        Dim i As Integer, str_arr As String()

        version_set_path = ""
        prog_id = -1
        mglaunch_path = ""

        ''User's special folder (c:\users\ ... \appdata\local\ObroRix)
        local_app_data = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObroRix"

        ''Path to selected_version.txt
        If Directory.Exists(local_app_data) Then version_set_path = local_app_data & "\Selected_Version.txt"

        ''Retrieve program id (11.1, 12.2, etc.) and mglaunch path from selected_version.txt
        If (version_set_path <> "") Then
            ' Each line is "key<tab>value"; lines without a tab are skipped, only the first two
            ' tab fields are used, and a later line with the same key overwrites an earlier one.
            If (File.Exists(version_set_path)) Then
                str_arr_line = read_file(version_set_path)
                For i = 0 To str_arr_line.Count - 1
                    If InStr(str_arr_line.Item(i), vbTab) > 0 Then
                        str_arr = Split(str_arr_line.Item(i), vbTab)
                        If str_arr(0) = "id" Then
                            prog_id = CInt(str_arr(1))
                        End If

                        If str_arr(0) = "mglaunch_path" Then mglaunch_path = str_arr(1)
                    End If
                Next
            End If
        End If

        ' If either value is missing, both registry reads run and replace both values.
        If ((prog_id = -1) Or (mglaunch_path = "")) Then
            'try using registry keys instead - old method
            Debug.Print("get_id_and_mglaunch failed.  Calling get_ver and get_mglaunch instead.")
            get_ver()
            get_mglaunch()
        Else
            Debug.Print("get_id_and_mglaunch success.")
        End If


    End Sub

    Public Sub get_ver()
        Dim objParent As RegistryKey
        Dim path As String

        objParent = Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\MGCPCB.ExpeditionPCBApplication\CurVer", False)

        If objParent Is Nothing Then
            path = "Critical registry keys are missing.  This most likely means that the Mentor Graphics "
            path += "tools have not been installed properly." & System.Environment.NewLine & System.Environment.NewLine
            path += "Try to correct that then start over. "
            MsgBox(path, vbOKOnly)
            proceed = False
            Exit Sub
        End If

        path = objParent.GetValue("")
        ' InStrRev gives the 1-based position of the last dot, which as a 0-based Substring start
        ' yields the text after it: "A.B.12" has the dot at 4 and Substring(4) is "12". With no
        ' dot the whole value is kept.
        path = path.Substring(InStrRev(path, ".", , CompareMethod.Binary))
        prog_id = CInt(path)

        'clean up
        objParent.Close()
    End Sub

    Public Sub get_mglaunch()

        'this function is called only if the faster selected_version.txt file
        'approach doesn't work for whatever reason

        Dim objParent As RegistryKey
        Dim errmsg As String

        objParent = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\mglaunch.exe", False)

        If (objParent Is Nothing) Then
            errmsg = "Critical registry keys are missing.  This most likely means that the Mentor Graphics "
            errmsg += "tools have not been installed properly." & System.Environment.NewLine & System.Environment.NewLine
            errmsg += "Try to correct that then start over. "
            MsgBox(errmsg)
            proceed = False
            Exit Sub
        End If

        ' The default value of an App Paths key is the full path of the executable.
        mglaunch_path = objParent.GetValue("")

        'clean up
        objParent.Close()
    End Sub

    Public Sub closed()
        Debug.Print("Expedition document is closing")
    End Sub


    ''' <summary>
    ''' Returns 1 when the document is licensed, -1 on a general error, -2 when the licensing object
    ''' cannot be created and -3 when validation with the token fails. Every failure shows a message
    ''' box before returning.
    ''' </summary>
    Public Function licenseDoc(ByRef docObj As Document) As Short
        ' This function will obtain or create a license token, to be held by
        ' the document object (identified by its associated Validation key),
        ' that will allow usage of the MGCPCB automation enhancement licensed
        ' features

        Dim errCode As Integer
        Dim message As String
        Dim licServer As Object
        Dim errMsg As String
        Dim vkToken As Integer
        Dim lToken As Integer
        Dim rcode As Short

        ' Initialize error condition
        On Error GoTo errHandler

        ' Validate document
        errCode = docObj.Validate(0)

        ' From here a failure in CreateObject lands at errLicense, so it reports -2 rather than
        ' the general -1.
        On Error GoTo errLicense

        ' Invoke licensing service
        licServer = CreateObject("MGCPCBAutomationLicensing.Application")
        If licServer Is Nothing Then GoTo errLicense

        ' From license server, obtain token corresponding to this doc key
        ' This provides us with the capability to check-in doc object after use
        On Error GoTo errHandler
        lToken = licServer.GetToken(errCode)
        ' Only the second Validate call reports through valHandler, which shows both the token and
        ' the document key.
        On Error GoTo valHandler

        ' Validate document object
        errCode = docObj.Validate(lToken)
        On Error GoTo errHandler

        ' Return the license token
        licenseDoc = 1

licExit:
        ' Cleanup and exit
        licServer = Nothing
        Exit Function

errHandler:
        ' Handles all errors, and provides license error code

        errMsg = "** Error ** " & ErrorToString()
        licenseDoc = -1
        GoTo dispMsg

errLicense:
        ' Error creating license server object
        errMsg = "** Error ** Could not create license server object"
        licenseDoc = -2
        GoTo dispMsg

valHandler:
        ' Error validating object
        errMsg = "** Error ** Failed to validate document object"
        errMsg = errMsg & vbNewLine & "    License token : " & Trim(Str$(lToken))
        errMsg = errMsg & vbNewLine & "    Document key  : " & Trim(Str$(errCode))
        licenseDoc = -3
        GoTo dispMsg

dispMsg:
        ' Display error information
        Const MsgBoxOkError = 0 Or 16
        rcode = MsgBox(errMsg, MsgBoxOkError, "Retrieving license for document")
        GoTo licExit
    End Function

    Public Function read_file(ByVal file As String) As ArrayList
        Dim alist As New ArrayList

        'start with empty list
        alist.Clear()

        'open the file
        Using sr As IO.StreamReader = New IO.StreamReader(file)

            'continue reading until end of file is reached
            Do Until sr.Peek() = -1

                'add a line of text to the list
                alist.Add(sr.ReadLine())

            Loop

        End Using

        'send this back to the calling sub
        read_file = alist

    End Function

    Public Function read_user_select_file(ByVal title As String, ByVal file As String) As ArrayList
        Dim alist As New ArrayList

        'if empty, ask user to select a file
        If file = "" Then

            With Main_Form.dlg_open

                .Title = title
                file = ""
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    file = .FileName
                End If
            End With

        End If

        ' file is "" here only when the dialog was shown and not confirmed.
        If file = "" Then
            'user cancelled
        Else

            'start with empty list
            alist.Clear()
            ' Index 0 is a blank placeholder so file lines start at index 1. A cancelled dialog
            ' returns an empty list, while an empty file returns a list of one blank item.
            alist.Add("")

            'open the file
            Using sr As IO.StreamReader = New IO.StreamReader(file)


                'continue reading until end of file is reached
                Do Until sr.Peek() = -1

                    'add a line of text to the list
                    alist.Add(sr.ReadLine())

                Loop

            End Using

        End If

        read_user_select_file = alist

    End Function

    'save a string to a file
    Public Function save_file(ByVal tmp As String, ByVal title As String, ByVal filename As String) As Boolean


        'ask user where to save the file
        If filename = "" Then

            With Main_Form.dlg_save
                .Title = title
                .FileName = filename
                .DefaultExt = ".txt"
                .Filter = "Text Files (*.txt)|*.txt"

                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    filename = .FileName
                End If

            End With

        End If

        'user cancelled
        If filename = "" Then Return False

        'delete older version if exists
        If File.Exists(filename) Then File.Delete(filename)

        'write to file
        Using sw As New IO.StreamWriter(filename, False) 'append = false

            'output string to file
            sw.Write(tmp)

            sw.Close()
        End Using

        'finished
        Return True

    End Function

    ''' <summary>
    ''' Sorts alist in place between first and last inclusive and also returns it; callers pass 0
    ''' and Count - 1. dir = 0 sorts Z-&gt;A and dir = 1 sorts A-&gt;Z.
    ''' </summary>
    Public Function quicksort_arrlist_alphanumeric(alist As ArrayList, first As Long, last As Long, dir As Integer) As ArrayList
        'works for strings containing only letters, or strings with alphanumeric values

        Dim lowindex As Long
        Dim highindex As Long
        Dim midval As String
        Dim midindex As Integer
        Dim tmp As String

        'this line is needed to prevent a crash if the list contains more than 300K values.
        'Without it, it throws a stack overflow exception.  For some reason it thinks
        'it's runaway recursion.
        System.Windows.Forms.Application.DoEvents()

        If alist.Count > 1 Then

            lowindex = first
            highindex = last

            ' Pivot is the middle index rounded down, e.g. first 0 and last 5 give index 2.
            midindex = Int((first + last) / 2)
            midval = alist.Item(midindex)

            If dir <> 0 Then

                'sort acending A->Z
                Do

                    'test the elements moving in from both directions
                    While Not compare_strings(alist.Item(lowindex), midval, "down")
                        lowindex += 1
                    End While

                    ' Moves high past elements that sort after the pivot and stops on one equal to
                    ' it or before it.
                    While compare_strings(alist.Item(highindex), midval, "up")
                        highindex -= 1
                    End While

                    If (lowindex <= highindex) Then
                        'they have not crossed yet, so exchange the values in locations low and high
                        tmp = alist.Item(lowindex)
                        alist.Item(lowindex) = alist.Item(highindex)
                        alist.Item(highindex) = tmp

                        'and they are now on the correct side of the middle value, so move on
                        lowindex += 1
                        highindex -= 1

                    End If

                Loop Until lowindex > highindex

                'and then cycle through again with both halves that were created
                If first < highindex Then quicksort_arrlist_alphanumeric(alist, first, highindex, dir)
                If lowindex < last Then quicksort_arrlist_alphanumeric(alist, lowindex, last, dir)

                If dir = 1 Then Return alist

            End If

            'sort decending Z->A
            Do

                'test the elements moving in from both directions
                While compare_strings(alist.Item(lowindex), midval, "up")
                    lowindex += 1
                End While

                While Not compare_strings(alist.Item(highindex), midval, "down")
                    highindex -= 1
                End While

                If (lowindex <= highindex) Then
                    'they have not crossed yet, so exchange the values in locations low and high
                    tmp = alist.Item(lowindex)
                    alist.Item(lowindex) = alist.Item(highindex)
                    alist.Item(highindex) = tmp

                    'and they are now on the correct side of the middle value, so move on
                    lowindex += 1
                    highindex -= 1

                End If

            Loop Until lowindex > highindex

            'and then cycle through again with both halves that were created
            If first < highindex Then quicksort_arrlist_alphanumeric(alist, first, highindex, dir)
            If lowindex < last Then quicksort_arrlist_alphanumeric(alist, lowindex, last, dir)

        End If

        'finished
        Return alist

    End Function

    'this one works for strings containing only letters, or strings with alphanumeric values
    Public Sub quicksort_arrlist_of_arrays_alphanumeric(alist As ArrayList, idx As Integer, first As Long, last As Long, dir As Integer)

        Dim lowindex As Long
        Dim highindex As Long
        Dim midval As String
        Dim midindex As Integer
        Dim tmp() As Object

        If alist.Count <= 1 Then Exit Sub 'just one element to sort

        lowindex = first
        highindex = last

        midindex = Int((first + last) / 2)
        midval = alist.Item(midindex)(idx)

        If dir <> 0 Then

            'sort acending A->Z
            Do

                'test the elements moving in from both directions
                While Not compare_strings(alist(lowindex)(idx), midval, "down")
                    lowindex += 1
                End While

                While compare_strings(alist(highindex)(idx), midval, "up")
                    highindex -= 1
                End While

                If (lowindex <= highindex) Then
                    'they have not crossed yet, so exchange the values in locations low and high
                    tmp = alist.Item(lowindex)
                    alist.Item(lowindex) = alist.Item(highindex)
                    alist.Item(highindex) = tmp

                    'and they are now on the correct side of the middle value, so move on
                    lowindex += 1
                    highindex -= 1

                End If

            Loop Until lowindex > highindex

            'and then cycle through again with both halves that were created
            If first < highindex Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, first, highindex, dir)
            If lowindex < last Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, lowindex, last, dir)

            If dir = 1 Then Exit Sub

        End If

        'sort decending Z->A
        Do

            'test the elements moving in from both directions
            While compare_strings(alist(lowindex)(idx), midval, "up")
                lowindex += 1
            End While

            While Not compare_strings(alist(highindex)(idx), midval, "down")
                highindex -= 1
            End While

            If (lowindex <= highindex) Then
                'they have not crossed yet, so exchange the values in locations low and high
                tmp = alist.Item(lowindex)
                alist.Item(lowindex) = alist.Item(highindex)
                alist.Item(highindex) = tmp

                'and they are now on the correct side of the middle value, so move on
                lowindex += 1
                highindex -= 1

            End If

        Loop Until lowindex > highindex

        'and then cycle through again with both halves that were created
        If first < highindex Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, first, highindex, dir)
        If lowindex < last Then quicksort_arrlist_of_arrays_alphanumeric(alist, idx, lowindex, last, dir)

    End Sub

    ''' <summary>
    ''' Returns False when s1 sorts before s2, otherwise True; for exactly equal strings, "up" gives
    ''' False and anything else gives True. The quicksorts rely on that split to stop both scans on
    ''' elements equal to the pivot.
    ''' </summary>
    Public Function compare_strings(s1 As String, s2 As String, up_down As String) As Boolean
        'geared to comparing alphanumeric strings

        'note: function returns false if s1 sorts before s2, otherwise true.
        'For equal strings it returns false if up_down is set to "up", otherwise
        'true.  Therefore "down" is the default case.

        'example compare_strings("pin 3", "pin 11") = false
        'example compare_strings("pin 11", "pin 3") = true
        'example compare_strings("nc1", "5") = true
        'example compare_strings("5", "nc1") = false
        'example compare_strings("PWR_LED3", "LED11") = true

        Dim i As Integer
        Dim p, q As String()
        Dim min, lenp, lenq As Integer
        Dim rx As Regex

        rx = New Regex("regularexpression")

        ' Equality is tested before spaces are removed, so strings that differ only in spaces skip
        ' this branch and return True whether up_down is "up" or "down".
        If s1 = s2 Then
            'equality
            If up_down = "up" Then Return False
            Return True

        End If

        'sanitize
        s1 = s1.Replace(" ", "")
        s2 = s2.Replace(" ", "")

        'create arrays with letters at indexes 0, 2, 4, etc... and numbers at indexes 1, 3, 5, etc...
        p = Regex.Split(s1, "([0-9]+)")
        q = Regex.Split(s2, "([0-9]+)")
        lenp = UBound(p)
        lenq = UBound(q)
        If (lenp < lenq) Then
            min = lenp
        Else
            min = lenq
        End If

        'test size
        For i = 0 To min
            If p(i) = q(i) Then
                'same string, so try next section
                Continue For
            ElseIf IsNumeric(p(i)) Then
                'numeric
                If CDbl(p(i)) < CDbl(q(i)) Then
                    Return False
                Else
                    Exit For
                End If

            Else

                'string
                If (p(i) < q(i)) Then
                    Return False
                Else
                    Exit For
                End If

            End If
        Next

        ' When every compared section matched, the string with fewer sections sorts before.
        If i > min AndAlso lenp < lenq Then Return False

        ' Reached when a later section sorts after, or when every compared section matched and s1
        ' has at least as many sections as s2.
        Return True

    End Function

    Public Sub mask_engine_error(ByVal msg As String)
        Dim errmsg As String
        'The mask engine failed to load
        errmsg = "Failure to invoke the Mask Engine with the following error: " & System.Environment.NewLine & System.Environment.NewLine
        errmsg += msg & System.Environment.NewLine & System.Environment.NewLine
        errmsg += "This could mean one of several possible things:" & System.Environment.NewLine & System.Environment.NewLine
        errmsg += "1. You did not start this program's executable file with a vbscript that runs the executable via mglaunch.  This program will not work if it's not started with mglaunch." & System.Environment.NewLine & System.Environment.NewLine
        errmsg += "2. This software is compiled for the 64 bit version of Xpedition. It will not work with the 32 bit version." & System.Environment.NewLine & System.Environment.NewLine
        errmsg += "3. You are using a version of Mentor Xpedition earlier than VX.2.x.  This software is compiled using dlls from VX.2.x, and is not backwards compatible." & System.Environment.NewLine & System.Environment.NewLine
        errmsg += "Please take steps to correct the problem then try again."
        MessageBox.Show(Main_Form, errmsg, "Mask Engine Load Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

    End Sub


End Module
