''' <summary>The start of place_designators: its licence check, and behind the checks the start-up set-up after the connect.</summary>
Public Class StartTests
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(place_designators.Main_Form).Assembly

    <Fact>
    Public Sub Start_WithoutLicenceFile_Refuses()
        Dim home = Path.Combine(Path.GetTempPath(), "nolicence_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", home)
        Using form As place_designators.Main_Form = GetGlobal(Prog, "AddinForms", "MainForm"), w As New ModalWatcher
            Assert.False(form.get_license())
            Assert.Contains("Failed to find the application data file that contains your license", w.AllText)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithLicenceFileThatDoesNotVerify_Refuses()
        Dim home = Path.Combine(Path.GetTempPath(), "badlicence_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(home, "place_designators"))
        File.WriteAllText(Path.Combine(home, "place_designators", "Place Designator Strings.txt"), "**LICENSED COPY**~QUJDREVGR0g=" & vbLf)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", home)
        Using form As place_designators.Main_Form = GetGlobal(Prog, "AddinForms", "MainForm"), w As New ModalWatcher
            Assert.False(form.get_license())
            Assert.Contains("Error purchasing the product", w.AllText)
        End Using
    End Sub

    <Fact>
    Public Sub StartUp_AfterTheConnect_FillsFontsFactorsAndNetClassesFromConfigAndDesign()
        LoadDesign("sample")
        Dim app As New MGCPCB.Application
        SetGlobal(Prog, "CadAutomation", "CadApplication", app)
        SetGlobal(Prog, "CadAutomation", "ActiveDocument", app.ActiveDocument)
        ' The connect leaves the host's home folder (its Font folder holds the .fon stroke fonts),
        ' the Project folder of the host's launch path.
        Dim home = Path.Combine(Path.GetTempPath(), "sddhome_" & Guid.NewGuid().ToString("N"), "Project")
        Directory.CreateDirectory(Path.Combine(home, "Font"))
        File.WriteAllText(Path.Combine(home, "Font", "romans.fon"), "")
        Prog.GetTypes().First(Function(t) t.Name = "CadAutomation").GetMethod("SetHomeFromPath").Invoke(Nothing, {Path.Combine(home, "DXP.exe")})
        ' The program reads support_files\config.txt beside the running program (Application.StartupPath).
        Dim support = Path.Combine(Application.StartupPath, "support_files")
        Dim made = Not Directory.Exists(support)
        If made Then
            Directory.CreateDirectory(support)
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "support_files", "config.txt"), Path.Combine(support, "config.txt"))
        End If
        Try
            Using form As place_designators.Main_Form = GetGlobal(Prog, "AddinForms", "MainForm"), w As New ModalWatcher
                Run(form, "list_fonts")
                Assert.True(form.setup_initial_values())
                form.get_reflist_to_show(app.ActiveDocument.Components(MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbComponentType.epcbCompAll, MGCPCB.EPcbCelltype.epcbCelltypePackage, ""))
                Assert.Equal("", w.AllText)
                Assert.Equal("Arial", form.lst_assy_fonts.Text)
                Assert.Equal("Simplex", form.lst_silk_fonts.Text)
                Assert.Contains("romans", form.lst_silk_fonts.Items.Cast(Of String)())
                Assert.Equal("1.2", form.txt_silklfactor.Text)
                Assert.Equal("60", form.txt_assy_refdes_ht_start.Text)
                Assert.Equal(0.16, CDbl(GetGlobal(Prog, "Module_Public_Items", "stroke_factor")))
                Assert.Equal({"ATP", "J", "Q", "U"}, CType(Field(form, "chklst_move"), CheckedListBox).Items.Cast(Of String)().OrderBy(Function(s) s).ToArray())
                Assert.Equal({"(Default)", "RF_50"}, CType(Field(form, "chklist_net_classes"), CheckedListBox).Items.Cast(Of String)().ToArray())
            End Using
        Finally
            If made Then Directory.Delete(support, True)
        End Try
    End Sub
End Class
