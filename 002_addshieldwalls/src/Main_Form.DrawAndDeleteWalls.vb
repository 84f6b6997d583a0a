' Turns a mask-engine result into shield walls on a PCB user layer, removes shield objects already
' in the design, and offers three selection-driven checks of the geometry intersection routines.
' draw_actual_walls finds or creates the output user layer, then writes each solid mask shape as a
' filled graphic tagged with the SHIELDS property. delete_shield_objects later searches solder
' mask, conductive areas, user layers and placement obstructs for that same property name. Every
' design change runs inside a document transaction opened with DRC off. The test routines read the
' selected user layer graphics, build LineSegment or ArcSegment values from their point arrays,
' and mark each computed intersection with a small circle.
Imports MASKENGINEAUTOMATIONCONTROLLERLib

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects walls to hold both solid outlines and voids in one Shapes collection. Voids are
    ''' matched to solids by position, because the mask carries no link between them.
    ''' </summary>
    Sub draw_actual_walls(ByVal walls As Mask)

        ' This name/value pair tags every wall so delete_shield_objects can find it later; that
        ' routine matches on the name only and never reads the value.
        Const prop_name As String = "SHIELDS"
        Const prop_value As String = "True"

        Dim current_ul As MGCPCB.UserLayer
        current_ul = doc.FindUserLayer(rf_walls_output_userlayer)
        ' The layer is looked up again after creation so that current_ul holds the document's
        ' layer object; nothing is drawn if FindUserLayer still returns none.
        If current_ul Is Nothing Then
            CreateUserLayer(rf_walls_output_userlayer)
            current_ul = doc.FindUserLayer(rf_walls_output_userlayer)
            If current_ul Is Nothing Then Exit Sub
        End If

        ' Runs on every call, whether the layer was found or just created, and before the
        ' transaction is opened.
        clear_user_layer(rf_walls_output_userlayer)
        Dim this_ugfx As MGCPCB.UserLayerGfx
        Dim this_shape As Shape
        Dim void_shape As Shape
        Dim this_wire_form As Object
        Dim pts_count As Integer

        Try
            ' If TransactionStart returns False, all drawing is skipped without an error or
            ' message, so the layer is left as clear_user_layer left it.
            If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                For Each this_shape In walls.Shapes
                    If this_shape.Solid Then
                        this_wire_form = this_shape.XY(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                        ' XY returns a 2-D array whose second dimension indexes vertices, so the
                        ' upper bound of that dimension plus one is the vertex count; for example,
                        ' an upper bound of 4 means 5 points.
                        pts_count = UBound(this_wire_form, 2) + 1

                        ' Zero width with the fill flag set makes the wall a filled area built
                        ' from all pts_count vertices of the solid.
                        this_ugfx = doc.PutUserLayerGfx(current_ul, 0.0, pts_count, this_wire_form, True, Nothing, MGCPCB.EPcbUnit.epcbUnitCurrent)

                        ' A void of the mask is cut only from the solid wall whose outline holds it.
                        For Each void_shape In walls.Shapes
                            ' Every void is tested against every solid, so the work grows as
                            ' solids times voids.
                            If Not void_shape.Solid Then
                                this_wire_form = void_shape.XY(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                                ' Only the void's first vertex is tested, so a void counts as
                                ' inside this wall when that single point lies within the wall's
                                ' outline.
                                If this_ugfx.Geometry.IsPointEnclosed(this_wire_form(0, 0), this_wire_form(1, 0), MGCPCB.EPcbUnit.epcbUnitCurrent) Then this_ugfx.Geometry.PutCutout(this_wire_form, MGCPCB.EPcbUnit.epcbUnitCurrent)
                            End If
                        Next

                        ' The tag is added after the cutouts, so a failing cutout reaches the
                        ' rollback handler below before the wall is ever tagged.
                        this_ugfx.PutProperty(prop_name, prop_value)
                    End If

                Next this_shape
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            ' A failure part way through is rolled back, so no partial walls stay in the design,
            ' and the failure is reported.
            doc.TransactionEnd(False)
            MsgBox("Drawing the shield walls failed: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs four independent passes, each in its own transaction, so a failure in one pass does not
    ''' stop the later ones. An object is deleted when any of its properties is named SHIELDS,
    ''' whatever that property's value.
    ''' </summary>
    Sub delete_shield_objects()
        lbl_status.Text = "Collecting and deleting the Solder Mask Shield objects . . ."
        ' DoEvents lets the status label repaint before the collection call below occupies the UI
        ' thread.
        Application.DoEvents()

        Dim solder_mask_gfxs As MGCPCB.FabricationLayerGfxs
        Dim this_solder_gfx As MGCPCB.FabricationLayerGfx
        Dim current_gfx_count As Integer
        Dim current_gfx_id As String
        Dim props As MGCPCB.Properties
        Dim this_prop As MGCPCB.[property]

        Try
            If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                ' Gathers solder mask graphics on both the top and bottom sides; the progress bar
                ' is rescaled to this pass's count.
                solder_mask_gfxs = doc.FabricationLayerGfxs(MGCPCB.EPcbFabricationType.epcbFabSoldermask, MGCPCB.EPcbSelectionType.epcbSelectAll, MGCPCB.EPcbSide.epcbSideTopOrBottom, True)
                pb_status.Maximum = solder_mask_gfxs.Count
                current_gfx_count = 1
                For Each this_solder_gfx In solder_mask_gfxs
                    props = this_solder_gfx.Properties
                    For Each this_prop In props
                        If this_prop.Name = "SHIELDS" Then
                            this_solder_gfx.Delete()
                        End If
                    Next this_prop
                    pb_status.PerformStep()
                    Application.DoEvents()
                    current_gfx_count = current_gfx_count + 1
                Next this_solder_gfx
                ' Resetting the bar lets the next pass start from zero against its own Maximum.
                pb_status.Value = 0
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            ' The transaction is ended with True here as well, so deletions made earlier in this
            ' pass are kept.
            doc.TransactionEnd(True)
        End Try

        lbl_status.Text = "Collecting and deleting the Conductive Area Shield objects . . ."
        Application.DoEvents()

        Dim conductive_areas As MGCPCB.ConductiveAreas
        Dim this_conductive_area As MGCPCB.ConductiveArea

        Try
            If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                ' Same scan as the solder mask pass, applied to conductive areas.
                conductive_areas = doc.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectAll, 0)
                pb_status.Maximum = conductive_areas.Count
                current_gfx_count = 1
                For Each this_conductive_area In conductive_areas
                    props = this_conductive_area.Properties
                    For Each this_prop In props
                        If this_prop.Name = "SHIELDS" Then
                            this_conductive_area.Delete()
                        End If
                    Next this_prop
                    pb_status.PerformStep()
                    Application.DoEvents()
                    current_gfx_count = current_gfx_count + 1
                Next this_conductive_area
                pb_status.Value = 0
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(True)
        End Try

        lbl_status.Text = "Collecting and deleting the User Layer Shield objects . . ."
        Application.DoEvents()

        Dim user_layer_gfxs As MGCPCB.UserLayerGfxs
        Dim this_user_layer_gfx As MGCPCB.UserLayerGfx

        'Iterate through every user layer and remove anything that has a property named SHIELDS.
        Try
            If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                ' Only the layer names listed in the output-layer combo box are searched, and each
                ' name is passed as the layer filter.
                For Each current_gfx_id In cbo_rf_walls_output_userlayer.Items
                    ' This inner Try confines a failure to one layer: the error is printed, the
                    ' bar is reset, and the loop continues inside the same transaction.
                    Try
                    user_layer_gfxs = doc.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectAll, current_gfx_id, True)
                    ' The bar is rescaled for each layer, so it shows progress within the current
                    ' layer only.
                    pb_status.Maximum = user_layer_gfxs.Count
                    current_gfx_count = 1
                    For Each this_user_layer_gfx In user_layer_gfxs
                        props = this_user_layer_gfx.Properties
                        For Each this_prop In props
                            If this_prop.Name = "SHIELDS" Then
                                Debug.Print(vbTab + "ulg property name is " + this_prop.Name + " and value is " + this_prop.Value)
                                this_user_layer_gfx.Delete()
                            End If
                        Next this_prop
                        pb_status.PerformStep()
                        Application.DoEvents()
                        current_gfx_count = current_gfx_count + 1
                    Next this_user_layer_gfx
                    pb_status.Value = 0
                    Catch layer_ex As Exception
                        Debug.Print(vbTab + "could not clear user layer " + current_gfx_id + ": " + layer_ex.Message)
                        pb_status.Value = 0
                    End Try
                Next current_gfx_id
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(True)
        End Try

        lbl_status.Text = "Collecting and deleting the Placement Obstruct Shield objects . . ."
        Application.DoEvents()

        Dim placement_obstructs As MGCPCB.PlacementObstructs
        Dim this_placement_obstruct As MGCPCB.PlacementObstruct

        Try
            If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                ' Last pass: placement obstructs, scanned the same way as conductive areas.
                placement_obstructs = doc.PlacementObstructs(MGCPCB.EPcbSelectionType.epcbSelectAll, 0)
                pb_status.Maximum = placement_obstructs.Count
                current_gfx_count = 1
                For Each this_placement_obstruct In placement_obstructs
                    props = this_placement_obstruct.Properties
                    For Each this_prop In props
                        If this_prop.Name = "SHIELDS" Then
                            this_placement_obstruct.Delete()
                        End If
                    Next this_prop
                    pb_status.PerformStep()
                    Application.DoEvents()
                    current_gfx_count = current_gfx_count + 1
                Next this_placement_obstruct
                pb_status.Value = 0
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(True)
        End Try

        ' Reported after all four passes, including any that failed or whose transaction did not
        ' start.
        Debug.Print("Done with Shield object deletion.")
        lbl_status.Text = "Done with Shield object deletion."
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Expects one line and one arc among the selected user layer graphics. When more are selected,
    ''' the last line and the last arc seen are the ones tested.
    ''' </summary>
    Sub test_line_arc_intersection()
        Dim selected_user_layer_gfxs As MGCPCB.UserLayerGfxs
        selected_user_layer_gfxs = doc.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectSelected, "*", True)
        Dim this_user_layer_gfx As MGCPCB.UserLayerGfx
        Dim this_geometry As MGCPCB.Geometry
        Dim this_wire_form As Object

        Dim l As LineSegment = Nothing
        Dim a As ArcSegment = Nothing
        Const margin As Double = 10.0

        'we should have only 1 arc and 1 line selected - it should not matter whether they are concave or convex
        For Each this_user_layer_gfx In selected_user_layer_gfxs
            this_geometry = this_user_layer_gfx.Geometry
            this_wire_form = this_geometry(MGCPCB.EPcbUnit.epcbUnitCurrent)

            ' Row 2 of the second vertex is read as a radius. Zero marks a straight segment whose
            ' ends are vertices 0 and 1; any other value makes vertex 1 the arc centre and
            ' vertices 0 and 2 its ends.
            If this_wire_form(2, 1) = 0 Then 'line
                l = New LineSegment(this_wire_form(0, 0), this_wire_form(1, 0), this_wire_form(0, 1), this_wire_form(1, 1))
                l.set_vector()
            Else
                a = New ArcSegment
                a.x1 = this_wire_form(0, 0)
                a.y1 = this_wire_form(1, 0)
                a.cx = this_wire_form(0, 1)
                a.cy = this_wire_form(1, 1)
                a.r = this_wire_form(2, 1)
                a.x2 = this_wire_form(0, 2)
                a.y2 = this_wire_form(1, 2)
            End If
        Next this_user_layer_gfx

        ' Nothing is computed unless the selection gave both a line and an arc.
        If ((l IsNot Nothing) And (a IsNot Nothing)) Then
            Dim intersection_points() As Point2D = line_intersection_with_arc(a, l)
            If intersection_points IsNot Nothing Then
                ' An upper bound of 1 means two points and 0 means one; any other bound is
                ' reported as an error.
                If UBound(intersection_points) = 1 Then
                    Debug.Print("2 intersections")
                ElseIf UBound(intersection_points) = 0 Then
                    Debug.Print("1 intersection")
                Else
                    Debug.Print("something has gone terribly wrong with line_intersection_with_arc")
                End If

                ' The margin is held in mils and scaled to the document unit: 10 mils gives 0.01
                ' inch, 0.254 mm or 254 um. Any other unit keeps the raw value of 10.
                Dim margin2 As Double = margin
                Select Case doc.CurrentUnit
                    Case MGCPCB.EPcbUnit.epcbUnitMils
                        margin2 = margin
                    Case MGCPCB.EPcbUnit.epcbUnitInch
                        margin2 = margin / 1000.0
                    Case MGCPCB.EPcbUnit.epcbUnitMM
                        margin2 = margin * 0.0254
                    Case MGCPCB.EPcbUnit.epcbUnitUM
                        margin2 = margin * 25.4
                End Select

                For Each intersection_pt As Point2D In intersection_points
                    ' Each intersection gets a marker circle of that radius, drawn through
                    ' draw_circle_on_userlayer for visual checking.
                    this_wire_form = app.Utility.CreateCircleXYR(intersection_pt.x, intersection_pt.y, margin2)
                    draw_circle_on_userlayer(this_wire_form)
                Next intersection_pt

            Else
                Debug.Print("No intersection")
            End If
        End If

    End Sub

    ''' <summary>
    ''' arc_counter counts every selected item, lines included, so only the first two selected
    ''' graphics can fill a1 and a2. If either of them is a line, no test runs.
    ''' </summary>
    Sub test_circle_circle_intersection()
        Dim selected_user_layer_gfxs As MGCPCB.UserLayerGfxs
        selected_user_layer_gfxs = doc.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectSelected, "*", True)
        Dim this_user_layer_gfx As MGCPCB.UserLayerGfx
        Dim this_geometry As MGCPCB.Geometry
        Dim this_wire_form As Object
        Dim a1 As ArcSegment = Nothing
        Dim a2 As ArcSegment = Nothing
        Dim arc_counter As Integer = 0
        For Each this_user_layer_gfx In selected_user_layer_gfxs
            this_geometry = Nothing
            this_wire_form = Nothing
            this_geometry = this_user_layer_gfx.Geometry
            this_wire_form = this_geometry(MGCPCB.EPcbUnit.epcbUnitCurrent)
            ' A nonzero radius in row 2 of vertex 1 marks an arc, read with the same layout as in
            ' the line-arc test.
            If Not this_wire_form(2, 1) = 0 Then
                If arc_counter = 0 Then
                    a1 = New ArcSegment
                    a1.x1 = this_wire_form(0, 0)
                    a1.y1 = this_wire_form(1, 0)
                    a1.cx = this_wire_form(0, 1)
                    a1.cy = this_wire_form(1, 1)
                    a1.r = this_wire_form(2, 1)
                    a1.x2 = this_wire_form(0, 2)
                    a1.y2 = this_wire_form(1, 2)
                ElseIf arc_counter = 1 Then
                    a2 = New ArcSegment
                    a2.x1 = this_wire_form(0, 0)
                    a2.y1 = this_wire_form(1, 0)
                    a2.cx = this_wire_form(0, 1)
                    a2.cy = this_wire_form(1, 1)
                    a2.r = this_wire_form(2, 1)
                    a2.x2 = this_wire_form(0, 2)
                    a2.y2 = this_wire_form(1, 2)
                End If
            End If
            arc_counter = arc_counter + 1
        Next this_user_layer_gfx
        If ((a1 IsNot Nothing) And (a2 IsNot Nothing)) Then
            Debug.Print("got 2 circles")
            Dim intersection_points() As Point2D = Nothing
            intersection_points = arc_intersection_with_arc(a1, a2)
            ' A 1 mil marker, scaled the same way as in the line-arc test: 0.001 inch, 0.0254 mm
            ' or 25.4 um.
            Dim margin As Double = 1.0
            Select Case doc.CurrentUnit
                Case MGCPCB.EPcbUnit.epcbUnitMils
                    margin = margin
                Case MGCPCB.EPcbUnit.epcbUnitInch
                    margin = margin / 1000.0
                Case MGCPCB.EPcbUnit.epcbUnitMM
                    margin = margin * 0.0254
                Case MGCPCB.EPcbUnit.epcbUnitUM
                    margin = margin * 25.4
            End Select
            If UBound(intersection_points) >= 0 Then
                For Each this_intersection_point As Point2D In intersection_points
                    ' Entries in the result may be Nothing; those are skipped rather than drawn.
                    If Not this_intersection_point Is Nothing Then
                        this_wire_form = app.Utility.CreateCircleXYR(this_intersection_point.x, this_intersection_point.y, margin)
                        draw_circle_on_userlayer(this_wire_form)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same selection rule as the circle test: only the first two selected graphics are
    ''' considered, and both must be straight segments.
    ''' </summary>
    Sub test_line_line_intersection()

        ' A 2 mil marker radius, which becomes 0.002 inch, 0.0508 mm or 50.8 um after scaling.
        Dim margin As Double = 2.0
        Select Case doc.CurrentUnit
            Case MGCPCB.EPcbUnit.epcbUnitMils
                margin = margin
            Case MGCPCB.EPcbUnit.epcbUnitInch
                margin = margin / 1000.0
            Case MGCPCB.EPcbUnit.epcbUnitMM
                margin = margin * 0.0254
            Case MGCPCB.EPcbUnit.epcbUnitUM
                margin = margin * 25.4
        End Select

        Dim l1 As LineSegment = Nothing
        Dim l2 As LineSegment = Nothing

        Dim selected_user_layer_gfxs As MGCPCB.UserLayerGfxs
        selected_user_layer_gfxs = doc.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectSelected, "*", True)
        Dim this_user_layer_gfx As MGCPCB.UserLayerGfx
        Dim this_geometry As MGCPCB.Geometry
        Dim this_wire_form As Object

        Dim arc_counter As Integer = 0

        For Each this_user_layer_gfx In selected_user_layer_gfxs
            this_geometry = Nothing
            this_wire_form = Nothing
            this_geometry = this_user_layer_gfx.Geometry
            this_wire_form = this_geometry(MGCPCB.EPcbUnit.epcbUnitCurrent)
            If this_wire_form(2, 1) = 0 Then
                If arc_counter = 0 Then
                    ' set_vector is called right after construction, before the segment is passed
                    ' to the intersection routine, just as in the line-arc test.
                    l1 = New LineSegment(this_wire_form(0, 0), this_wire_form(1, 0), this_wire_form(0, 1), this_wire_form(1, 1))
                    l1.set_vector()
                ElseIf arc_counter = 1 Then
                    l2 = New LineSegment(this_wire_form(0, 0), this_wire_form(1, 0), this_wire_form(0, 1), this_wire_form(1, 1))
                    l2.set_vector()
                End If
            End If
            arc_counter = arc_counter + 1
        Next this_user_layer_gfx
        If ((l1 IsNot Nothing) And (l2 IsNot Nothing)) Then
            Debug.Print("got 2 lines")
            Dim li As line_intersection = line_intersection_with_line(l1, l2)
            ' The status text is printed for every outcome, but a marker is drawn only when the
            ' result carries a point.
            Debug.Print("Status: " + li.status)
            If li.pt IsNot Nothing Then
                this_wire_form = app.Utility.CreateCircleXYR(li.pt.x, li.pt.y, margin)
                draw_circle_on_userlayer(this_wire_form)
            End If
        End If

    End Sub


End Class
