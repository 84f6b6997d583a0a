Public Class StartTests
    <Fact>
    Public Sub Start_WithoutLicenceFile_Refuses()
        NewLocalData(False)
        Using form = MainForm(), w As New ModalWatcher
            Assert.False(form.get_license())
            Assert.Contains("No license code has been applied", w.AllText)
        End Using
    End Sub

    <Fact>
    Public Sub Shown_BehindTheChecks_FillsDefaultsAndWritesSettings()
        Using form = MainForm(), w As New ModalWatcher
            Dim settings = StartBehind(form)
            Assert.Equal("", w.AllText)
            Assert.Equal("Distance (mm)", Box(form, "lbl_set_distance").Text)
            Assert.Equal("22", Box(form, "txt_set_angle").Text)
            Assert.Equal(".4", Box(form, "txt_extension").Text)
            Assert.NotNull(GetGlobal(Prog, "Automation_Module", "mskeng"))
            Dim lines = File.ReadAllLines(settings)
            Assert.Equal({"mode" & vbTab & "0" & vbTab & "'set angle", "22"}, lines.Take(2).ToArray())
            Assert.Contains("bend_direction" & vbTab & "r", lines)
            Assert.Contains("Extension" & vbTab & "0.4", lines)
        End Using
    End Sub
End Class
