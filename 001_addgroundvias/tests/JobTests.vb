''' <summary>One test per job of add_ground_vias, each begun behind the licence checks on a copy of the sample design.</summary>
Public Class JobTests
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(add_ground_vias.MainForm).Assembly

    ''' <summary>Loads the sample design, sets app/doc as a connect leaves them and runs the form's start-up.</summary>
    Private Shared Function Start() As add_ground_vias.MainForm
        LoadDesign("sample")
        Dim app As New MGCPCB.Application
        SetGlobal(Prog, "Automation_Module", "app", app)
        SetGlobal(Prog, "Automation_Module", "doc", app.ActiveDocument)
        SetGlobal(Prog, "Automation_Module", "go_run", False)
        Dim form As add_ground_vias.MainForm = MyForm(Prog, "MainForm")
        Run(form, "MainForm_Shown", form, EventArgs.Empty)
        Return form
    End Function

    Private Shared Function Ctl(form As Object, name As String) As Object
        Return Field(form, name)
    End Function

    ''' <summary>The vias within r (x and y) of x, y.</summary>
    Private Shared Function Near(x As Double, y As Double, r As Double) As List(Of StandIn.Item)
        Return StandIn.Design.Current.OfKind("via").Where(Function(v) Math.Abs(v.Num("x") - x) <= r AndAlso Math.Abs(v.Num("y") - y) <= r).ToList()
    End Function

    Private Shared Sub SelectOnly(kind As String, pick As Func(Of StandIn.Item, Boolean))
        For Each it In StandIn.Design.Current.Items
            it.Selected = it.Kind = kind AndAlso pick(it)
        Next
    End Sub

    <Fact>
    Public Sub Go_SelectsTheTargetNetAndItsPartner()
        Using form = Start(), w As New ModalWatcher
            Ctl(form, "chk_diff_pair_nets").Checked = True
            Ctl(form, "cbo_second_target_net").Text = "DP_N"
            Ctl(form, "cbo_target_net").Text = "DP_P"
            Run(form, "Cmd_goClick", form, EventArgs.Empty)
            Assert.Equal({"DP_P", "DP_N"}, StandIn.Design.Current.OfKind("trace").Where(Function(t) t.Selected).Select(Function(t) t.Net).ToArray())
            Assert.Equal("DP_N", CType(GetGlobal(Prog, "public_items", "short_net"), MGCPCB.Net).Name)
        End Using
    End Sub

    <Fact>
    Public Sub SpacingCalculator_FillsWavelengthsAndAppliesSeparations()
        Using form = Start(), w As New ModalWatcher
            Ctl(form, "txt_freqency").Text = "3000"
            Assert.Equal("53.42 mm", Ctl(form, "lbl_wavelength_value").Text)
            Assert.Equal("10.68 mm", Ctl(form, "lbl_fifth_wave_value").Text)
            Run(form, "Cmd_apply_resultsClick", form, EventArgs.Empty)
            Assert.Equal({"2.67", "1.4"}, {Ctl(form, "txt_x").Text, Ctl(form, "txt_y").Text})
        End Using
    End Sub

    <Fact>
    Public Sub ChooseVia_ShowsHoleAndPadOfItsPadstack()
        Using form = Start(), w As New ModalWatcher
            CType(Ctl(form, "cbo_select_via"), ComboBox).SelectedIndex = 1
            Assert.Equal({"0.3", "0.6"}, {Ctl(form, "txt_via_diameter").Text, Ctl(form, "txt_via_pad_diameter").Text})
            Assert.Contains("Via VIA_0.6_0.3: drill 0.3 mm, pad 0.6 mm", Ctl(form, "txt_recommendation_results").Text)
        End Using
    End Sub

    ''' <summary>Both sides of SIG1, the outer side of each pair trace (separate outlines), the area; DRC
    ''' refuses the spots on a VCC trace laid on the area's top edge, and no transaction stays open.</summary>
    <Fact>
    Public Sub AddVias_StitchesTracesPairsAndAreasOnGround()
        Using form = Start(), w As New ModalWatcher
            Dim d = StandIn.Design.Current
            d.Add(StandIn.Design.ParseLine("trace" & vbTab & "layer=1" & vbTab & "net=VCC" & vbTab & "width=0.2" & vbTab & "pts=34,38.45 46,38.45"))
            Ctl(form, "txt_x").Text = "2"
            Ctl(form, "chk_add_via_property").Checked = True
            Run(form, "Cmd_add_viasClick", form, EventArgs.Empty)
            Dim vias = d.OfKind("via").Skip(3).ToList()
            Assert.Equal(0, d.OpenTransactions)
            Assert.All(vias, Sub(v) Assert.True(v.Net = "GND" AndAlso d.ViaFits(v.Num("x"), v.Num("y"), 0.25, "GND", 1, 4)))
            Assert.All(vias.Where(Function(v) v.Num("y") > 12), Sub(v) Assert.Equal("True", v.Props("SHIELDS")))
            For Each p In {({7.45, 24.34}), ({8.55, 23.65}), ({20.51, 8.475}), ({21.14, 11.525}), ({45.45, 34.35})}
                Assert.Single(Near(p(0), p(1), 0.05))
            Next
            Assert.Empty(Near(40, 38.45, 0.3))
        End Using
    End Sub

    ''' <summary>A grid in the large pad, a ring in each round pad (each its own pin) and a centre via in a small pad.</summary>
    <Fact>
    Public Sub AddViasToPads_GridRingOrCentreVia()
        Using form = Start(), w As New ModalWatcher
            SelectOnly("pin", Function(p) {"J1.2", "J1.3", "ATP1.1", "U1.2"}.Contains(p.Str("comp") & "." & p.Str("name")))
            Run(form, "cmd_add_vias_to_pad_Click", form, EventArgs.Empty)
            Assert.Equal(24, Near(50, 16, 2).Count)
            Assert.Equal(8, Near(50, 10, 0.6).Count)
            Assert.Equal(8, Near(30, 33, 0.6).Where(Function(v) v.Net = "SIG1").Count)
            Assert.Single(Near(12, 17, 0.01))
            Assert.Equal(0, StandIn.Design.Current.OpenTransactions)
        End Using
    End Sub

    <Fact>
    Public Sub AddViasToRouteBorder_LoopsInsideTheBorder()
        Using form = Start(), w As New ModalWatcher
            Ctl(form, "txt_x").Text = "5"
            Run(form, "Cmd_add_vias_to_route_borderClick", form, EventArgs.Empty)
            Dim vias = StandIn.Design.Current.OfKind("via").Skip(3).ToList()
            Assert.Equal(38, vias.Count)
            Assert.All(vias, Sub(v) Assert.True({v.Num("x"), v.Num("y")}.Any(Function(c) {1.55, 38.45, 58.45}.Any(Function(e) Math.Abs(c - e) < 0.000001))))
        End Using
    End Sub

    ''' <summary>Loop outside and interior grid of the selected area, then the cavity loop on a click in the plane's cutout.</summary>
    <Fact>
    Public Sub AddViasToShape_LoopFillAndCavity()
        Using form = Start(), w As New ModalWatcher
            Ctl(form, "txt_x").Text = "3"
            Ctl(form, "chk_via_loop").Checked = True
            Ctl(form, "rb_outside_loop").Checked = True
            Ctl(form, "chk_fill_shape_interior").Checked = True
            Ctl(form, "txt_spacing_x").Text = "2"
            Ctl(form, "txt_spacing_y").Text = "2"
            Run(form, "cmd_add_vias_to_shape_Click", form, EventArgs.Empty)
            Dim shape = Near(40, 35.5, 5.3)
            Assert.Equal(18, shape.Count)
            Assert.Equal(8, shape.Where(Function(v) v.Num("x") Mod 2 = 1 AndAlso v.Num("y") Mod 2 = 1).Count)
            Ctl(form, "chk_via_loop").Checked = False
            Ctl(form, "chk_fill_shape_interior").Checked = False
            Ctl(form, "chk_cavity_loop").Checked = True
            Run(form, "cmd_add_vias_to_shape_Click", form, EventArgs.Empty)
            Dim ignored = New MGCPCB.Gui(StandIn.Design.Current) With {.ActiveRouteLayer = 2}
            MGCPCB.Gui.MouseClick(25, 19)
            Assert.Equal(13, Near(25, 19, 5).Count)
            Assert.Equal("", w.AllText)
        End Using
    End Sub

    <Fact>
    Public Sub PlaneObstruct_AroundSelectedNetsOrAsksForATrace()
        Using form = Start(), w As New ModalWatcher
            Ctl(form, "txt_add_plane_obstruct_to_trace").Text = ""
            Ctl(form, "txt_add_plane_obstruct_to_trace").Text = "a"
            Assert.Equal("", Ctl(form, "txt_add_plane_obstruct_to_trace").Text)
            Ctl(form, "txt_add_plane_obstruct_to_trace").Text = "0.5"
            Run(form, "Cmd_add_plane_obstruct_to_traceClick", form, EventArgs.Empty)
            Dim obs = StandIn.Design.Current.OfKind("obstruct").ToList()
            Assert.Equal(3, obs.Count)
            Assert.Contains(obs(0).Points, Function(p) p(0) = 8.6 AndAlso p(1) = 29.4)
            SelectOnly("trace", Function(t) False)
            Run(form, "Cmd_add_plane_obstruct_to_traceClick", form, EventArgs.Empty)
            Assert.Contains("select at least 1 trace", w.AllText)
        End Using
    End Sub

    <Fact>
    Public Sub SoldermaskClearance_OnSurfaceTracesAndAreasWithItsWarnings()
        Using form = Start(), w As New ModalWatcher
            Run(form, "Cmd_add_sm_clearance_to_traceClick", form, EventArgs.Empty)
            Dim gfx = StandIn.Design.Current.OfKind("fabgfx").Where(Function(f) f.Num("fab") = 3).ToList()
            Assert.Equal(4, gfx.Count)
            Assert.Contains(gfx(0).Points, Function(p) Math.Abs(p(0) - 8.1254) < 0.0001 AndAlso Math.Abs(p(1) - 29.8746) < 0.0001)
            SelectOnly("trace", Function(t) t.Layer = 3)
            Run(form, "Cmd_add_sm_clearance_to_traceClick", form, EventArgs.Empty)
            SelectOnly("trace", Function(t) False)
            Run(form, "Cmd_add_sm_clearance_to_traceClick", form, EventArgs.Empty)
            Assert.Contains("not on the surface of the PCB", w.Messages(0))
            Assert.Contains("select at least one trace or conductive area", w.Messages(1))
        End Using
    End Sub

    ''' <summary>New property (saved), added to the selected via, selected and deleted after two Yes; a
    ''' cancelled (empty) name keeps that property, so new vias are tagged with it.</summary>
    <Fact>
    Public Sub ViaProperties_NewAddSelectDeleteAndEmptyName()
        Using form = Start(), w As New ModalWatcher
            Dim d = StandIn.Design.Current
            w.OnDialog = Sub(f) f.Controls.OfType(Of TextBox)().First().Text = "gnd stitch"
            Run(form, "cmd_add_new_property_Click", form, EventArgs.Empty)
            w.OnDialog = Nothing
            Assert.Equal("GND_STITCH", File.ReadAllLines(CStr(GetGlobal(Prog, "public_items", "via_props_path"))).Last())
            Run(form, "cmd_add_prop_to_existing_vias_Click", form, EventArgs.Empty)
            SelectOnly("via", Function(v) False)
            Run(form, "cmd_select_vias_with_property_Click", form, EventArgs.Empty)
            Assert.Equal({"3"}, d.OfKind("via").Where(Function(v) v.Selected AndAlso v.Props("GND_STITCH") = "True").Select(Function(v) v.Str("x")))
            w.Answer = DialogResult.Yes
            Run(form, "cmd_delete_vias_with_property_Click", form, EventArgs.Empty)
            Assert.Equal(2, d.OfKind("via").Count)
            w.Answer = DialogResult.Cancel
            Run(form, "cmd_add_new_property_Click", form, EventArgs.Empty)
            Ctl(form, "chk_add_via_property").Checked = True
            SelectOnly("pin", Function(p) p.Str("comp") = "U1" AndAlso p.Str("name") = "2")
            Run(form, "cmd_add_vias_to_pad_Click", form, EventArgs.Empty)
            Assert.Equal({"True"}, d.OfKind("via").Skip(2).Select(Function(v) v.Props("GND_STITCH")).Distinct())
        End Using
    End Sub

    <Fact>
    Public Sub SavePcb_WritesTheDesignBack()
        Using form = Start(), w As New ModalWatcher
            Run(form, "cmd_add_vias_to_pad_Click", form, EventArgs.Empty)
            Run(form, "cmd_save_pcb_Click", form, EventArgs.Empty)
            Assert.Equal(27, StandIn.Design.Load(StandIn.Design.Current.FilePath).OfKind("via").Count)
        End Using
    End Sub

    <Fact>
    Public Sub Help_ShowsItsText()
        Using form = Start(), w As New ModalWatcher
            Run(form, "Cmd_helpClick", form, EventArgs.Empty)
            Assert.Contains("click the 'GO' button", w.AllText)
        End Using
    End Sub

    <Fact>
    Public Sub DrcOnTopAndExit()
        Using form = Start(), w As New ModalWatcher
            Ctl(form, "rb_drc_off").Checked = True
            Assert.False(CBool(GetGlobal(Prog, "public_items", "drc_mode")))
            Ctl(form, "rb_drc_on").Checked = True
            Assert.True(CBool(GetGlobal(Prog, "public_items", "drc_mode")))
            Assert.True(form.TopMost)
            Ctl(form, "chk_always_on_top").Checked = False
            Assert.False(form.TopMost)
            Run(form, "Cmd_exitClick", form, EventArgs.Empty)
            Assert.True(CBool(GetGlobal(Prog, "public_items", "quit")))
            Assert.Null(form.mskeng)
        End Using
    End Sub
End Class
