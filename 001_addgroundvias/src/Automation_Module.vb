Option Explicit On
Option Strict Off


Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Collections.ArrayList
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports MGCPCB


Imports System.Runtime.InteropServices.Marshal
Imports System.Diagnostics


''' <summary>
''' Shared connection state for the whole program. app and doc stay Nothing until MGCPCB_Connect
''' succeeds. proceed is only ever set to False in this module, so callers must set it True
''' themselves beforehand.
''' </summary>
Module Automation_Module
    Public app As MGCPCB.Application
    Public doc As MGCPCB.Document
    Public gui As MGCPCB.Gui
    Public go_run As Boolean
    Public set_filename As Integer

    Public proceed As Boolean
    Public prog_id As Integer
    Public mglaunch_path As String
    Public version_set_path As String
    Public local_app_data As String

    Public ps_db As PadstackEditorLib.PadstackDB
    Public ps_editor As PadstackEditorLib.PadstackEditorDlg
    Public pss As PadstackEditorLib.Padstacks
        Public ps As PadstackEditorLib.Padstack
        Public pcb_running As Boolean


        ''' <summary>
        ''' Tries the version-independent ProgID first, then the versioned one built from prog_id.
        ''' All errors are swallowed. Success means doc is set and pcb_running is True; failure
        ''' means doc is Nothing and proceed is False.
        ''' </summary>
        Public Sub MGCPCB_Connect()
            get_id_and_mglaunch()


            'Expedition should already be running
            Dim stat As Short
            Try
                ' GetObject with no path only attaches to a running instance. If none is running
                ' it throws, and the Catch falls through to the second attempt.
                app = VB.GetObject(, "MGCPCB.ExpeditionPCBApplication")
                doc = app.ActiveDocument

                stat = licenseDoc(doc)
                ' licenseDoc returns 1 only when the whole license checkout succeeds. Any other
                ' result clears doc so the versioned ProgID is tried next.
                If stat <> 1 Then doc = Nothing

            Catch ex As Exception

            End Try


            If doc Is Nothing Then
                Try
                    ' For example, prog_id 863 gives "MGCPCB.ExpeditionPCBApplication.863".
                    app = VB.GetObject(, "MGCPCB.ExpeditionPCBApplication." + prog_id.ToString)
                    doc = app.ActiveDocument

                    stat = licenseDoc(doc)
                    If stat <> 1 Then doc = Nothing

                Catch ex As Exception

                End Try
            End If


            If doc Is Nothing Then
                proceed = False
            Else
                pcb_running = True
            End If

        End Sub
        Public Sub MGCPCB_Disconnect()

            doc = Nothing
            app = Nothing

        End Sub

        ''' <summary>
        ''' Fills prog_id and mglaunch_path from the tab-separated version file. Lines look like
        ''' "id&lt;TAB&gt;863" and "mglaunch_path&lt;TAB&gt;&lt;path&gt;", and a later matching line
        ''' overwrites an earlier one. If either value is still missing, both are looked up in the
        ''' registry instead.
        ''' </summary>
        Public Sub get_id_and_mglaunch()

            'version_set_path is the document used to set/read/store the version of Xpedition used most recently.
            'It can be located here: %LOCALAPPDATA%\ObroRix\Selected_Version.txt
            'It contains both the prog_id and mglaunch_path.
            Dim spreadsheet As New ArrayList, d() As String
            Dim i As Integer


            'reset variables
            version_set_path = ""
            prog_id = -1
            mglaunch_path = ""

            'check if local_app_data directory exists - if we have never used the
            'multiple version picker tool, then it will not exist.
            local_app_data = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\ObroRix"
            ' version_set_path stays "" when the folder is missing, which skips the file read
            ' below.
            If Directory.Exists(local_app_data) Then version_set_path = local_app_data + "\Selected_Version.txt"


            'Get id and mglaunch from version_set_path (if it exists)
            If version_set_path <> "" Then
                If File.Exists(version_set_path) Then
                    spreadsheet = read_file(version_set_path)

                    For i = 0 To spreadsheet.Count - 1
                        ' Lines without a tab are ignored. Only the first two fields of a line are
                        ' used.
                        If InStr(spreadsheet(i), vbTab) > 0 Then
                            d = Split(spreadsheet(i), vbTab)
                            If d(0) = "id" Then  'read prog_id
                                ' Option Strict Off allows this implicit string-to-Integer
                                ' conversion. A non-numeric value throws, and nothing in this
                                ' routine catches it.
                                prog_id = d(1)  'e.g. 863  (expedition 2019) vx2.2.x = 862  (expedition 2018)
                            End If
                            If d(0) = "mglaunch_path" Then  'read mglaunch_path
                                mglaunch_path = d(1)
                            End If
                        End If
                    Next i
                End If
            End If


            'If could not find version_set_path, prog_id, or mglaunch_path then just revert to get_ver and get_mglaunch:
            If prog_id = -1 Or mglaunch_path = "" Then
                Debug.Print("get_id_and_mglaunch failed.  Calling get_ver and get_mglaunch instead.")
                get_ver()
                get_mglaunch()
            Else
                Debug.Print("get_id_and_mglaunch success.")

            End If

        End Sub

        Public Sub get_ver()

            Dim regKey As RegistryKey
            ' The default value of CurVer is the versioned ProgID, such as
            ' "MGCPCB.ExpeditionPCBApplication.863".
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\MGCPCB.ExpeditionPCBApplication\CurVer", False)
            Dim tmp As String

            If regKey Is Nothing Then
                tmp = "Critical registry keys are missing.  This most likely means that the Mentor Graphics "
                tmp = tmp & "tools have not been installed properly." & vbCrLf & vbCrLf
                tmp = tmp & "Try to correct that then start over. "
                MsgBox(tmp)
                proceed = False
            Else
                tmp = regKey.GetValue("")
                ' InStrRev is 1-based and Substring is 0-based, so the dot itself is skipped. For
                ' "App.863", InStrRev gives 4 and Substring(4) gives "863".
                tmp = tmp.Substring(InStrRev(tmp, "."))  'Expedition VX.2.8.x is "862"
                prog_id = CInt(tmp)
                regKey.Close()
            End If

        End Sub

        Public Sub get_mglaunch()

            Dim regKey As RegistryKey
            Dim tmp As String
            ' The default value of this App Paths key is the full path of mglaunch.exe.
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\mglaunch.exe", False)
            If regKey Is Nothing Then
                tmp = "Critical registry keys are missing.  This most likely means that the Mentor Graphics "
                tmp = tmp & "tools have not been installed properly." & vbCrLf & vbCrLf
                tmp = tmp & "Try to correct that then start over. "
                MsgBox(tmp)
                proceed = False
            Else

                mglaunch_path = regKey.GetValue("")

                regKey.Close()

            End If

        End Sub

        ''' <summary>
        ''' Returns 1 on success, -1 on a general error, -2 when no licensing object is created, and
        ''' -3 when validation fails. Each failure also shows a message box. A Nothing document
        ''' returns 0 without any message.
        ''' </summary>
        Public Function licenseDoc(ByRef docObj As MGCPCB.Document) As Short

            'This routine is required to check out a license from the Mentor license server

                Dim strMsg As String
                Dim docKey As Integer
                Dim licToken As Object
                Dim retVal As Boolean

                On Error GoTo errorExit

                ' Validate the document object with a zero license token. This
                ' will return the unique validation key for this document object.
                If docObj Is Nothing Then
                    Exit Function
                Else
                    ' Validate(0) returns the document key that the license server needs to issue
                    ' a token.
                    docKey = docObj.Validate(0)
                End If

                ' Send the validation key to the license server and retrieve the
                ' appropriate license token for this document.

                On Error GoTo universal_exception_handler

                ' create the object
                licToken = CreateObject("MGCPCBAutomationLicensing.Application")
                If licToken Is Nothing Then
                    GoTo serverRequestError
                End If

                On Error GoTo errorExit
                ' Retrieve a license token.
                Dim token As Integer
                Dim licOb As Object

                ' The token is specific to this document's key and is passed back to Validate on
                ' the same document.
                licOb = licToken.GetToken(docKey)
                token = CInt(licOb)

                'validate the doc object
                On Error GoTo val_error
                ' A failure here jumps to val_error, and the message then includes both the token
                ' and the key.
                retVal = docObj.Validate(token)
                licenseDoc = 1

EXIT_err_handler:

                licToken = Nothing
                exit function

display_error:
                Dim style As Integer
                style = MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly
                MsgBox(strMsg, style, "Retrieving license for document")
                GoTo EXIT_err_handler

errorExit:
                strmsg = "** Error ** " & Err.Description
                licenseDoc= -1
                GoTo display_error

serverRequestError:
                strmsg = "** Error ** Could not create license server object"
                licenseDoc = -2
                GoTo display_error

val_error:
                strmsg = "** Error ** Failed to validate document object"
                strmsg = strmsg & Chr(13) & "    License token : " & Trim(Str(token))
                strmsg = strmsg & Chr(13) & "    Document key  : " & Trim(Str(docKey))
                licenseDoc = -3
                GoTo display_error


            Exit function

' This handler never assigns licenseDoc, so a failure to create the licensing object returns 0.
universal_exception_handler:
                strmsg = "** Out of Memory? ** Error Code:  " & CStr(Err.Number) & "  Error Message:  " & Err.Description
                GoTo display_error

        End Function

        ''' <summary>
        ''' Assumes ps_editor has been set. UnlockServer must come before Quit, as the comment below
        ''' explains.
        ''' </summary>
        Public Sub ps_disconnect()

            Debug.Print("In ps_disconnect")
            ps_db = Nothing
            'close ps_editor if it is not in use by Expedition
            'Cannot just set it to nothing - must call Quit in order to release it
            'from the OS's memory instance.  If we do not do this, then the memory
            'instance will not terminate even after Expedition closes.
            ps_editor.UnlockServer()
            ps_editor.Quit()
            ps_editor = Nothing
            Debug.Print("ps_disconnect complete")

        End Sub

        ''' <summary>
        ''' Returns one entry per line without line endings; an empty file gives an empty list.
        ''' File-open errors propagate to the caller.
        ''' </summary>
        Public Function read_file(ByVal file As String) As ArrayList

            'This function reads an input text file, and outputs an arraylist of the rows of that text file.
            Dim str As String
            Dim tmp As New ArrayList
            tmp.Clear()
            Using sr As StreamReader = New StreamReader(file)

                'Read the first line of data
                While sr.Peek <> -1  'peek returns the next character, -1 if there are no more characters or the source does not support seeking
                    'Parse the records into the data array
                    str = CStr(sr.ReadLine)
                    tmp.Add(str)
                End While
            End Using
            read_file = tmp

        End Function

        ''' <summary>
        ''' A cancelled dialog returns an empty list. A file that was read returns at least one
        ''' entry, because of the placeholder added below.
        ''' </summary>
        Public Function read_user_select_file(ByVal title As String, ByVal file As String) As ArrayList

            'This works the same as read_file, except that it opens a file select dialogue, so the user can choose which file to open.
            'Input file is optional.  If provided, it will read that directly without calling the dialogue.
            'Output is an arraylist of the rows of that text file.
            Dim str As String
            Dim tmp As New ArrayList
            If file = "" Then
                MainForm.dlg_open.Title = title
                file = ""
                If MainForm.dlg_open.ShowDialog() = DialogResult.OK Then
                    file = MainForm.dlg_open.FileName
                End If
            End If

            If file = "" Then Return tmp

            tmp.Clear()
            ' This placeholder makes file rows start at index 1, so callers index rows from 1
            ' rather than 0.
            tmp.Add("")
            Using sr As StreamReader = New StreamReader(file)

                'Read the first line of data
                While sr.Peek <> -1  'peek returns the next character, -1 if there are no more characters or the source does not support seeking
                    'Parse the records into the data array
                    str = CStr(sr.ReadLine)
                    tmp.Add(str)
                End While
            End Using
            read_user_select_file = tmp


        End Function

        ''' <summary>
        ''' The dialog appears only when filename is "" and set_filename is 1. After a successful
        ''' save, set_filename goes back to 0, so the next call with no filename returns False until
        ''' a caller sets it to 1 again.
        ''' </summary>
        Public Function save_file(tmp As String, ByVal title As String, ByVal filename As String) As Boolean

            If filename = "" Then
                If set_filename = 1 Then
                    With MainForm.dlg_save
                        .Title = title
                        .FileName = ""
                        .DefaultExt = ".txt"
                        .Filter = "Text Files (*.txt)|*.txt"
                        If .ShowDialog() = DialogResult.OK Then
                            filename = .FileName
                        End If
                    End With
                End If
            End If

            If filename = "" Then Return False

            If File.Exists(filename) Then
                File.Delete(filename)
            End If

            Using sw As StreamWriter = New StreamWriter(filename, False)
                ' tmp is written exactly as given, with no newline appended. StreamWriter's
                ' default encoding is UTF-8 without a BOM.
                sw.Write(tmp)
                sw.Close()
            End Using

            set_filename = 0
            Return True

        End Function


        ''' <summary>
        ''' The message box is owned by MainForm, so it stays modal over the main window.
        ''' </summary>
        Public Sub mask_engine_error(msg As String)
            Dim tmp As String
            tmp = "Failure to invoke the Mask Engine with the following error: " & vbCrLf & vbCrLf
            tmp = tmp & msg & vbCrLf & vbCrLf
            tmp = tmp & "This could mean one of several possible things:" & vbCrLf & vbCrLf
            tmp = tmp & "1. You did not start this program's executable file with a vbscript that runs the executable via mglaunch.  This program will not work if it's not started with mglaunch." & vbCrLf & vbCrLf
            tmp = tmp & "2. This software is compiled for the 64 bit version of Xpedition. It will not work with the 32 bit version." & vbCrLf & vbCrLf
            tmp = tmp & "3. You are using a version of Mentor Xpedition earlier than VX.2.x.  This software is compiled using dlls from VX.2.x, and is not backwards compatible." & vbCrLf & vbCrLf
            tmp = tmp & "Please take steps to correct the problem then try again."
            MessageBox.Show(MainForm, tmp, "Mask Engine Load Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Sub

    End Module
