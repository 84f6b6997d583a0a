Public Class JobTests
    Private Shared Function Chk(form As Form, name As String) As CheckBox
        Return CType(Box(form, name), CheckBox)
    End Function

    <Fact>
    Public Sub Settings_AreSavedByEveryBox_ANonNumberClearsItsBox_AWrittenBackExtensionOver1IsKept()
        Using form = MainForm(), w As New ModalWatcher
            Dim settings = StartBehind(form)
            CType(Box(form, "rb_set_distance_mode_1"), RadioButton).Checked = True
            Box(form, "txt_set_distance").Text = "3"
            Dim saved = File.ReadAllText(settings)
            Assert.Equal({"mode" & vbTab & "1" & vbTab & "'set distance", "3"}, File.ReadAllLines(settings).Take(2).ToArray())
            Box(form, "txt_extension").Text = "abc"
            Assert.Equal("", Box(form, "txt_extension").Text)
            Assert.Equal(saved, File.ReadAllText(settings))
            Run(form, "set_extension", "2.83") ' as the second click writes back a straight run over the width
            Assert.Equal("2.83", Box(form, "txt_extension").Text)
            Assert.Contains("Extension" & vbTab & "2.83", File.ReadAllLines(settings))
        End Using
    End Sub

    <Fact>
    Public Sub CreateShape_ReadsTheSavedSettingsForTheShape()
        Using form = MainForm(), w As New ModalWatcher
            StartBehind(form)
            Chk(form, "chk_width_override").Checked = True
            Box(form, "txt_width_override").Text = "0.5"
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            Assert.Equal(22.0, GetGlobal(Prog, "Automation_Module", "set_angle"))
            Assert.Equal(True, GetGlobal(Prog, "Automation_Module", "width_override"))
            Assert.Equal(0.5, GetGlobal(Prog, "Automation_Module", "trace_width"))
            Assert.NotNull(MGCPCB.Gui.ActiveCommand)
        End Using
    End Sub

    <Fact>
    Public Sub Pick_OnNoPinWithDrawOn2ndClick_EndsTheCommandQuietly()
        Using form = MainForm(), w As New ModalWatcher
            StartBehind(form)
            Chk(form, "chk_draw_on_2nd_click").Checked = True
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            MGCPCB.Gui.MouseClick(40, 20)
            Assert.Null(MGCPCB.Gui.ActiveCommand)
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            MGCPCB.Gui.MouseClick(3, 3) ' a via: a padstack with no component
            Assert.Null(MGCPCB.Gui.ActiveCommand)
            Assert.Equal("", w.AllText)
        End Using
    End Sub

    <Fact>
    Public Sub Pick_WithABendOver90Degrees_DrawsTheXInsteadOfTheShape()
        Using form = MainForm(), w As New ModalWatcher
            StartBehind(form)
            Box(form, "txt_bend_angle").Text = "120"
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            MGCPCB.Gui.MouseClick(24, 3.4)
            MGCPCB.Gui.MouseMove(30, 1)
            Dim gfx = CType(GetGlobal(Prog, "Automation_Module", "doc"), MGCPCB.Document).ActiveView.MotionGfx
            Assert.Equal({1, 1}, gfx.Skip(gfx.Count - 2).Select(Function(g) UBound(CType(g.Value, Array), 2)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub DrawOn2ndClick_KeepOnTop_Exit()
        Using form = MainForm(), w As New ModalWatcher
            StartBehind(form)
            Dim h = form.Handle ' Close raises FormClosing only on a form with a window
            Chk(form, "chk_draw_on_2nd_click").Checked = True
            Assert.Equal(True, GetGlobal(Prog, "Automation_Module", "draw_shape"))
            Chk(form, "chk_keep_on_top").Checked = True
            Assert.True(form.TopMost)
            Run(form, "cmd_exit_Click", form, EventArgs.Empty)
            Assert.Null(GetGlobal(Prog, "Automation_Module", "doc"))
            Assert.Null(GetGlobal(Prog, "Automation_Module", "mskeng"))
        End Using
    End Sub

    <Fact>
    Public Sub Pick_DrawsTheExitShapeOnThePinsNetAndWritesBackTheBend()
        Using form = MainForm(), w As New ModalWatcher
            StartBehind(form)
            Dim h = form.Handle ' the second click writes back through Invoke, which needs it
            Chk(form, "chk_draw_on_2nd_click").Checked = True
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            Assert.Equal("CLICK ON THE PIN YOU WANT THE PIN EXIT SHAPE TO START FROM", MGCPCB.Gui.StatusBar(MGCPCB.EPcbStatusField.epcbStatusFieldPrompt))
            ' Q1 pin 2 (net RF1, net class width 1 mm); the move snaps to the board-wide area's edge
            ' midpoint (30, 1), 6 mm along and 2.4 mm to the right of the pin.
            MGCPCB.Gui.MouseClick(24, 3.4)
            MGCPCB.Gui.MouseMove(30, 1)
            MGCPCB.Gui.MouseClick(30, 1)
            Assert.Equal("", w.AllText)
            Assert.Null(MGCPCB.Gui.ActiveCommand)
            Dim area = StandIn.Design.Current.OfKind("area").Last()
            Assert.Equal("RF1", area.Net)
            Assert.Equal(1, area.Layer)
            Assert.Equal("6.65", Box(form, "txt_bend_radius").Text)
            Assert.Equal("0.64", Box(form, "txt_extension").Text)
            Assert.Equal("0", Box(form, "txt_base_extension").Text)
            Chk(form, "chk_add_bend").Checked = False
            Chk(form, "chk_width_override").Checked = True
            Box(form, "txt_width_override").Text = "2"
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            MGCPCB.Gui.MouseClick(24, 3.4)
            MGCPCB.Gui.MouseMove(30, 1)
            MGCPCB.Gui.MouseClick(30, 1)
            ' The taper ends at x 26.085; past it runs the written-back extension, 0.94 of the 2 mm width.
            Assert.Equal("0.94", Box(form, "txt_extension").Text)
            Assert.Equal(27.96, StandIn.Design.Current.OfKind("area").Last().Points.Max(Function(p) p(0)), 2)
        End Using
    End Sub

    <Fact>
    Public Sub Pick_InTheBoxOfAnEarlierBendsCircle_PreviewsAndWritesBackItsOwnBend()
        Using form = MainForm(), w As New ModalWatcher
            StartBehind(form)
            Dim h = form.Handle
            Chk(form, "chk_draw_on_2nd_click").Checked = True
            ' The shape of the test above, bent round a circle centred at 24.85, -3.25 (radius 7.15).
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            MGCPCB.Gui.MouseClick(24, 3.4)
            MGCPCB.Gui.MouseMove(30, 1)
            MGCPCB.Gui.MouseClick(30, 1)
            ' 31, -1 lies in that circle's box, but 1.6 mm below the shape: nothing there to snap to.
            Run(form, "Cmd_compute_radius_Click", form, EventArgs.Empty)
            MGCPCB.Gui.MouseClick(24, 3.4)
            MGCPCB.Gui.MouseMove(31, -1)
            ' The preview alone: no X (two lines) and no snap marker beside it.
            Assert.Equal(1, CType(GetGlobal(Prog, "Automation_Module", "doc"), MGCPCB.Document).ActiveView.MotionGfx.Count)
            MGCPCB.Gui.MouseClick(31, -1)
            Assert.Equal("4.23", Box(form, "txt_bend_radius").Text)
        End Using
    End Sub
End Class
