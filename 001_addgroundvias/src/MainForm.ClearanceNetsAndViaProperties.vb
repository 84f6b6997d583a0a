' Generates solder mask clearance graphics for the selected traces and conductive areas, and backs
' several form panels: net pickers, via padstack loading, wavelength and propagation figures, and
' a list of via property names kept in a text file beside the design. The clearance routine
' collects copper shapes in one mask-engine mask and pad shapes in a second, grows them by
' different amounts, subtracts the pads, and writes the result to the top or bottom soldermask
' fabrication layer. The via property list is read from the Config folder's file, or built by
' scanning every via and then saved, so get_via_properties must run before set_new_via_property
' relies on via_props_path. Properties put on vias by add_property_to_via use the value "True",
' which is the value the via scan collects.
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports PadstackEditorLib
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class MainForm
    Inherits Form

#Region " Declarations"
#End Region

    Sub add_sm_clearance_to_trace()
        Dim numOfPnts As Integer
        Dim net As MGCPCB.Net
        Dim netName As String
        Dim geoObj As Object
        Dim currentLayer As Integer
        Dim shp As Shape

        ' Both growth amounts start in mils (8 for pads, 1 for copper) and the Select Case
        ' converts them to the document's current unit, e.g. in mm 8 / 39.37 ≈ 0.2032 and 1 /
        ' 39.37 ≈ 0.0254, in inches 0.008 and 0.001.
        Dim scale_factor As Double = 8 'indicates mil
        Dim scale_factor_della As Double = 1.0
        Select Case doc.CurrentUnit
            Case MGCPCB.EPcbUnit.epcbUnitMils
                'no adjustment needed
                scale_factor = scale_factor
                scale_factor_della = scale_factor_della
            Case MGCPCB.EPcbUnit.epcbUnitInch
                scale_factor = scale_factor / 1000
                scale_factor_della = scale_factor_della / 1000
            Case MGCPCB.EPcbUnit.epcbUnitMM
                scale_factor = scale_factor / 39.37
                scale_factor_della = scale_factor_della / 39.37
            Case MGCPCB.EPcbUnit.epcbUnitUM
                scale_factor = scale_factor / 0.03937
                scale_factor_della = scale_factor_della / 0.03937
        End Select

        ' Clears all masks left in the mask engine so the masks added below start from nothing.
        mskeng.Masks.Delete()

        lbl_status.Text = "Adding Solder Mask clearance to traces . . ."
        Application.DoEvents()
        Dim tempTrace As MGCPCB.Trace
        Dim tempTraces As MGCPCB.Traces
        ' Only the traces currently selected in the design drive the first pass.
        tempTraces = doc.Traces(MGCPCB.EPcbSelectionType.epcbSelectSelected)
        Dim processedNets As New ArrayList
        processedNets.Clear()
        Dim ptrTrace As MGCPCB.Trace
        Dim traces As MGCPCB.Traces
        Dim PutFabricationLayerGfx As MGCPCB.FabricationLayerGfx
        Dim cndAreas As MGCPCB.ConductiveAreas
        Dim cndArea As MGCPCB.ConductiveArea
        ' The first selected trace of each net fixes currentLayer; the whole net is then processed
        ' on that layer only, and later selected traces of the same net are skipped.
        For Each tempTrace In tempTraces
            currentLayer = tempTrace.Layer
            ' Layer 1 and LayerCount are the two outer layers; any other layer shows a warning and
            ' leaves the whole routine, so nets processed before that trace keep their graphics
            ' while later ones are not done.
            If currentLayer <> 1 And currentLayer <> doc.LayerCount Then
                Dim strMsg As String
                If tempTraces.Count > 1 Then
                    strMsg = "One of the traces you selected is not on the surface of the PCB.  There is no soldermask on internal layers, so adding a soldermask clearance to a trace on an internal layer will not work."
                Else
                    strMsg = "The trace you selected is not on the surface of the PCB.  There is no soldermask on internal layers, so adding a soldermask clearance to a trace on an internal layer will not work."
                End If
                System.Windows.Forms.MessageBox.Show(Me, strMsg, "Internal Trace Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            net = tempTrace.Net
            netName = net.Name
            'See if we have done this for this net yet
            If processedNets.Contains(netName) Then
            Else
                ' Recording the net name keeps a net from being processed twice when several of
                ' its traces are selected.
                processedNets.Add(netName)
                msk = Nothing
                msk = mskeng.Masks.Add()
                shps = msk.Shapes
                shps.Delete()
                ' Every trace of the net, selected or not, goes into msk as long as it lies on the
                ' same layer as the selected one.
                traces = net.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)
                For Each ptrTrace In traces
                    If ptrTrace.Layer <> currentLayer Then Continue For
                    Dim geom As MGCPCB.Geometry = ptrTrace.Geometry
                    geoObj = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
                    Dim trace_width As Double = geom.LineWidth(MGCPCB.EPcbUnit.epcbUnitCurrent)
                    ' Geometry arrives as a two-dimensional array whose second dimension indexes
                    ' the points, so its upper bound plus one is the point count.
                    numOfPnts = UBound(geoObj, 2) + 1
                    ' The trace centreline path and its line width are passed together with round
                    ' ends, so the mask holds the outline of the copper rather than a thin line.
                    shps.AddByPath(numOfPnts, geoObj, trace_width, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                Next
                ' Conductive areas of the net on the same layer are added to the same copper mask
                ' as closed polygons.
                cndAreas = net.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectAll)
                For Each cndArea In cndAreas
                    If cndArea.Layer = currentLayer Then
                        Dim geom As MGCPCB.Geometry = cndArea.Geometry
                        geoObj = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
                        numOfPnts = UBound(geoObj, 2) + 1
                        shps.AddByPointsArray(numOfPnts, geoObj, True, EMaskEngineUnit.emeUnitCurrent)
                    End If
                Next
                ' tmsk gathers the pads of the net on this layer; these are later removed from the
                ' clearance.
                tmsk = Nothing
                tmsk = mskeng.Masks.Add()
                tshps = tmsk.Shapes
                tshps.Delete()
                Dim collection As MGCPCB.Pins
                Dim pin As MGCPCB.Pin
                collection = net.Pins(MGCPCB.EPcbSelectionType.epcbSelectAll)
                For Each pin In collection
                    ' InStr returns 1 only when the reference designator starts with "ATP", so
                    ' pins of those components contribute no pad shapes.
                    If InStr(pin.Component.RefDes, "ATP") = 1 Then Continue For
                    Dim padCollection As MGCPCB.Pads
                    padCollection = pin.Pads()
                    For Each ptrPad As MGCPCB.Pad In padCollection
                        If ptrPad.Layer <> currentLayer Then Continue For
                        Dim geometries As MGCPCB.Geometries = ptrPad.Geometries
                        For Each geom As MGCPCB.Geometry In geometries
                            geoObj = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
                            numOfPnts = UBound(geoObj, 2) + 1
                            tshps.AddByPointsArray(numOfPnts, geoObj, True, EMaskEngineUnit.emeUnitCurrent)
                        Next
                    Next
                Next
                ' Pads are grown by the larger amount and copper by the smaller; subtracting the
                ' grown pads leaves copper grown by 1 mil with an 8 mil gap cut around every pad,
                ' e.g. in mils a pad 20 wide carves out a 36 wide hole.
                tmsk.Oversize(scale_factor, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)
                msk.Oversize(scale_factor_della, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, tmsk)
                Dim onSurface As Integer
                ' Layer 1 maps to the top soldermask and the last layer to the bottom, matching
                ' the earlier outer-layer check.
                If currentLayer = 1 Then
                    onSurface = MGCPCB.EPcbSide.epcbSideTop
                Else
                    onSurface = MGCPCB.EPcbSide.epcbSideBottom
                End If

                ' Each resulting mask shape becomes a separate filled soldermask graphic on the
                ' chosen side.
                For Each shp In msk.Shapes
                    geoObj = shp(EMaskEngineUnit.emeUnitCurrent)
                    numOfPnts = UBound(geoObj, 2) + 1
                    PutFabricationLayerGfx = doc.PutFabricationLayerGfx(MGCPCB.EPcbFabricationType.epcbFabSoldermask, onSurface, 0, numOfPnts, geoObj, True)
                Next
            End If
        Next

        Debug.Print("at get conductive shapes")
        ' The second pass works per selected conductive area rather than per net, so two selected
        ' areas on one net each get their own clearance.
        cndAreas = doc.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectSelected)
        For Each cndArea In cndAreas
            currentLayer = cndArea.Layer
            ' Masks are cleared on every area so shapes from the previous area do not carry into
            ' this one.
            mskeng.Masks.Delete()
            msk = Nothing
            msk = mskeng.Masks.Add()
            shps = msk.Shapes
            shps.Delete()
            tmsk = Nothing
            tmsk = mskeng.Masks.Add()
            tshps = tmsk.Shapes
            tshps.Delete()
            net = cndArea.Net
            Dim geom As MGCPCB.Geometry = cndArea.Geometry
            geoObj = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
            numOfPnts = UBound(geoObj, 2) + 1
            shps.AddByPointsArray(numOfPnts, geoObj, True, EMaskEngineUnit.emeUnitCurrent)
            'process pads
            Dim collection As MGCPCB.Pins
            Dim pin As MGCPCB.Pin
            collection = net.Pins(MGCPCB.EPcbSelectionType.epcbSelectAll)
            For Each pin In collection
                If InStr(pin.Component.RefDes, "ATP") = 1 Then Continue For
                Dim padCollection As MGCPCB.Pads
                padCollection = pin.Pads()
                For Each ptrPad As MGCPCB.Pad In padCollection
                    If ptrPad.Layer <> currentLayer Then Continue For
                    Dim geometries As MGCPCB.Geometries = ptrPad.Geometries
                    ' Reuses the geom variable declared for the area geometry as the loop variable
                    ' over pad geometries.
                    For Each geom In geometries
                        geoObj = geom(MGCPCB.EPcbUnit.epcbUnitCurrent)
                        numOfPnts = UBound(geoObj, 2) + 1
                        tshps.AddByPointsArray(numOfPnts, geoObj, True, EMaskEngineUnit.emeUnitCurrent)
                    Next
                Next
            Next
            tmsk.Oversize(scale_factor, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)
            msk.Oversize(scale_factor_della, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, tmsk)
            Dim onSurface As Integer
            If currentLayer = 1 Then
                onSurface = MGCPCB.EPcbSide.epcbSideTop
            Else
                onSurface = MGCPCB.EPcbSide.epcbSideBottom
            End If
            For Each shp In msk.Shapes
                geoObj = shp(EMaskEngineUnit.emeUnitCurrent)
                numOfPnts = UBound(geoObj, 2) + 1
                PutFabricationLayerGfx = doc.PutFabricationLayerGfx(MGCPCB.EPcbFabricationType.epcbFabSoldermask, onSurface, 0, numOfPnts, geoObj, True)
            Next
        Next

        ' The message appears only after both passes, when neither a trace nor a conductive area
        ' was selected.
        If tempTraces.Count = 0 And cndAreas.Count = 0 Then MsgBox("You need to select at least one trace or conductive area.")
        Application.DoEvents()
        lbl_status.Text = "Done adding Solder Mask Clearances to traces . . ."
        Application.DoEvents()
        ' Releases the mask-engine objects held in shared form fields once both passes are done.
        msk = Nothing
        tmsk = Nothing
        shp = Nothing
        shps = Nothing
        tshps = Nothing
    End Sub

    ''' <summary>
    ''' Example: r = -5, a1 = 350, a2 = 10 gives arcmeasure 10 + (360 - 350) = 20 degrees, and 20 /
    ''' 360 × 31.416 ≈ 1.745.
    ''' </summary>
    Function get_arc_length(a1 As Double, a2 As Double, r As Double) As Double
        'finds the arc length of an arc given the start and end angle
        'positive radius indicates counter clockwise arc
        'negative radius indicates clockwise arc
        Dim arclength As Double
        Dim arcmeasure As Double
        Dim circumf As Double

        ' For a negative radius the span runs from a1 up to a2, adding 360 when it crosses zero;
        ' for a positive radius it runs from a1 down to a2, with a start angle of 0 treated as
        ' 360.
        If r < 0 Then
            'negative radius indicates clockwise arc
            If a1 > a2 Then
                arcmeasure = a2 + (360 - a1)
            Else
                arcmeasure = a2 - a1
            End If
        Else
            'positive radius indicates counter clockwise arc
            If a1 = 0 Then a1 = 360
            If a2 > a1 Then
                arcmeasure = a1 + (360 - a2)
            Else
                arcmeasure = a1 - a2
            End If
        End If

        ' Only the magnitude of the radius sets the circumference; its sign has already chosen how
        ' the span was measured.
        circumf = Math.Abs(r) * 2 * Math.PI
        arclength = (arcmeasure / 360) * circumf
        Return arclength

    End Function

    ''' <summary>
    ''' Inverse of get_arc_length in magnitude: l = π with r = 1 gives (π / 2π) × 360 = 180,
    ''' returned as -180 because r is positive, while r = -1 returns +180.
    ''' </summary>
    Function get_angle_of_rotation_for_arclength(l As Double, r As Double) As Double
        'given the arc length and radius, and returns the angle of rotation.
        'positive radius indicates a counterclockwise arc
        'negative radius indicates a clockwise arc
        Dim arcmeasure As Double
        Dim circumf = 2 * Math.Abs(r) * Math.PI
        arcmeasure = (l / circumf) * 360
        If r > 0 Then arcmeasure = -arcmeasure
        Return arcmeasure
    End Function

    Public Sub evaluate_drc_status()
        ' public_items.drc_mode simply mirrors the DRC-on radio button.
        If rb_drc_on.Checked = True Then public_items.drc_mode = True Else public_items.drc_mode = False
    End Sub

    ''' <summary>
    ''' Each listed net name is looked up, selected, then the GUI menu commands widen the selection
    ''' to partly selected nets and lock it.
    ''' </summary>
    Public Sub lock_nets()
        Dim pcb_gui As MGCPCB.Gui = app.Gui
        Dim net As MGCPCB.Net
        For x = 0 To public_items.nets_list.Count - 1
            net = doc.FindNet(public_items.nets_list.Item(x))
            net.Selected = True
            pcb_gui.ProcessCommand("Edit->Add to Select Set->Partly Selected Nets", True)
            pcb_gui.ProcessCommand("Edit->Lock", True)
        Next
    End Sub

    ''' <summary>
    ''' All three pickers get the same net names in the document's order; the ground picker prefers
    ''' a net named exactly "GND" and otherwise falls back to the first net.
    ''' </summary>
    Public Sub load_net_comboboxes()
        Dim temp_net As MGCPCB.Net
        Dim nets = doc.Nets(MGCPCB.EPcbSelectionType.epcbSelectAll)
        cbo_ground_plane_net.Items.Clear()
        cbo_second_target_net.Items.Clear()
        cbo_target_net.Items.Clear()
        Dim gnd_net As String = ""
        For Each temp_net In nets
            cbo_target_net.Items.Add(temp_net.Name)
            cbo_second_target_net.Items.Add(temp_net.Name)
            cbo_ground_plane_net.Items.Add(temp_net.Name)
            If temp_net.Name = "GND" Then gnd_net = temp_net.Name
        Next
        cbo_target_net.SelectedIndex = 0
        cbo_second_target_net.SelectedIndex = 0
        If gnd_net <> "" Then
            cbo_ground_plane_net.SelectedText = gnd_net
        Else
            cbo_ground_plane_net.SelectedIndex = 0
        End If
        nets = Nothing
    End Sub

    ''' <summary>
    ''' Fills the via picker and public_items.via_padstacks with every via padstack from the
    ''' padstack database, keyed by padstack name.
    ''' </summary>
    Public Sub load_vias()
        Dim ps_db As PadstackDB
        Dim ps_editor As PadstackEditorDlg
        Dim padstacks As Padstacks
        Dim padstack As Padstack
        Dim phys_padstack As MGCPCB.Padstack
        Try
            ' Creating the stand-alone editor only tests that the padstack editor can start; the
            ' session is then quit and the document's own padstack editor is used instead.
            ps_editor = CreateObject("MGCPCBLibraries.PadstackEditorDlg")
        Catch ex As Exception
            Debug.Print("failing to create padstack editor session with this error: " & ex.Message)
        End Try

        If ps_editor Is Nothing Then
            MsgBox("unable to load padstack editor.  Aborting.")
        End If

        If ps_editor IsNot Nothing Then ps_editor.Quit()
        ps_editor = doc.PadstackEditor
        ps_db = ps_editor.ActiveDatabase
        If ps_db Is Nothing Then
            MsgBox("unable to load padstack editor pcb database.  Aborting.")
        End If

        Try
            public_items.via_padstacks.Clear()
            cbo_select_via.Items.Clear()
            If ps_db IsNot Nothing Then
                ' Queries padstacks of every type in the "(Default)" library matching any name;
                ' only those typed as vias are kept.
                padstacks = ps_db(PadstackEditorLib.EPsDBPadstackType.epsdbPadstackTypeAll, "(Default)", "*")
                For Each padstack In padstacks
                    If padstack.Type = PadstackEditorLib.EPsDBPadstackType.epsdbPadstackTypeVia Then
                        ' PutPadstack from layer 1 to LayerCount yields a physical padstack
                        ' spanning all layers of the board.
                        phys_padstack = doc.PutPadstack(1, doc.LayerCount, padstack.Name)
                        If Not cbo_select_via.Items.Contains(phys_padstack.Name) Then cbo_select_via.Items.Add(phys_padstack.Name)
                        ' Both the combobox and the dictionary skip names already present, so
                        ' repeated padstack names leave a single entry.
                        If Not public_items.via_padstacks.ContainsKey(phys_padstack.Name) Then public_items.via_padstacks.Add(padstack.Name, phys_padstack)
                    End If
                Next
            End If
            If cbo_select_via.Items.Count > 0 Then cbo_select_via.SelectedIndex = 0
        Catch ex As Exception
            Debug.Print(vbNewLine & vbNewLine & "Debug error message: " & vbNewLine & ex.Message)
        End Try

        ps_db = Nothing
        ps_editor.Quit()
        ps_editor = Nothing
        Debug.Print("ps_disconnect complete")
    End Sub

    ''' <summary>
    ''' Frequency is entered in MHz and relative permittivity as a plain number; either failing
    ''' numeric validation leaves the labels unchanged.
    ''' </summary>
    Public Sub evaluate_frequency()
        If Not public_items.verify_numeric_input(txt_er) Then Exit Sub
        If Not public_items.verify_numeric_input(txt_freqency) Then Exit Sub
        Dim wavelength As Double
        Dim velocity As Double
        Const c As Double = 299792458.0
        Dim f As Double = CDbl(txt_freqency.Text) * 1000000
        Dim er As Double = CDbl(txt_er.Text)
        ' Wavelength in metres is c / (f·√er); e.g. 1000 MHz and er = 4 gives 299792458 / (1e9 ×
        ' 2) ≈ 0.1499 m.
        wavelength = c / (f * er ^ 0.5)
        velocity = c / (er ^ 0.5)
        ' Velocity goes from m/s to m/ps and then both values to mm, so the example gives 149.9 mm
        ' and ≈ 0.1499 mm/ps before unit conversion.
        velocity /= 10 ^ 12
        velocity *= 1000
        wavelength *= 1000
        Dim precision As Integer
        ' Millimetres need no conversion; the example becomes 5.902 in at 3 places, 5902 mil at 0
        ' places, or 149896 µm at 0 places.
        Select Case public_items.setup.Unit
            Case MGCPCB.EPcbUnit.epcbUnitInch
                wavelength /= 25.4
                velocity /= 25.4
                precision = 3
            Case MGCPCB.EPcbUnit.epcbUnitMils
                wavelength = (wavelength / 25.4) * 1000
                velocity = (velocity / 25.4) * 1000
                precision = 0
            Case MGCPCB.EPcbUnit.epcbUnitMM
                precision = 2
            Case MGCPCB.EPcbUnit.epcbUnitUM
                wavelength *= 1000
                velocity *= 1000
                precision = 0
        End Select
        ' Velocity is always rounded to three places, independent of the unit's precision.
        velocity = Math.Round(velocity, 3)
        lbl_wavelength_value.Text = Math.Round(wavelength, precision) & " " & public_items.unit_name
        lbl_half_wave_value.Text = Math.Round(wavelength / 2, precision) & " " & public_items.unit_name
        lbl_quarter_wave_value.Text = Math.Round(wavelength / 4, precision) & " " & public_items.unit_name
        lbl_fifth_wave_value.Text = Math.Round(wavelength / 5, precision) & " " & public_items.unit_name
        ' The fifth-wavelength value is also stored, rounded like its label, for use elsewhere in
        ' the program.
        public_items.fifth_wavelength = Math.Round(wavelength / 5, precision)
        lbl_tenth_wave_value.Text = Math.Round(wavelength / 10, precision) & " " & public_items.unit_name
        lbl_velocity.Text = velocity & " " & public_items.unit_name & "/ps"
    End Sub

    ''' <summary>
    ''' Returns False only when the design folder has no Config subfolder; otherwise fills the
    ''' property picker and selects its first entry.
    ''' </summary>
    Public Function get_via_properties() As Boolean
        'step through all vias in configuration.  
        'If the property exists in the via_properties file, then assign it the via_properties field.  
        'Otherwise delete the property
        Dim fail_notice As String
        Dim lines As New ArrayList
        Dim i As Integer
        Dim j As Integer
        Dim c As Integer
        Dim builder As System.Text.StringBuilder = New System.Text.StringBuilder
        public_items.design_path = doc.FullName
        ' InStrRev gives the 1-based position of the last backslash, so the substring keeps the
        ' design folder with its trailing backslash and appends "Config\".
        public_items.config_path = public_items.design_path.Substring(0, InStrRev(public_items.design_path, "\")) & "Config\"
        If Not System.IO.Directory.Exists(public_items.config_path) Then
            fail_notice = "Invalid PCB database.  No Config directory found.  Please fix the database then try again. "
            System.Windows.Forms.MessageBox.Show(Me, fail_notice, "No Config Directory", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        public_items.via_props_path = public_items.config_path & "ground_via_properties.txt"
        public_items.via_properties = New List(Of String)
        ' An existing property file is taken as the cached list, one name per line; the slow via
        ' scan runs only when the file is absent.
        If File.Exists(public_items.via_props_path) Then
            lines = read_file(public_items.via_props_path)
            lines.Remove("")
            lines.Remove(" ")
            For i = 0 To lines.Count - 1
                public_items.via_properties.Add(lines(i))
            Next
        Else
            Dim vias = doc.Vias(MGCPCB.EPcbSelectionType.epcbSelectAll)
            lbl_status.Text = "Getting Via Properties for " & vias.Count & " vias  . . ."
            Application.DoEvents()
            pb_status.Maximum = 1000
            pb_status.Step = 1
            c = vias.Count
            j = 0
            ' Above 50000 vias only every tenth via (j Mod 10 = 0) is inspected to save time,
            ' though the progress bar and label still update on every via.
            If vias.Count > 50000 Then
                For Each via As MGCPCB.Via In vias
                    If j Mod 10 = 0 Then
                        Dim properties = via.Properties
                        For Each prop As MGCPCB.[property] In properties
                            ' Only properties whose value is the string "True" count, which is the
                            ' value add_property_to_via writes.
                            If prop.Value = "True" Then
                                If Not public_items.via_properties.Contains(prop.Name) Then public_items.via_properties.Add(prop.Name)
                            End If
                        Next
                    End If
                    j = j + 1
                    ' The bar runs 0 to 1000 and Int truncates, so via 250 of 1000 shows 250 and
                    ' via 1 of 3000 shows 0.
                    pb_status.Value = Int(j / c * 1000)
                    lbl_status.Text = "Getting Via Properties for " & j & " of " & c & " vias  . . ."
                    Application.DoEvents()
                Next
            Else
                For Each via As MGCPCB.Via In vias
                    Dim properties = via.Properties
                    For Each prop As MGCPCB.[property] In properties
                        If prop.Value = "True" Then
                            If Not public_items.via_properties.Contains(prop.Name) Then public_items.via_properties.Add(prop.Name)
                        End If
                    Next
                    j = j + 1
                    pb_status.Value = Int(j / c * 1000)
                Next
            End If
            pb_status.Value = 0
            ' These three names are added after the scan when not found, so the list built this
            ' way is never empty.
            For Each name As String In {"SHIELDS", "RF_TRACES", "DIFF_PAIR_TRACES"}
                If Not public_items.via_properties.Contains(name) Then public_items.via_properties.Add(name)
            Next
            ' The list is written one name per line, the same layout the file branch reads back on
            ' the next run.
            builder.Length = 0
            For i = 0 To public_items.via_properties.Count - 1
                builder.AppendLine(public_items.via_properties.Item(i))
            Next
            save_file(builder.ToString, "", public_items.via_props_path)
        End If
        cbo_via_properties.Items.Clear()
        For i = 0 To public_items.via_properties.Count - 1
            cbo_via_properties.Items.Add(public_items.via_properties.Item(i))
        Next
        ' The first property becomes the current one, read back from the combobox text.
        cbo_via_properties.SelectedIndex = 0
        public_items.current_via_property = cbo_via_properties.Text
        Return True
    End Function

    ''' <summary>
    ''' An empty answer, which is also what a cancelled input box returns, adds nothing.
    ''' </summary>
    Public Sub get_new_via_property()
        'querys the user for a new via property.  
        'Inserts it into the shared list 
        'Attaches it to the currently selected via.  
        Dim property_str As String
        Dim original_state As Boolean = Me.TopMost
        ' TopMost is cleared while the input box is shown and restored to its former value
        ' afterwards.
        If Me.TopMost = True Then Me.TopMost = False
        property_str = InputBox("What property would you like to add?", "", "")
        If property_str <> "" Then Call set_new_via_property(property_str)
        Me.TopMost = original_state
    End Sub

    ''' <summary>
    ''' An empty current property name is refused with a message before anything is put on the via.
    ''' </summary>
    Public Sub add_property_to_via(via As MGCPCB.Via)
        If public_items.current_via_property = "" Then
            MsgBox("property value is empty")
            Exit Sub
        End If
        ' The value "True" makes the via count when get_via_properties scans vias for property
        ' names.
        Dim prop As MGCPCB.[property] = via.PutProperty(public_items.current_via_property, "True")
    End Sub

    ''' <summary>
    ''' Names are normalised before storing, e.g. "rf shield" becomes "RF_SHIELD".
    ''' </summary>
    Public Sub set_new_via_property(str As String)
        'this inserts the new property into the global 
        'via_properties list
        'updates the combobox 
        'locks the combobox to this new choice
        'saves the new list to WITHIN the new properties file
        Dim i As Integer
        str = str.Replace(" ", "_")
        str = UCase(str)
        ' The name is appended to the shared list and the combobox without checking for an
        ' existing entry.
        public_items.via_properties.Add(str) 'updates the global list
        cbo_via_properties.Items.Add(str)  'updates the combobox
        ' Clearing the text first makes the new name the only text shown in the combobox.
        cbo_via_properties.Text = ""
        cbo_via_properties.SelectedText = str 'locks the combobox
        public_items.current_via_property = str
        str = ""
        'saves the new list to WITHIN the new properties file
        For i = 0 To public_items.via_properties.Count - 1
            str = str & public_items.via_properties.Item(i) & vbNewLine
        Next
        save_file(str, "", public_items.via_props_path)
    End Sub

End Class
