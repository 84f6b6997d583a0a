' Locates a running design application through COM, takes its active document and keeps it in
' shared module fields for other code to use. LoadConfiguration must run first because it fills
' RegistryVersion and InstallDirectory, from a dxp_info.ini file under local application data or
' else from the registry. ConnectToDocument does this itself, then tries two ProgIDs in turn.
' ValidateDocument decides whether a document is kept, through a challenge and response with a
' separate math COM object. Release clears the shared references, so ConnectToDocument has to run
' again before ActiveDocument can be used.
Namespace Licensing
Module CadAutomation
    ' SIDE CALLING FUNCTIONS
    Public CadApplication As MGCPCB.Application
    ''' <summary>
    ''' Holds a document only after ValidateDocument has returned 1 for it; otherwise it is left as
    ''' Nothing.
    ''' </summary>
    Public ActiveDocument As MGCPCB.Document
    ''' <summary>
    ''' Set to False by a failed connection or a missing registry key; nothing here sets it to True.
    ''' </summary>
    Public IsReady As Boolean
    ' Random stuff
    Public RegistryVersion As Integer
    Public InstallDirectory As String
    Public ConfigFilePath As String
    Public AppDataFolder As String
    ''' <summary>
    ''' Set to True only when ConnectToDocument ends with a validated document, and never reset
    ''' here, including by Release.
    ''' </summary>
    Public IsDocumentLoaded As Boolean

    Public Sub ConnectToDocument()
        Dim validation As Short
        ' **********************
        ' grab DXP, set it active

        LoadConfiguration() ' read saved settings, else the registry

        Try
            'Returns a reference to the active design document.
            CadApplication = GetObject(, "DxP.Application.10.0")
            ActiveDocument = CadApplication.ActiveDocument
            ' Any result other than 1 rejects the document, including 0, which ValidateDocument
            ' returns when the document is Nothing.
            validation = ValidateDocument(ActiveDocument)
            If validation <> 1 Then
                ActiveDocument = Nothing
            End If
        Catch ex As Exception
            ' Do nothing if failure here.  Just want to catch error.
            ' Most likely cause is their is no currently opened design doc
        End Try
        If ActiveDocument Is Nothing Then ' So if the query failed try using the registry
            Try
                ' Uses the version from LoadConfiguration; if that stayed -1, the ProgID ends in
                ' "-1", GetObject fails and the empty Catch swallows the error.
                CadApplication = GetObject(, "DxP.Application." & RegistryVersion.ToString)
                ActiveDocument = CadApplication.ActiveDocument
                validation = ValidateDocument(ActiveDocument)
                If validation <> 1 Then
                    ActiveDocument = Nothing
                End If
            Catch ex As Exception
            End Try
        End If
        If ActiveDocument Is Nothing Then 'Could not connect with either method.
            IsReady = False
        Else
            IsDocumentLoaded = True
        End If
    End Sub
    Sub Release()
        'LINK END
        'Free object.
        ActiveDocument = Nothing

        CadApplication = Nothing
    End Sub
    Public Sub LoadConfiguration()
        Dim lines As New ArrayList
        ConfigFilePath = ""
        RegistryVersion = -1
        InstallDirectory = ""
        AppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\place_designators"
        If IO.Directory.Exists(AppDataFolder) Then
            ConfigFilePath = AppDataFolder & "\dxp_info.ini"
        End If
        If ConfigFilePath <> "" Then
            If IO.File.Exists(ConfigFilePath) Then
                ' The file is read as key=value lines; the keys must match exactly and case
                ' matters.
                lines = place_designators.Module_Public_Items.read_file(ConfigFilePath)
                Dim i As Integer, parts() As String
                For i = 0 To lines.Count - 1
                    If InStr(lines(i), "=") > 0 Then
                        ' Only parts(1) is kept, so a value that itself contains "=" is cut at its
                        ' first "=".
                        parts = Split(lines(i), "=")
                        If parts(0) = "DXPver#" Then
                            RegistryVersion = CInt(parts(1))
                        End If
                        If parts(0) = "DXPver" Then
                            InstallDirectory = parts(1)
                        End If
                    End If
                Next i
            End If
        End If
        ' If either value is missing, both are read again from the registry, which replaces any
        ' value that did come from the file.
        If RegistryVersion = -1 Or InstallDirectory = "" Then
            Debug.Print("No place_designators save data from the dxp_info.ini linker folder. Defaulting to DXP_reg value.")
            ReadVersionFromRegistry()
            ReadInstallPathFromRegistry()
        Else
            Debug.Print("Using place_designators grabbed data. Link Path=")
        End If
        ' Runs whatever the source, so the home folder always follows the final InstallDirectory.
        SetHomeFromPath(InstallDirectory)
    End Sub
    Public Sub ReadVersionFromRegistry()
        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Classes\DxP.Application.10.0\CLSID", False)
        Dim text As String, answer As MsgBoxResult
        If key Is Nothing Then
            text = "Critical Error in routine: GetRegInfoDXP_reg" & vbCrLf
            text &= "Cannot find required portion of registry:  Software\Classes\DxP.Application.10.0\CLSID" & vbCrLf
            text &= "This REGISTRY piece should have been automatically created (IF DXP EXISTS) when DXP was installed." & vbCrLf
            answer = MsgBox(text)
            IsReady = False
        Else
            text = CStr(key.GetValue(""))
            ' InStrRev gives the 1-based position of the last dot, which is the 0-based start of
            ' the text after it. A value ending in ".12" yields "12", and the line below turns
            ' that into the number 12.
            text = text.Substring(InStrRev(text, "."))
            RegistryVersion = CInt(text)
            key.Close()
        End If
    End Sub

    Public Sub ReadInstallPathFromRegistry()
        ' Goes to registry. Grabs Registry's designated DXP "launch path".
        Dim key As Microsoft.Win32.RegistryKey
        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\CLSID\{F731001E-4939-40AC-A2F4-0FC2AC3C1C7A}\LocalServer32", False)
        Dim text As String
        Dim answer As MsgBoxResult
        If key Is Nothing Then
            text = "Critical Error in routine: GetRegInfoDXP_reg" & vbCrLf
            text &= "Cannot find required portion of registry:  Software\Classes\DxP.Application.10.0\CLSID" & vbCrLf
            text &= "This REGISTRY piece should have been automatically created (IF DXP EXISTS) when DXP was installed." & vbCrLf
            answer = MsgBox(text)
            IsReady = False
        Else
            InstallDirectory = CStr(key.GetValue(""))
            key.Close()
        End If
    End Sub
    Public Sub SetHomeFromPath(ByVal path As String)
        Dim position As Integer
        'Pass in REG value like this: C:\Program Files\...\designentry\Bin\Project\DXP.exe
        position = InStrRev(path, "Project")
        ' Adding 7, the length of "Project", keeps the folder name. For "C:\X\Project\DXP.exe",
        ' "Project" starts at 6, so 13 characters are kept, giving "C:\X\Project\". When "Project"
        ' is missing, position is 0 and the home folder becomes an empty string.
        If position > 0 Then position = Math.Min(position + 7, path.Length)
        place_designators.Module_Public_Items.sdd_home = path.Substring(0, position)
    End Sub
    Public Function ValidateDocument(ByRef document As MGCPCB.Document) As Short
        On Error GoTo e2
        ' Leaves the function before any result is set, so the caller receives 0.
        If document Is Nothing Then Exit Function
        Dim firstCode, rootCode As Integer
        firstCode = document.Validate(0)
        Dim mathCom As Object, message As String
        On Error GoTo e4
        mathCom = CreateObject("MGCMath.MathCom", "")
        If mathCom Is Nothing Then GoTo e4
        On Error GoTo e2
        ' The square root of the document's first code is sent back as the response, so a working
        ' math object is required for validation to succeed.
        rootCode = mathCom.SquareRoot(firstCode)
        ' Only a failure of the second Validate call falls into e5, which reports both codes and
        ' returns -3.
        On Error GoTo e5
        Dim secondCode As Integer
        secondCode = document.Validate(rootCode)
        On Error GoTo e2
        ValidateDocument = 1
        ' The success path skips the error labels, so no message box appears and the math object
        ' is released at e0.
        GoTo e0
e1:
        ' Each error label sets its own negative result and comes here to show the message before
        ' returning.
        MsgBox(message, MsgBoxStyle.Critical, "aaaa")
        Exit Function
e2:
        message = "Error with Math Com Call: " & ErrorToString()
        ValidateDocument = -1
        GoTo e1
e4:
        message = "MathCOM Not Registered on machine - Error in design document link."
        ValidateDocument = -2
        GoTo e1
e5:
        message = "Document not returning to server - Error in design document link."
        message &= " Error message: " & Trim(Str(rootCode))
        message &= "  " & Trim(Str(firstCode))
        ValidateDocument = -3
        GoTo e1
e0:
        mathCom = Nothing
    End Function

End Module
End Namespace
