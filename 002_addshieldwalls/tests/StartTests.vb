Public Class StartTests
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(add_shield_walls.Main_Form).Assembly

    <Fact>
    Public Sub Start_WithoutLicenceFile_Refuses()
        Dim home = Path.Combine(Path.GetTempPath(), "nolicence_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", home)
        Using form = ShieldWalls.Window(), w As New ModalWatcher
            Assert.False(form.get_license())
            Assert.Contains("No license code has been applied", w.AllText)
        End Using
    End Sub

    ''' <summary>The Shown set-up and the poll timer's first tick.</summary>
    <Fact>
    Public Sub Shown_BehindTheChecks_ReadsSetupFileAndFillsNetAndUserLayerLists()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            Assert.Equal("", w.AllText)
            ' 20 mils in the setup file, in the design's mm.
            Assert.Equal("0.508", Field(form, "txt_wall_thickness").Text)
            Assert.Contains("VCC", form.nets_list)
            ' RF_WALLS_CLEAR_2 is not in the design: the set-up makes it.
            Assert.Contains("RF_WALLS_CLEAR_2", form.uls_list)
            Assert.NotNull(StandIn.Design.Current.Find("userlayer", "RF_WALLS_CLEAR_2"))
            Assert.Equal("GND", Field(form, "cbo_select_chassis_net").Text)
            Assert.Equal("RF_WALLS_INTERNAL", Field(form, "cbo_internal_walls_source").Text)
            ' A setup file in microns (unit 5): 508 and 254 um are 20 and 10 mils.
            Dim setupDir = Path.Combine(Application.StartupPath, "setup_files")
            Directory.CreateDirectory(setupDir)
            Try
                File.WriteAllText(Path.Combine(setupDir, "add_shield_walls_setup.txt"), "unit" & vbTab & "5" & vbLf & "wall_thickness" & vbTab & "508" & vbLf & "mousehole_clearance" & vbTab & "254" & vbLf)
                form.setup()
            Finally
                Directory.Delete(setupDir, True)
            End Try
            Assert.Equal({"0.508", "0.254"}, {Field(form, "txt_wall_thickness").Text, Field(form, "txt_mousehole_clearance").Text})
            Assert.Equal(0.254, CDbl(GetGlobal(Prog, "mod_public_items", "mousehole_clearance")), 6)
        End Using
    End Sub
End Class
