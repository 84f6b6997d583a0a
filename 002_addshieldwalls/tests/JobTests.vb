''' <summary>One test per job of add_shield_walls, each started behind the licence checks on the sample design.</summary>
Public Class JobTests
    Private Shared ReadOnly Prog As Reflection.Assembly = ShieldWalls.Prog

    Private Shared Function Shields(kind As String) As List(Of StandIn.Item)
        Return StandIn.Design.Current.OfKind(kind).Where(Function(i) i.Props.ContainsKey("SHIELDS")).ToList()
    End Function

    ''' <summary>Touch mode puts solder mask, walls, conductive areas and obstructs, tagged SHIELDS.</summary>
    <Fact>
    Public Sub AddWalls_TouchMode_PutsShieldObjects()
        Using w As New ModalWatcher With {.Answer = DialogResult.No}, form = ShieldWalls.Start()
            StandIn.Design.Current.Add(StandIn.Design.ParseLine("via" & vbTab & "x=30.3" & vbTab & "y=14" & vbTab & "padstack=VIA_0.5_0.25" & vbTab & "net=SIG1" & vbTab & "start=1" & vbTab & "end=4"))
            For Each half In {"36,14 46,14 46,26", "46,26 36,26 36,14"}
                StandIn.Design.Current.Add(StandIn.Design.ParseLine("userlayergfx" & vbTab & "userlayer=RF_WALLS_INTERNAL" & vbTab & "width=0.5" & vbTab & "pts=" & half))
            Next
            Run(form, "Cmd_add_wallClick", form, EventArgs.Empty)
            Assert.NotEmpty(Shields("fabgfx"))
            Assert.False(Shields("fabgfx").Any(Function(f) Covers(f, 41, 20)))
            Assert.All(Shields("fabgfx"), Sub(f) Assert.Equal(1, f.Num("side")))
            Assert.NotEmpty(Shields("userlayergfx"))
            Assert.All(Shields("userlayergfx"), Sub(g) Assert.Equal("RF_WALLS", g.Str("userlayer")))
            Assert.All(Shields("area"), Sub(a) Assert.Equal(("GND", 1), (a.Net, a.Layer)))
            Assert.Equal(Shields("area").Count, Shields("placeobstruct").Count)
            ' The wall at x = 30 is cut where SIG1 crosses it (y = 30), at the cleared gap (y = 18..22)
            ' and beside the SIG1 via at 30.3, 14; the closed wall (36..46, 14..26) keeps its inside open.
            Dim inWall = Function(x As Double, y As Double) Shields("area").Any(Function(a) Covers(a, x, y))
            Assert.Equal({True, False, False, False, False}, {inWall(30, 25), inWall(30, 30), inWall(30, 20), inWall(30.2, 14), inWall(41, 20)})
            ' On the output layer: the external walls along all four sides, the inside wall and the boss.
            Dim onOutput = Function(x As Double, y As Double) Shields("userlayergfx").Any(Function(g) Covers(g, x, y))
            Assert.All({onOutput(0.5, 20), onOutput(59.5, 20), onOutput(30, 0.5), onOutput(30, 39.5), onOutput(30, 25), onOutput(6, 5)}, Sub(b) Assert.True(b))
        End Using
    End Sub

    ''' <summary>True when x, y lies in the object's outline and in none of its cutouts (circles too).</summary>
    Private Shared Function Covers(it As StandIn.Item, x As Double, y As Double) As Boolean
        Dim inside = Function(pts As List(Of Double())) New MGCPCB.Geometry(it.Owner, pts).IsPointEnclosed(x, y)
        Return inside(it.Points) AndAlso Not it.Cutouts.Any(inside)
    End Function

    ''' <summary>Adds a SHIELDS-tagged square (x, y to x + 4, y + 4) of the kind to the running design.</summary>
    Private Shared Function PutShield(kind As String, x As Double, y As Double) As StandIn.Item
        Dim it As New StandIn.Item(kind) With {.Layer = 1}
        it.Points = New List(Of Double()) From {New Double() {x, y, 0}, New Double() {x + 4, y, 0}, New Double() {x + 4, y + 4, 0}, New Double() {x, y + 4, 0}, New Double() {x, y, 0}}
        it.Props("SHIELDS") = "True"
        If kind = "area" Then it.Net = "GND"
        If kind = "fabgfx" Then it.SetAttr("fab", CInt(MGCPCB.EPcbFabricationType.epcbFabSoldermask)) : it.SetAttr("side", 1)
        If kind = "userlayergfx" Then it.Attrs("userlayer") = "RF_WALLS"
        Return StandIn.Design.Current.Add(it)
    End Function

    ''' <summary>Answers a file dialog with the file path (typed in and Open/Save pressed).</summary>
    Private Shared Function PickFile(file As String) As Action(Of Form)
        Return Sub(f)
                   Dim dlg = TryCast(f.GetType().GetField("owner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(f), FileDialog)
                   If dlg Is Nothing Then Return
                   CType(Field(dlg, "fileNameComboBox"), ComboBox).Text = file
                   GetType(FileDialog).GetMethod("OnClickOpenSaveButton", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(dlg, {Nothing, EventArgs.Empty})
               End Sub
    End Function

    Private Shared Function Wall() As StandIn.Item
        Return StandIn.Design.Current.OfKind("userlayergfx").First(Function(g) g.Str("userlayer") = "RF_WALLS_INTERNAL")
    End Function

    ''' <summary>Go-through mode puts walls, obstructs and solder mask, then the drill dialog
    ''' puts the inside contours.</summary>
    <Fact>
    Public Sub AddWalls_GoThroughMode_PutsWallsThenContoursWithTheChosenDrill()
        Using w As New ModalWatcher With {.Answer = DialogResult.No}, form = ShieldWalls.Start()
            Field(form, "rb_shields_go_through").Checked = True
            Wall().Selected = True
            Run(form, "Cmd_add_wallClick", form, EventArgs.Empty)
            Dim d = StandIn.Design.Current
            Assert.Single(d.OfKind("userlayergfx").Where(Function(g) g.Str("userlayer") = "RF_WALLS"))
            Assert.Equal(CInt(MGCPCB.EPcbObstructType.epcbObstructTraceVia), CInt(d.OfKind("obstruct").Single().Num("type")))
            ' Half the wall (10 mils), route clearance (10) and cutout clearance (30) each side of x = 30.
            Assert.Equal(28.73, d.OfKind("obstruct").Single().Points.Min(Function(p) p(0)), 2)
            Assert.Equal({1.0, 512.0}, d.OfKind("fabgfx").Where(Function(f) f.Num("fab") = 3).Select(Function(f) f.Num("side")).OrderBy(Function(x) x).ToArray())
            Dim dlg = Application.OpenForms.OfType(Of add_shield_walls.frm_get_hole_name)().Single()
            Assert.Equal({"Contour 0.5mm", "Rnd 1.0mm"}, CType(Field(dlg, "cbo_holes"), ComboBox).Items.Cast(Of String)().ToArray())
            Field(dlg, "cbo_holes").Text = "Rnd 1.0mm"
            dlg.Cmd_okClick(dlg, EventArgs.Empty)
            ' The contours are put on a worker thread.
            Dim until = Now.AddSeconds(10)
            While d.OfKind("contour").Count = 0 AndAlso Now < until
                Threading.Thread.Sleep(50)
            End While
            Assert.Equal("Rnd 1.0mm", d.OfKind("contour").Single().Str("hole"))
        End Using
    End Sub

    ''' <summary>A wall across the board outline (with an inside wall): the outline and route
    ''' border are put anew around the wall's cutout, with a solder mask ring along the new outline.</summary>
    <Fact>
    Public Sub AddWalls_GoThroughAcrossTheOutline_PutsNewOutlineAndRouteBorder()
        Using w As New ModalWatcher With {.Answer = DialogResult.No}, form = ShieldWalls.Start()
            Field(form, "rb_shields_go_through").Checked = True
            Dim d = StandIn.Design.Current
            Wall().Selected = True
            Dim across As New StandIn.Item("userlayergfx") With {.Selected = True, .Points = New List(Of Double()) From {New Double() {10, 30, 0}, New Double() {10, 45, 0}}}
            across.Attrs("userlayer") = "RF_WALLS_INTERNAL"
            d.Add(across)
            Run(form, "Cmd_add_wallClick", form, EventArgs.Empty)
            Dim outline = d.OfKind("boardoutline").Single().Points
            Assert.False(StandIn.Geo.InPolygon(outline, 10, 39.5))
            Assert.True(StandIn.Geo.InPolygon(outline, 30, 39.5))
            Assert.False(StandIn.Geo.InPolygon(d.OfKind("routeborder").Single().Points, 30, 39.9))
            Dim ring = d.OfKind("fabgfx").Where(Function(f) f.Num("fab") = 3).ToList()
            Assert.Equal({1.0, 512.0}, ring.Select(Function(f) f.Num("side")).OrderBy(Function(x) x).ToArray())
            Assert.True(New MGCPCB.Geometry(d, ring(0).Points).IsClosed())
        End Using
    End Sub

    ''' <summary>External walls along the board outline (copper band inside the route border,
    ''' solder mask to the edge).</summary>
    <Fact>
    Public Sub ExternalWalls_AlongTheBoardOutline()
        Using w As New ModalWatcher With {.Answer = DialogResult.No}, form = ShieldWalls.Start()
            StandIn.Design.Current.Add(StandIn.Design.ParseLine("trace" & vbTab & "layer=1" & vbTab & "net=GND" & vbTab & "width=0.2" & vbTab & "pts=20,0.5 20,3"))
            Run(form, "cmd_add_touch_shields_to_board_outline_Click", form, EventArgs.Empty)
            ' A band just inside the route border (1 mm in from the edge), open in the middle, not
            ' cut at the chassis net's (GND) trace.
            Dim area = Shields("area").Single()
            Assert.Equal(("GND", 1), (area.Net, area.Layer))
            Assert.Equal({True, False, True}, {Covers(area, 30, 1.3), Covers(area, 30, 20), Covers(area, 20, 1.3)})
            Assert.True(Covers(Shields("placeobstruct").Single(), 30, 1.3))
            Assert.True(Shields("fabgfx").Any(Function(f) Covers(f, 30, 0.5)))
        End Using
    End Sub

    ''' <summary>Overlapping SHIELDS areas, solder mask and obstructs are merged and put back.</summary>
    <Fact>
    Public Sub CombineShapes_MergesEachKindOfShieldObject()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            For Each k In {"area", "fabgfx", "placeobstruct"}
                PutShield(k, 10, 20)
                PutShield(k, 12, 22)
                ' Eight squares merge into a ring round the hole 34..36, 9..11.
                For Each xy In {(30, 5), (33, 5), (36, 5), (36, 8), (36, 11), (33, 11), (30, 11), (30, 8)}
                    PutShield(k, xy.Item1, xy.Item2)
                Next
                ' A shield with a cutout of its own (51..52, 6..7).
                PutShield(k, 50, 5).Cutouts.Add(New List(Of Double()) From {New Double() {51, 6, 0}, New Double() {52, 6, 0}, New Double() {52, 7, 0}, New Double() {51, 7, 0}, New Double() {51, 6, 0}})
            Next
            Run(form, "cmd_combine_shapes_Click", form, EventArgs.Empty)
            For Each k In {"area", "fabgfx", "placeobstruct"}
                Dim merged = Shields(k).Single(Function(s) Covers(s, 11, 21))
                Assert.True(Covers(merged, 15, 25), k)
                ' The ring's hole is cut out of the ring alone; the cutout stays open.
                Assert.Empty(merged.Cutouts)
                Dim covered = Function(x As Double, y As Double) Shields(k).Any(Function(s) Covers(s, x, y))
                Assert.Equal({True, False, True, False}, {covered(31, 10), covered(35, 10), covered(53, 8), covered(51.5, 6.5)})
            Next
            Assert.All(Shields("area"), Sub(a) Assert.Equal("GND", a.Net))
        End Using
    End Sub

    ''' <summary>Every SHIELDS object goes; the others stay.</summary>
    <Fact>
    Public Sub DeleteShieldObjects_RemovesOnlyTaggedObjects()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            Dim d = StandIn.Design.Current
            Dim before = d.OfKind("area").Count
            For Each k In {"area", "fabgfx", "placeobstruct", "userlayergfx"}
                PutShield(k, 10, 20)
            Next
            Run(form, "cmd_delete_shield_objects_Click", form, EventArgs.Empty)
            Assert.Empty(d.Items.Where(Function(i) i.Props.ContainsKey("SHIELDS") AndAlso i.Kind <> "via"))
            Assert.Equal(before, d.OfKind("area").Count)
        End Using
    End Sub

    ''' <summary>Without a selected circle a message; with one the selected wall is split
    ''' around it by the gate opening plus the wall thickness.</summary>
    <Fact>
    Public Sub RemoveGates_SplitsTheSelectedWallAtTheCircle()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            Dim d = StandIn.Design.Current
            Wall().Selected = True
            Run(form, "Cmd_remove_gatesClick", form, EventArgs.Empty)
            Assert.Contains("You must select at least one circle", w.AllText)
            Dim circle As New StandIn.Item("userlayergfx") With {.Selected = True, .Points = New List(Of Double()) From {New Double() {30.5, 20, 0}, New Double() {30, 20, -0.5}, New Double() {30.5, 20, 0}}}
            circle.Attrs("userlayer") = "RF_WALLS_INTERNAL"
            d.Add(circle)
            Run(form, "Cmd_remove_gatesClick", form, EventArgs.Empty)
            ' Gate opening 30 mils plus wall thickness 20 mils: 1.27 mm around y = 20.
            Dim ends = d.OfKind("userlayergfx").Where(Function(g) g.Str("userlayer") = "RF_WALLS_INTERNAL" AndAlso g IsNot circle).Select(Function(g) String.Join(" ", g.Points.Select(Function(p) p(0).ToString("0.###") & "," & p(1).ToString("0.###")))).ToArray()
            Assert.Equal({"30,5 30,19.365", "30,20.635 30,35"}, ends)
            ' A path that starts with an arc has no straight segment at its start: it stays whole.
            For Each it In d.Items
                it.Selected = False
            Next
            Dim arc_path As New StandIn.Item("userlayergfx") With {.Selected = True, .Points = New List(Of Double()) From {New Double() {30, 5, 0}, New Double() {32, 5, -2}, New Double() {34, 5, 0}, New Double() {34, 20, 0}}}
            arc_path.Attrs("userlayer") = "RF_WALLS_INTERNAL"
            d.Add(arc_path)
            circle.Selected = True
            circle.Points = New List(Of Double()) From {New Double() {30, 5, 0}, New Double() {29.5, 5, -0.5}, New Double() {30, 5, 0}}
            Run(form, "Cmd_remove_gatesClick", form, EventArgs.Empty)
            Assert.True(d.Contains(arc_path))
        End Using
    End Sub

    ''' <summary>The corner of a selected path gets a bend of the bend radius (25 mils); a vertex in a straight run gets none.</summary>
    <Fact>
    Public Sub AddCurvesToPath_RoundsTheCorner()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            Dim d = StandIn.Design.Current
            Dim path As New StandIn.Item("userlayergfx") With {.Selected = True, .Points = New List(Of Double()) From {New Double() {40, 5, 0}, New Double() {45, 5, 0}, New Double() {50, 5, 0}, New Double() {50, 15, 0}}}
            path.Attrs("userlayer") = "RF_WALLS_INTERNAL"
            path.SetAttr("width", 0.5)
            d.Add(path)
            Run(form, "Cmd_add_curves_to_pathClick", form, EventArgs.Empty)
            Assert.False(d.Contains(path))
            Dim bent = d.OfKind("userlayergfx").Last()
            Assert.Equal(("RF_WALLS_INTERNAL", 0.5), (bent.Str("userlayer"), bent.Num("width")))
            Dim pts = bent.Points.Select(Function(p) String.Join(",", p.Select(Function(v) v.ToString("0.###")))).ToList()
            ' From the start past the straight-through vertex to the first tangent point, the arc's
            ' centre (radius negative: a left turn), the second tangent point, on to the end.
            Assert.Equal({"40,5,0", "45,5,0", "49.365,5,0", "49.365,5.635,-0.635", "50,5.635,0", "50,15,0"}, pts.ToArray())
        End Using
    End Sub

    ''' <summary>The board outline saved to a file comes back from it.</summary>
    <Fact>
    Public Sub SaveAndRestoreBoardOutline_BringsTheOutlineBack()
        Dim file = Path.Combine(Path.GetTempPath(), "outline_" & Guid.NewGuid().ToString("N") & ".txt")
        Using w As New ModalWatcher With {.OnDialog = PickFile(file)}, form = ShieldWalls.Start()
            Dim d = StandIn.Design.Current
            Run(form, "Cmd_save_board_outlineClick", form, EventArgs.Empty)
            Assert.Equal(5, IO.File.ReadAllLines(file).Length)
            d.OfKind("boardoutline").Single().Points = New List(Of Double()) From {New Double() {0, 0, 0}, New Double() {1, 0, 0}, New Double() {0, 1, 0}, New Double() {0, 0, 0}}
            Run(form, "Cmd_restore_board_outlineClick", form, EventArgs.Empty)
            Assert.Equal("0,0 60,0 60,40 0,40 0,0", String.Join(" ", d.OfKind("boardoutline").Single().Points.Select(Function(p) p(0) & "," & p(1))))
        End Using
    End Sub

    ''' <summary>The design is saved in place.</summary>
    <Fact>
    Public Sub SavePcb_WritesTheDesignBack()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            PutShield("area", 10, 20)
            Run(form, "cmd_save_pcb_Click", form, EventArgs.Empty)
            Dim saved = StandIn.Design.Load(StandIn.Design.Current.FilePath)
            Assert.Single(saved.OfKind("area").Where(Function(a) a.Props.ContainsKey("SHIELDS")))
            Assert.NotNull(saved.Find("userlayer", "RF_WALLS_CLEAR_2"))
        End Using
    End Sub

    ''' <summary>The conductive areas under a mounting hole get a cutout over it.</summary>
    <Fact>
    Public Sub ClearMountingHoles_CutsTheAreasOverEachHole()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            Dim plane = StandIn.Design.Current.OfKind("area").First(Function(a) a.Layer = 2)
            ' Two areas that reach into the hole's clearance from either side, the right one round (centre 8, 35, r 2.5).
            Dim left = PutShield("area", -0.4, 33), right = StandIn.Design.Current.Add(StandIn.Design.ParseLine("area" & vbTab & "layer=1" & vbTab & "net=GND" & vbTab & "pts=10.5,35 8,35,2.5 10.5,35"))
            Run(form, "cmd_clear_mtg_holes_Click", form, EventArgs.Empty)
            ' MH1 at 5, 35: drill 2 mm, grown by 0.5 mm.
            Assert.Equal({False, False, True}, {Covers(plane, 5, 35), Covers(plane, 5 + 1.4, 35), Covers(plane, 5 + 1.6, 35)})
            Assert.Equal({False, False}, {Covers(left, 3.55, 35), Covers(right, 6.45, 35)})
        End Using
    End Sub

    ''' <summary>The settings boxes, check boxes, radios and layer lists set what the jobs
    ''' read; hover help shows in the status line.</summary>
    <Fact>
    Public Sub Settings_SetWhatTheJobsRead()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            Dim g = Function(name As String) GetGlobal(Prog, "mod_public_items", name)
            Field(form, "txt_wall_thickness").Text = "abc"
            Assert.Equal("", Field(form, "txt_wall_thickness").Text)
            Field(form, "txt_wall_thickness").Text = "0.7"
            Field(form, "chk_disable_via_removal").Checked = True
            Field(form, "chk_disable_trace_removal").Checked = True
            Field(form, "rb_shields_go_through").Checked = True
            Assert.Equal({0.7, False, False, 1}, {g("wall_thickness"), g("via_removal"), g("trace_removal"), g("shield_mode")})
            Field(form, "rb_shields_touch").Checked = True
            Field(form, "rb_bottom_shield").Checked = True
            Assert.Equal((0, 1), (CInt(g("shield_mode")), CInt(g("shield_side"))))
            ' The bottom side takes the clear layer's "_2" twin.
            Assert.Equal("RF_WALLS_CLEAR_2", Field(form, "cbo_rf_walls_clear_userlayer").Text)
            ' Back to go-through: the route border offset and cutout clearance come back (20, 30 mils).
            Field(form, "rb_shields_go_through").Checked = True
            Assert.Equal({0.508, 0.762}, {CDbl(g("route_border_offset")), CDbl(g("cutout_clearance"))})
            CType(Field(form, "cbo_rf_walls_output_userlayer"), ComboBox).SelectedItem = "a22"
            Assert.Equal("a22", g("rf_walls_output_userlayer"))
            Run(form, "lbl_wall_thickness_MouseEnter", form, EventArgs.Empty)
            Assert.Equal("Thickness of shield walls in the internal areas of the board.", Field(form, "lbl_status").Text)
            Run(form, "lbl_wall_thickness_MouseLeave", form, EventArgs.Empty)
            Assert.Equal("Loading PCB data is complete.  Ready to proceed. ", Field(form, "lbl_status").Text)
        End Using
    End Sub

    ''' <summary>Keep on top follows its check box; Quit closes the window.</summary>
    <Fact>
    Public Sub KeepOnTopAndQuit()
        Using w As New ModalWatcher, form = ShieldWalls.Start()
            Assert.True(form.TopMost)
            Field(form, "chk_topmost").Checked = False
            Assert.False(form.TopMost)
            form.Cmd_quitClick(form, EventArgs.Empty)
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub AddWalls_BadSmoothingFactorOrUnknownNet_Refuses()
        Using w As New ModalWatcher With {.Answer = DialogResult.No}, form = ShieldWalls.Start()
            Field(form, "txt_smoothing_factor").Text = "x"
            form.add_walls()
            Field(form, "txt_smoothing_factor").Text = "2"
            Field(form, "cbo_select_chassis_net").Text = "NO_SUCH_NET"
            form.add_walls()
            Assert.Contains("Invalid Smoothing Factor", w.Messages(0))
            Assert.Contains("the selected net can't be found", w.Messages(1))
            Assert.Empty(Shields("area"))
            ' Go-through mode asks for a missing output user layer; no answer ends the job.
            Field(form, "cbo_select_chassis_net").Text = "GND"
            Field(form, "rb_shields_go_through").Checked = True
            Wall().Selected = True
            SetGlobal(Prog, "mod_public_items", "rf_walls_output_userlayer", "NO_SUCH_LAYER")
            form.add_walls()
            Assert.Equal("No userlayer given.", Field(form, "lbl_status").Text)
        End Using
    End Sub
End Class
