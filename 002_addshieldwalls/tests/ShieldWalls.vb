''' <summary>Starts add_shield_walls behind its licence checks on a copy of the sample design.</summary>
Public Module ShieldWalls
    Public ReadOnly Prog As Reflection.Assembly = GetType(add_shield_walls.Main_Form).Assembly

    ''' <summary>Loads the sample design, sets app and doc as a connect would, then runs the form's Shown
    ''' set-up and the poll timer's first tick (with the setup file beside the running program, as it ships). Call it with a
    ''' ModalWatcher alive, as its messages would wait for an answer.</summary>
    Public Function Start() As add_shield_walls.Main_Form
        LoadDesign("sample")
        Dim app As New MGCPCB.Application
        SetGlobal(Prog, "Automation_Module", "app", app)
        SetGlobal(Prog, "Automation_Module", "doc", app.ActiveDocument)
        ' No host to attach to: the Shown handler's own connect keeps the app and doc set above.
        Environment.SetEnvironmentVariable("PCB_DESIGN", Nothing)
        ' The version file (README) spares the registry look-up of the host version.
        Dim home = Path.Combine(Path.GetTempPath(), "shieldhome_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(home, "ObroRix"))
        File.WriteAllText(Path.Combine(home, "ObroRix", "Selected_Version.txt"), "id" & vbTab & "1" & vbLf & "mglaunch_path" & vbTab & "/bin/true" & vbLf)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", home)
        ' File dialogs open on the desktop folder, which must exist.
        File.WriteAllText(Path.Combine(home, "user-dirs.dirs"), "XDG_DESKTOP_DIR=""" & home & """" & vbLf)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        ' setup() reads setup_files\add_shield_walls_setup.txt beside the running program
        ' (Application.StartupPath, here the test runner's folder).
        Dim setupDir = Path.Combine(Application.StartupPath, "setup_files")
        Dim made = Not Directory.Exists(setupDir)
        If made Then
            Directory.CreateDirectory(setupDir)
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "setup_files", "add_shield_walls_setup.txt"), Path.Combine(setupDir, "add_shield_walls_setup.txt"))
        End If
        Dim form = Window()
        Try
            Run(form, "Main_Form_Shown", form, EventArgs.Empty)
            ' The poll timer's first tick fills the boxes from the lists.
            Run(form, "t1_Tick", form, EventArgs.Empty)
        Finally
            If made Then Directory.Delete(setupDir, True)
        End Try
        Return form
    End Function

    ''' <summary>The window the program itself starts: its default instance, My.Forms.Main_Form (made
    ''' anew once the last one is closed).</summary>
    Public Function Window() As add_shield_walls.Main_Form
        Return MyForm(Prog, "Main_Form")
    End Function
End Module
