Public Class StartTests
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(add_ground_vias.MainForm).Assembly

    <Fact>
    Public Sub Start_WithoutLicenceFile_ShowsItsMessageAndCloses()
        Dim home = Path.Combine(Path.GetTempPath(), "nolicence_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", home)
        SetGlobal(Prog, "Automation_Module", "app", Nothing)
        ' The window the program starts (My.Forms.MainForm): Show runs its Load and then Shown.
        Dim form As add_ground_vias.MainForm = MyForm(Prog, "MainForm")
        Using w As New ModalWatcher
            form.Show()
            Assert.Contains("No license code has been applied", w.AllText)
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub Shown_BehindTheChecks_FillsListsAndUnitFromDesign_MakesPropertiesFile()
        Dim props = Path.Combine(Path.GetDirectoryName(LoadDesign("sample")), "Config", "ground_via_properties.txt")
        File.Delete(props)
        Dim app As New MGCPCB.Application
        SetGlobal(Prog, "Automation_Module", "app", app)
        SetGlobal(Prog, "Automation_Module", "doc", app.ActiveDocument)
        Using form As add_ground_vias.MainForm = MyForm(Prog, "MainForm"), w As New ModalWatcher
            Run(form, "MainForm_Shown", form, EventArgs.Empty)
            Assert.Equal("", w.AllText)
            Dim nets = CType(Field(form, "cbo_ground_plane_net"), ComboBox)
            Assert.Contains("DP_P", nets.Items.Cast(Of String)())
            Assert.Equal("GND", nets.Text)
            Assert.Equal({"VIA_0.5_0.25", "VIA_0.6_0.3", "VIA_L1_L2"}, CType(Field(form, "cbo_select_via"), ComboBox).Items.Cast(Of String)().ToArray())
            Assert.Equal({"1 - 4", "1 - 2"}, CType(Field(form, "cbo_via_span"), ComboBox).Items.Cast(Of String)().ToArray())
            Assert.Equal("Current Design Units: mm", CType(Field(form, "lbl_units"), Label).Text)
            Assert.Equal({"SHIELDS", "RF_TRACES", "DIFF_PAIR_TRACES"}, File.ReadAllLines(props))
        End Using
    End Sub
End Class
