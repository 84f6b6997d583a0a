''' <summary>
''' Starts 005 behind its checks: a copy of the sample design is loaded and the globals app and
''' doc are set as a connect would have left them; PCB_DESIGN is then cleared, so the program's own
''' connect in Shown attaches to no host and keeps them (its licence check is never passed). The
''' version file that stands for the registry look-up is written to a fresh local data folder.
''' </summary>
Public Module Setup
    Public ReadOnly Prog As Reflection.Assembly = GetType(RF_and_Power_Pin_Exit_Configuration.Main_Form).Assembly

    Public Function NewLocalData(withVersionFile As Boolean) As String
        Dim home = Path.Combine(Path.GetTempPath(), "rfpe_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(home, "ObroRix"))
        If withVersionFile Then File.WriteAllText(Path.Combine(home, "ObroRix", "Selected_Version.txt"), "id" & vbTab & "1" & vbLf & "mglaunch_path" & vbTab & "mglaunch" & vbLf)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", home)
        Return home
    End Function

    ''' <summary>Runs Shown behind the checks; returns the settings file's path.</summary>
    Public Function StartBehind(form As RF_and_Power_Pin_Exit_Configuration.Main_Form) As String
        NewLocalData(True)
        Dim designFile = LoadDesign("sample")
        Dim app As New MGCPCB.Application
        SetGlobal(Prog, "Automation_Module", "app", app)
        SetGlobal(Prog, "Automation_Module", "doc", app.ActiveDocument)
        Environment.SetEnvironmentVariable("PCB_DESIGN", Nothing)
        Run(form, "Main_Form_Shown", form, EventArgs.Empty)
        Return Path.Combine(Path.GetDirectoryName(designFile), "Config", "RF_and_Power_Pin_Exit_Configuration.txt")
    End Function

    ''' <summary>The program's own default window, My.Forms.Main_Form (Friend in the program).</summary>
    Public Function MainForm() As RF_and_Power_Pin_Exit_Configuration.Main_Form
        Return MyForm(Prog, "Main_Form")
    End Function

    Public Function Box(form As Form, name As String) As Control
        Return CType(Field(form, name), Control)
    End Function
End Module
