''' <summary>Each job of place_designators, behind the licence checks, on the sample design.</summary>
Public Class JobTests
    Implements IDisposable
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(place_designators.Main_Form).Assembly

    Private ReadOnly support As String = Path.Combine(Application.StartupPath, "support_files")
    Private ReadOnly madeSupport As Boolean

    ''' <summary>The program reads support_files\config.txt beside the running program (here the runner's folder).</summary>
    Public Sub New()
        madeSupport = Not File.Exists(Path.Combine(support, "config.txt"))
        If madeSupport Then
            Directory.CreateDirectory(support)
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "support_files", "config.txt"), Path.Combine(support, "config.txt"))
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If madeSupport Then Directory.Delete(support, True)
    End Sub

    ''' <summary>What the Shown start-up leaves after the connect (which the licence refuses here).</summary>
    Private Shared Function Started() As place_designators.Main_Form
        LoadDesign("sample")
        Dim app As New MGCPCB.Application
        SetGlobal(Prog, "CadAutomation", "CadApplication", app)
        SetGlobal(Prog, "CadAutomation", "ActiveDocument", app.ActiveDocument)
        Dim home = Path.Combine(Path.GetTempPath(), "sddhome_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(home, "Font"))
        place_designators.Module_Public_Items.sdd_home = home
        Dim form As place_designators.Main_Form = GetGlobal(Prog, "AddinForms", "MainForm")
        Dim h = form.Handle
        Run(form, "list_fonts")
        Assert.True(form.setup_initial_values())
        form.get_reflist_to_show(app.ActiveDocument.Components(MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbComponentType.epcbCompAll, MGCPCB.EPcbCelltype.epcbCelltypePackage, ""))
        With app.ActiveDocument
            place_designators.Module_Public_Items.board_geom = .BoardOutline.Geometry
            place_designators.Module_Public_Items.PcbGui = app.Gui
            place_designators.Module_Public_Items.view = .ActiveView
            place_designators.Module_Public_Items.Display = .ActiveView.DisplayControl
        End With
        place_designators.Module_Public_Items.gap = 2.0
        ' As a fresh start leaves them (other tests of this process may have changed them).
        place_designators.Module_Public_Items.avoid_nets = False
        place_designators.Module_Public_Items.quadrant_only = False
        place_designators.Module_Public_Items.one_comp = False
        place_designators.Module_Public_Items.set_error_file_path()
        CType(Field(form, "ctrl_scan_steps"), NumericUpDown).Value = 5
        For Each c In {"rb_all_designators", "rb_silk_all_refdes", "chk_lock_when_placed"}
            Check(form, c)
        Next
        Return form
    End Function

    ''' <summary>Pumps the window messages until the worker thread's last status shows.</summary>
    Private Shared Sub WaitFor(form As Form, done As Func(Of Boolean))
        Dim sw = Stopwatch.StartNew()
        While Not done() AndAlso sw.Elapsed.TotalSeconds < 60
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(done(), "timed out")
    End Sub

    Private Shared Function Status(form As Form) As String
        Return CType(Field(form, "StatusLabel"), Label).Text
    End Function

    Private Shared Function Doc() As MGCPCB.Document
        Return CType(GetGlobal(Prog, "CadAutomation", "ActiveDocument"), MGCPCB.Document)
    End Function

    ''' <summary>The fabrication text line of a part: fab 1 assembly, 2 silkscreen.</summary>
    Private Shared Function Fab(refdes As String, kind As Integer) As StandIn.Item
        Return StandIn.Design.Current.OfKind("fabtext").First(Function(i) i.Str("comp") = refdes AndAlso i.Num("fab") = kind)
    End Function

    Private Shared Function FixList(form As Form) As String()
        Return CType(Field(form, "lst_need_to_fix"), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>Moves the test point ATP1 (and its outline) past the board's right edge (x 60).</summary>
    Private Shared Sub AtpOffBoard()
        StandIn.Design.Current.OfKind("component").First(Function(i) i.Str("refdes") = "ATP1").SetAttr("x", 70)
        StandIn.Design.Current.OfKind("placementoutline").First(Function(i) i.Str("comp") = "ATP1").Points = StandIn.Design.ParsePoints("69,32 71,32 71,34 69,34 69,32")
    End Sub

    Private Shared Function Click(f As Form, handler As String) As Object
        Return Run(f, handler, f, EventArgs.Empty)
    End Function

    <Fact>
    Public Sub StartUp_ErrorFileBesideDesign_MissingConfigOrNotANumberGetsItsMessage()
        Using w As New ModalWatcher, form = Started()
            Assert.Equal(Doc().Path & "\Place_Designators_Error_Log.txt", place_designators.Module_Public_Items.error_file_path)
            Dim config = Path.Combine(support, "config.txt")
            Dim good = File.ReadAllText(config)
            Try
                File.WriteAllText(config, good.Replace("silklfactor~1.2", "silklfactor~abc"))
                Assert.False(form.setup_initial_values())
                Assert.Contains("silklfactor which should be a number: abc but is not", w.AllText)
                File.Delete(config)
                Assert.False(form.setup_initial_values())
                Assert.Contains("The startup.txt file normally found at: " & Application.StartupPath & "\support_files\config.txt", w.AllText)
            Finally
                File.WriteAllText(config, good)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub PlaceAssyRefdes_CentresSizesTurnsInOutline_FailuresToFixListAndErrorFile_StopEndsRun()
        Using w As New ModalWatcher, form = Started()
            ' ATP1 moved off the board: no place for its text is found.
            AtpOffBoard()
            ' Stop before the run: the run ends at its first check and moves nothing.
            Click(form, "HandleStopRequested")
            form.place_assy_refdes()
            Assert.Equal("PROCESS TERMINATED BY USER", Status(form))
            Assert.Equal(13.0, Fab("U1", 1).Num("y"))
            Click(form, "Cmd_place_assy_refdesClick")
            WaitFor(form, Function() Doc().CurrentUnit <> MGCPCB.EPcbUnit.epcbUnitMils)
            Assert.Equal("1 REQUIRE FURTHER ATTENTION.", Status(form))
            ' U1 (6 x 10 mm) is taller than wide: text turned to 90, centred, 60 mils high, Arial.
            Dim u1 = Fab("U1", 1)
            Assert.Equal({90.0, 1.524, 10.0, 13.0}, {u1.Num("orient"), Math.Round(u1.Num("height"), 3), Math.Round(u1.Num("x"), 3), u1.Num("y")})
            Assert.Equal("Arial", u1.Str("font"))
            ' J1's assembly outline graphic (a polygon, 49..51 x 15..19) fills its centre: the text shrinks to 35 mils, level, in
            ' the strip of J1's outline (x 48..52) left of it; where in the strip comes from the text's measured width.
            Dim j1 = Fab("J1", 1)
            Assert.Equal({0.0, 0.889, 17.0}, {j1.Num("orient"), Math.Round(j1.Num("height"), 3), j1.Num("y")})
            Assert.InRange(j1.Num("x"), 48.0, 49.0)
            Assert.Equal(10 * 0.0254, Fab("ATP1", 1).Num("height"), 4)
            Assert.Equal({"ATP1"}, FixList(form))
            Assert.Contains("ATP1", File.ReadAllText(place_designators.Module_Public_Items.error_file_path))
            Assert.Equal(MGCPCB.EPcbUnit.epcbUnitMM, Doc().CurrentUnit)
        End Using
    End Sub

    <Fact>
    Public Sub PlaceSilkRefdes_BesideParts_ClearOfAvoidedNetClass_Locked_StopEndsRun()
        Using w As New ModalWatcher, form = Started()
            ' An RF_50 trace where U1's text would go first (left of the part), a pad where it would go next (right).
            StandIn.Design.Current.Add(StandIn.Design.ParseLine("trace" & vbTab & "layer=1" & vbTab & "net=RF1" & vbTab & "width=0.2" & vbTab & "pts=6,11 6,15"))
            StandIn.Design.Current.Add(StandIn.Design.ParseLine("pin" & vbTab & "comp=Q1" & vbTab & "name=3" & vbTab & "x=14.5" & vbTab & "y=13" & vbTab & "padstack=SMD_RND_2"))
            Dim classes = CType(Field(form, "chklist_net_classes"), CheckedListBox)
            classes.SetItemChecked(classes.Items.IndexOf("RF_50"), True)
            Click(form, "OnAvoidNetclassesClick")
            CType(Field(form, "chk_move_check_all"), CheckBox).Checked = True
            ' ATP1 off the board, scans 0 past the part edge and 0 across: ATP1's text finds no place.
            AtpOffBoard()
            CType(Field(form, "MaxCrossDistBox"), TextBox).Text = "0"
            CType(Field(form, "DistPastPartEdgeBox"), TextBox).Text = "0"
            Click(form, "Cmd_stop_silkClick")
            form.place_silk_refdes()
            Assert.Equal("Silk auto place terminated by user", Status(form))
            Assert.Equal(20.0, Fab("U1", 2).Num("y"))
            Click(form, "Cmd_place_silk_refdesClick")
            WaitFor(form, Function() Doc().CurrentUnit <> MGCPCB.EPcbUnit.epcbUnitMils)
            Assert.Equal("Bottom complete; 1 designators need to be fixed manually", Status(form))
            Assert.Equal({"ATP1"}, FixList(form))
            For Each r In {"U1", "J1"}
                Dim t = Fab(r, 2)
                Assert.Equal("True", t.Props("COMPTEXT_MANUAL_POSITION"))
                Assert.Equal("Simplex", t.Str("font"))
                Dim outline = StandIn.Design.Current.OfKind("placementoutline").First(Function(i) i.Str("comp") = r).Bounds()
                ' Beside its part's outline.
                Assert.False(t.Num("x") > outline(0) AndAlso t.Num("x") < outline(2) AndAlso t.Num("y") > outline(1) AndAlso t.Num("y") < outline(3), r)
            Next
            ' Neither left nor right of U1, where the RF_50 trace and the pad are.
            Assert.True(Math.Abs(Fab("U1", 2).Num("y") - 13) > 2, Fab("U1", 2).Num("x") & "," & Fab("U1", 2).Num("y"))
        End Using
    End Sub

    <Fact>
    Public Sub LayerSetup_ForAssemblyThenSilkscreen_ShowsOnlyThatTopLayerSet()
        Using w As New ModalWatcher, form = Started()
            Dim display = Doc().ActiveView.DisplayControl
            Click(form, "Cmd_setup_assyClick")
            Assert.Equal(MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled, display.Visible("Assembly/Top"))
            Assert.Equal(MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled, display.Visible("BoardGeometry/SILKSCREEN_REFDES"))
            Click(form, "Cmd_setup_layers_for_silkClick")
            Assert.Equal(MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOffEnabled, display.Visible("Assembly/Top"))
            Assert.Equal(MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled, display.Visible("BoardGeometry/SILKSCREEN_TOP"))
            Assert.Equal(MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled, display.Visible("BoardGeometry/SILKSCREEN_REFDES"))
        End Using
    End Sub

    <Fact>
    Public Sub FixList_ZoomMarkFixedTryPlacingOnePart_SaveAndLoadAgree()
        Using w As New ModalWatcher, form = Started()
            Dim list = CType(Field(form, "lst_need_to_fix"), ListView)
            Dim lh = list.Handle
            place_designators.Module_Public_Items.txt_type = 2
            For Each r In {"U1", "J1", "GONE1"}
                form.add_list_item(r)
            Next
            ' Each new row saved the list; loading it gives the rows and the text type back.
            place_designators.Module_Public_Items.txt_type = 1
            list.Items.Clear()
            Run(form, "load_error_list")
            Assert.Equal({"U1", "J1", "GONE1"}, FixList(form))
            Assert.Equal(2, place_designators.Module_Public_Items.txt_type)
            ' Choosing J1 zooms to its outline (in mm).
            list.Items(1).Selected = True
            Click(form, "OnLocateFixItemClick")
            Assert.Equal({48.0, 8.0, 52.0, 26.0}, Doc().ActiveView.Extents)
            list.Items(1).Selected = False
            list.Items(0).Selected = True
            Click(form, "JumpToSelectedFixItem")
            Assert.Equal({"J1", "GONE1"}, FixList(form))
            list.Items(1).Selected = True
            Click(form, "SelectFixItemForMove")
            Assert.Contains("Component not found!", w.AllText)
            ' J1 alone is placed again, as silkscreen (the loaded text type).
            list.Items(1).Selected = False
            list.Items(0).Selected = True
            Click(form, "SelectFixItemForMove")
            WaitFor(form, Function() Status(form).StartsWith("Single refdes complete"))
            Assert.True(Fab("J1", 2).Props.ContainsKey("COMPTEXT_MANUAL_POSITION"))
            Assert.False(Fab("U1", 2).Props.ContainsKey("COMPTEXT_MANUAL_POSITION"))
        End Using
    End Sub

    <Fact>
    Public Sub LockSelected_UnlockSelected_UnlockAll()
        Using w As New ModalWatcher, form = Started()
            Fab("U1", 2).Selected = True
            Fab("J1", 2).Selected = True
            Fab("U1", 1).Selected = True
            Click(form, "LockSelectedClick")
            Assert.Equal({True, True, False, False}, {Fab("U1", 2), Fab("J1", 2), Fab("ATP1", 2), Fab("U1", 1)}.Select(Function(t) t.Props.ContainsKey("LOCKED")).ToArray())
            Fab("J1", 2).Selected = False
            Click(form, "UnlockSelectedClick")
            Assert.Equal({False, True}, {Fab("U1", 2), Fab("J1", 2)}.Select(Function(t) t.Props.ContainsKey("LOCKED")).ToArray())
            Click(form, "UnlockAllClick")
            Assert.False(Fab("J1", 2).Props.ContainsKey("LOCKED"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRefsWithHiddenBlockNames_DeletesOnlyThoseSilkTexts()
        Using w As New ModalWatcher, form = Started()
            Fab("J1", 2).Props("HIDDEN_BLOCK_NAME") = "BLK3"
            Click(form, "DeleteMarkedSilkTexts")
            Assert.Equal({"ATP1", "U1"}, StandIn.Design.Current.OfKind("fabtext").Where(Function(i) i.Num("fab") = 2).Select(Function(i) i.Str("comp")).OrderBy(Function(c) c).ToArray())
            Assert.Equal(3, StandIn.Design.Current.OfKind("fabtext").Count(Function(i) i.Num("fab") = 1))
            Assert.Equal("Done deleting refs", Status(form))
        End Using
    End Sub

    <Fact>
    Public Sub TestPointReportAndUserLayer_SelectPartsOfSelectedTexts()
        Using w As New ModalWatcher, form = Started()
            Click(form, "OnReportTestPointsClick")
            Assert.Equal("done", Status(form))
            Click(form, "OnPutTestPointNetsClick")
            Assert.NotNull(Doc().FindUserLayer("TP__PUNITS"))
            Assert.True(Doc().ActiveView.DisplayControl.UserLayer("TP__PUNITS"))
            Fab("ATP1", 2).Selected = True
            Fab("J1", 1).Selected = True
            Click(form, "SelectFabricationTextComponents")
            Assert.Equal({"ATP1", "J1"}, StandIn.Design.Current.OfKind("component").Where(Function(i) i.Selected).Select(Function(i) i.Str("refdes")).OrderBy(Function(c) c).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Options_NumberChecks_Lists_KeepOnTop_Quit()
        Using w As New ModalWatcher, form = Started()
            ' A factor box clears on a non-number; the stroke factor and aspect ratio go back to the last good value.
            form.txt_assylfactor.Text = "1.5"
            form.txt_assylfactor.Text = "x"
            Assert.Equal({"", "1.5"}, {form.txt_assylfactor.Text, CStr(place_designators.Module_Public_Items.assylfactor)})
            form.txt_stroke_factor.Text = "0.2"
            form.txt_stroke_factor.Text = "y"
            Assert.Equal({"0.2", "0.2"}, {form.txt_stroke_factor.Text, CStr(place_designators.Module_Public_Items.stroke_factor)})
            form.txt_aspect_ratio.Text = "z"
            Assert.Equal("0.8", form.txt_aspect_ratio.Text)
            CType(Field(form, "ctrl_scan_steps"), NumericUpDown).Value = 3
            Assert.Equal(3, place_designators.Module_Public_Items.scan_steps)
            CType(Field(form, "chk_quadrants_only"), CheckBox).Checked = True
            Assert.True(place_designators.Module_Public_Items.quadrant_only)
            ' Move all, then preserve U: U leaves the move list.
            Dim move = CType(Field(form, "chklst_move"), CheckedListBox), keep = CType(Field(form, "chklst_preserve"), CheckedListBox)
            CType(Field(form, "chk_move_check_all"), CheckBox).Checked = True
            form.modify_reflist_to_show()
            keep.SetItemChecked(keep.Items.IndexOf("U"), True)
            form.modify_reflist_to_preserve()
            Assert.False(move.GetItemChecked(move.Items.IndexOf("U")))
            Assert.Equal({"U"}, place_designators.Module_Public_Items.reflist_to_preserve.Cast(Of String)().ToArray())
            Assert.DoesNotContain("U", place_designators.Module_Public_Items.reflist_to_move.Cast(Of String)())
            CType(Field(form, "chk_keep_on_top"), CheckBox).Checked = True
            Assert.True(form.TopMost)
            Click(form, "Cmd_quitClick")
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    ''' <summary>The main form's Interactive button (assembly) opens the dialog on the shared main form.</summary>
    Private Shared Function Interactive(form As place_designators.Main_Form) As place_designators.assyref_interactive
        SetGlobal(Prog, "AddinForms", "MainForm", form)
        Click(form, "Cmd_interactiveClick")
        Return form.interactive_tweak_dlg
    End Function

    Private Shared Sub Check(f As Form, box As String, Optional value As Boolean = True)
        Dim c = Field(f, box)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = value Else CType(c, CheckBox).Checked = value
    End Sub

    <Fact>
    Public Sub InteractiveGo_FormatsAndPlacesSelectedPartsTexts_NonNumericSizeGetsMessage()
        Using w As New ModalWatcher, form = Started(), dlg = Interactive(form)
            StandIn.Design.Current.OfKind("component").First(Function(i) i.Str("refdes") = "U1").Selected = True
            Check(dlg, "rb_bottom")
            Check(dlg, "rb_txt_vertical")
            Click(dlg, "Cmd_goClick")
            Dim t = Fab("U1", 1)
            Assert.Equal({"Arial", "90", "0", "1"}, {t.Str("font"), t.Str("orient"), t.Str("mirror"), t.Str("hjust")})
            Assert.Equal(1.524, t.Num("height"), 3)
            ' Below U1's outline (y 8..18), centred on it; how far below comes from the text's measured length.
            Assert.Equal(10.0, t.Num("x"), 3)
            Assert.True(t.Num("y") < 8, CStr(t.Num("y")))
            Assert.Equal(20.0, Fab("J1", 1).Num("y"))
            CType(Field(dlg, "txt_size"), TextBox).Text = "abc"
            Fab("U1", 1).SetAttr("y", 13)
            Click(dlg, "Cmd_goClick")
            Assert.Contains("Text size is not numeric!", w.AllText)
            Assert.Equal(13.0, Fab("U1", 1).Num("y"))
        End Using
    End Sub

    <Fact>
    Public Sub InteractiveAlignNudgeSize_RestoreAndHide()
        Using w As New ModalWatcher, form = Started(), dlg = Interactive(form)
            For Each c In StandIn.Design.Current.OfKind("component").Where(Function(i) i.Str("refdes") = "U1" OrElse i.Str("refdes") = "J1")
                c.Selected = True
            Next
            Click(dlg, "Cmd_align_leftClick")
            Click(dlg, "Cmd_align_topClick")
            Assert.Equal({10.0, 20.0, 10.0, 20.0}, {Fab("U1", 1).Num("x"), Fab("U1", 1).Num("y"), Fab("J1", 1).Num("x"), Fab("J1", 1).Num("y")})
            Click(dlg, "Cmd_align_rightClick")
            Click(dlg, "Cmd_nudge_rightClick")
            Click(dlg, "Cmd_nudge_downClick")
            Assert.Equal({10.127, 19.873}, {Math.Round(Fab("J1", 1).Num("x"), 3), Math.Round(Fab("J1", 1).Num("y"), 3)})
            ' Bigger: each text 5 mils higher, the size box shows the new height in mils.
            Click(dlg, "Cmd_increase_sizeClick")
            Assert.Equal(1.127, Fab("U1", 1).Num("height"), 3)
            Assert.Equal(44.37, CDbl(CType(Field(dlg, "txt_size"), TextBox).Text), 2)
            Click(dlg, "Cmd_decrease_sizeClick")
            Assert.Equal(1.0, Fab("J1", 1).Num("height"), 3)
            ' Restore the silkscreen texts: reset at the part, then placed by the dialog (centre).
            Check(dlg, "rb_silk")
            Check(dlg, "rb_center")
            Click(dlg, "Cmd_restoreClick")
            Assert.Equal({10.0, 13.0, 0.8}, {Math.Round(Fab("U1", 2).Num("x"), 3), Math.Round(Fab("U1", 2).Num("y"), 3), Fab("U1", 2).Num("aspect")})
            ' Hide: the silkscreen texts shrink onto pin 1 (by a background mover).
            Click(dlg, "Cmd_hideClick")
            WaitFor(form, Function() Fab("J1", 2).Num("y") = 24)
            Assert.Equal({8.0, 17.0, 0.0025}, {Fab("U1", 2).Num("x"), Fab("U1", 2).Num("y"), Fab("U1", 2).Num("height")})
        End Using
    End Sub

    <Fact>
    Public Sub InteractiveReferenceGrid_AsksAgainOnNonNumber_DrawsAndDeletes()
        Using w As New ModalWatcher, form = Started(), dlg = Interactive(form)
            Dim answers As New Queue(Of String)({"abc", "10"})
            w.OnDialog = Sub(f)
                             Dim box = f.Controls.OfType(Of TextBox)().FirstOrDefault()
                             If box IsNot Nothing Then box.Text = answers.Dequeue()
                         End Sub
            Click(dlg, "cmd_draw_reference_grid_Click")
            Assert.Contains("Number is not numeric!", w.AllText)
            ' 60 x 40 mm board, 10 mm apart: 4 lines across, 6 up.
            Dim grid = StandIn.Design.Current.OfKind("fabgfx").Where(Function(i) i.Props.ContainsKey("reference_grid")).ToList()
            Assert.Equal(10, grid.Count)
            Assert.All(grid, Sub(g) Assert.Equal({2.0, 1.0}, {g.Num("fab"), g.Num("side")}))
            Click(dlg, "cmd_delete_reference_grid_Click")
            Assert.Equal({"J1"}, StandIn.Design.Current.OfKind("fabgfx").Select(Function(g) g.Str("comp")))
        End Using
    End Sub

    <Fact>
    Public Sub InteractiveSideAndTypeRadios_KeepOnTop_Quit()
        Using w As New ModalWatcher, form = Started(), dlg = Interactive(form)
            Check(dlg, "rb_silk")
            Check(dlg, "rb_bottom_side")
            Assert.Equal({2, 2}, {place_designators.Module_Public_Items.txt_type, place_designators.Module_Public_Items.side})
            Assert.Equal(MGCPCB.EPcbGraphicsItemState.epcbGraphicsItemStateOnEnabled, Doc().ActiveView.DisplayControl.Visible("BoardGeometry/SILKSCREEN_BOTTOM"))
            Check(dlg, "chk_keep_on_top")
            Assert.True(dlg.TopMost)
            form.cmd_interactive.Enabled = False
            Click(dlg, "Cmd_quitClick")
            Assert.True(dlg.IsDisposed)
            Assert.True(form.cmd_interactive.Enabled)
            Assert.True(place_designators.Module_Public_Items.kill_loop)
        End Using
    End Sub

End Class
