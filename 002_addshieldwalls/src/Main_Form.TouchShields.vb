' Builds a shield wall along the inside of the board outline and places it on the chassis net. The
' board outline and route border are loaded into mask-engine masks and cut down to bands near the
' edge by subtracting a shrunken, smoothed copy of the outline. Boss pads and wall paths from a
' source user layer are merged in, then each band is smoothed, kept out of the ring of width
' wall_thickness_ext just outside its outline, and reduced by keep-clear shapes and, optionally,
' traces. The board-based band goes to place_sm_shapes_for_touch_shields and the route-border band
' to place_shapes_for_touch_shields, which writes conductive areas and placement obstructs inside
' one transaction. The form state read here includes doc, app, mskeng, shield_side, trace_removal,
' smoothing_factor and the clearance values.
Imports MGCPCB
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports System.ComponentModel
Imports System.Math

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region


    ''' <summary>
    ''' Opens no transaction of its own. Before the two placement calls at the end, its only change
    ''' to the design is deleting open graphics from the keep-clear layer.
    ''' </summary>
    Public Sub add_wall_for_shield_around_board_outline()
        ' this routine should not be affected by the setbacks.

        Dim gfx As UserLayerGfx
        Dim gfxs As UserLayerGfxs
        Dim bo As BoardOutline
        Dim rb As RouteBorder
        Dim geo As Geometry
        Dim points As Object
        Dim j As Integer, smoothing As Integer, points_count As Integer
        Dim ll As Double, circle_radius As Double
        Dim ua As Double, ub As Double
        Dim external_wall_shape As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim userlayer As UserLayer
        Dim net As Net
        Dim pt1 As New Point2D

        net = doc.FindNet(cbo_select_chassis_net.Text)

        Dim msk_board As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_board_oversized As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_rb As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_rb_oversized As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_soldermask_clearance As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_routeborder As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_soldermask_clearance_oversized As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_rf_walls_clear As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_traces As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim msk_dxf As MASKENGINEAUTOMATIONCONTROLLERLib.Mask

        ' A missing net ends the routine before any mask work, so nothing is changed.
        If net Is Nothing Then
            MsgBox("the selected net can't be found in this design." & vbCrLf & vbCrLf & "Exiting now.")
            Exit Sub
        End If

        Debug.Print(1)
        mskeng = Nothing
        ' A new engine is created on each call, so its Masks collection starts empty. Setting the
        ' design's current unit makes every oversize amount below a design-unit value.
        mskeng = CreateObject("MGCPCBEngines.MaskEngine")
        mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit1nm
        mskeng.CurrentUnit = doc.CurrentUnit

        ' ll is the wall width. circle_radius, half of it, is the step size of the smoothing
        ' passes below.
        ll = wall_thickness_ext
        circle_radius = ll / 2

        msk_board = mskeng.Masks.Add
        msk_board_oversized = mskeng.Masks.Add
        msk_rb = mskeng.Masks.Add
        msk_rb_oversized = mskeng.Masks.Add
        msk_soldermask_clearance = mskeng.Masks.Add
        msk_routeborder = mskeng.Masks.Add
        msk_soldermask_clearance_oversized = mskeng.Masks.Add
        msk_rf_walls_clear = mskeng.Masks.Add

        userlayer = Nothing
        userlayer = doc.FindUserLayer(cbo_rf_walls_clear_userlayer.Text)
        If Not (userlayer Is Nothing) Then
            gfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_rf_walls_clear_userlayer.Text)

            ' Closed shapes on the keep-clear layer become regions cut out of both bands near the
            ' end. Open shapes enclose no area and are deleted from the design here, outside any
            ' transaction.
            For Each gfx In gfxs
                geo = gfx.Geometry
                If geo.IsClosed Then
                    points = geo(EPcbUnit.epcbUnitCurrent)
                    ' The point array's second dimension indexes vertices, so its upper bound plus
                    ' one is the vertex count the engine expects.
                    points_count = UBound(points, 2) + 1
                    msk_rf_walls_clear.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)
                Else
                    gfx.Delete()
                End If
            Next
        End If

        Debug.Print(2)

        ' board
        bo = doc.BoardOutline
        ' The board outline seeds four masks: the board band, a copy to grow into an outer ring,
        ' the route-border working copy and the interior clearance region.
        geo = bo.Geometry
        points = geo(EPcbUnit.epcbUnitCurrent)
        points_count = UBound(points, 2) + 1
        msk_board.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)
        msk_board_oversized.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)

        ' box for the userlayer
        msk_routeborder.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)
        msk_soldermask_clearance.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)

        ' route border
        rb = doc.RouteBorder
        geo = rb.Geometry
        points = geo(EPcbUnit.epcbUnitCurrent)
        points_count = UBound(points, 2) + 1
        msk_rb.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)
        msk_rb_oversized.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)
        '=========

        Debug.Print(3)
        ' Growing by ll and subtracting the original leaves a ring ll wide just outside each
        ' outline. It is subtracted near the end so that no part of a band lies in that ring.
        msk_board_oversized.Oversize(ll, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
        msk_board_oversized.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_board)

        msk_rb_oversized.Oversize(ll, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
        msk_rb_oversized.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_rb)

        ' Shrinking by ll plus soldermask_clearance gives the interior that the bands are cut away
        ' from. For example, ll 1 and soldermask_clearance 0.2 put its edge 1.2 inside the
        ' outline.
        msk_soldermask_clearance.Oversize(-ll - soldermask_clearance, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        ' Each pass grows by circle_radius, merges overlaps and fills holes. The next loop plus
        ' the single step after it shrink by circle_radius/2 a total of 2*smoothing times, so the
        ' net offset is zero while narrow gaps and sharp inner corners close. Example: smoothing 2
        ' and ll 1 grow 2×0.5 = 1.0, then shrink 3×0.25 + 0.25 = 1.0. With smoothing 0 neither
        ' loop runs and only the final 0.25 shrink applies.
        smoothing = smoothing_factor
        For j = 1 To smoothing
            msk_soldermask_clearance.Oversize(circle_radius, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_soldermask_clearance.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_soldermask_clearance)
            msk_soldermask_clearance.AbsorbHoles()
        Next
        For j = 1 To (2 * smoothing - 1)
            msk_soldermask_clearance.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_soldermask_clearance.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_soldermask_clearance)
            msk_soldermask_clearance.AbsorbHoles()
        Next
        msk_soldermask_clearance.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
        ' Subtracting the interior leaves msk_board as a band about ll + soldermask_clearance wide
        ' along the inside of the outline. msk_rb keeps only the part of the route border outside
        ' that interior.
        msk_board.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_soldermask_clearance)
        msk_rb.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_soldermask_clearance)

        msk_soldermask_clearance_oversized.Shapes.AddByMask(msk_soldermask_clearance, True)

        ' oversize for soldermask_clearance on the route border
        msk_soldermask_clearance_oversized.Oversize(soldermask_clearance, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
        ' Growing the copy back by soldermask_clearance and subtracting it leaves msk_routeborder
        ' as a band about ll wide inside the board outline.
        msk_routeborder.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_soldermask_clearance_oversized)

        Debug.Print(4)

        userlayer = Nothing
        ' The sources are every graphic on the chosen user layer. When no layer of that name
        ' exists, the sources are the user-layer graphics currently selected on any layer.
        userlayer = doc.FindUserLayer(cbo_external_walls_boss_source.Text)
        If Not (userlayer Is Nothing) Then
            gfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_external_walls_boss_source.Text)
        Else
            gfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*")
        End If

        For Each gfx In gfxs
            geo = gfx.Geometry
            points = geo(EPcbUnit.epcbUnitCurrent)
            points_count = UBound(points, 2) + 1
            ' Circles and closed shapes are replaced by a circle centred on column 1 of the point
            ' array, with radius boss diameter / 2 + cutout clearance (for example, 3 and 0.5 give
            ' 2). Both text boxes are converted at run time, so non-numeric text raises an error
            ' here.
            If geo.IsCircle Or geo.IsClosed Then
                points = app.Utility.CreateCircleXYR(points(0, 1), points(1, 1), (txt_screw_mount_boss_diameter.Text / 2) + txt_cutout_to_sm_clearance.Text)
                points_count = UBound(points, 2) + 1
                msk_board.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)
                msk_rb.Shapes.AddByPointsArray(points_count, points, True, EMaskEngineUnit.emeUnitCurrent)
            Else
                ' Open graphics are added as stroked paths of their own line width, so wall
                ' segments drawn on the source layer join both bands.
                msk_board.Shapes.AddByPath(points_count, points, geo.LineWidth(EPcbUnit.epcbUnitCurrent), True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                msk_rb.Shapes.AddByPath(points_count, points, geo.LineWidth(EPcbUnit.epcbUnitCurrent), True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            End If
        Next

        Debug.Print(5)

        ' Applies the same zero-net grow-and-shrink as above, but without hole filling, so pads
        ' and paths blend into the bands with rounded joints. msk_rb and msk_routeborder are
        ' smoothed the same way below.
        smoothing = smoothing_factor
        For j = 1 To smoothing
            msk_board.Oversize(circle_radius, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_board.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_board)
        Next
        For j = 1 To (2 * smoothing - 1)
            msk_board.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_board.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_board)
        Next
        msk_board.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        smoothing = smoothing_factor
        For j = 1 To smoothing
            msk_rb.Oversize(circle_radius, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_rb.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_rb)
        Next
        For j = 1 To (2 * smoothing - 1)
            msk_rb.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_rb.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_rb)
        Next
        msk_rb.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        smoothing = smoothing_factor
        For j = 1 To smoothing
            msk_routeborder.Oversize(circle_radius, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_routeborder.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_routeborder)
        Next
        For j = 1 To (2 * smoothing - 1)
            msk_routeborder.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            msk_routeborder.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk_routeborder)
        Next
        msk_routeborder.Oversize(-circle_radius / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
        Debug.Print(6)

        ' Removes the outer rings from the bands, then cuts the keep-clear regions out of both.
        msk_board.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_board_oversized)
        msk_rb.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_rb_oversized)

        msk_routeborder.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_board_oversized)
        msk_rb.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_rf_walls_clear)
        msk_board.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_rf_walls_clear)

        msk_traces = mskeng.Masks.Add
        msk_dxf = mskeng.Masks.Add

        Debug.Print(7)

        ' A shield_side of 0 uses conductor layer 1 and a value of 1 uses the last layer,
        ' doc.LayerCount; any other value places nothing. With trace_removal set,
        ' get_traces_mask's result for that layer and net is subtracted from both bands, and
        ' mskeng.BooleanOp returns a new mask that replaces each variable.
        Select Case shield_side
            Case 0
                If trace_removal Then
                    msk_traces = get_traces_mask(msk_traces, 1, net)
                    msk_board = mskeng.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_board, msk_traces)
                    msk_rb = mskeng.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_rb, msk_traces)
                End If

                ' The board-outline band goes to the solder-mask placement and the route-border
                ' band to the area and obstruct placement.
                place_sm_shapes_for_touch_shields(msk_board, net)
                place_shapes_for_touch_shields(msk_rb, net)

            Case 1
                If trace_removal Then
                    msk_dxf = get_traces_mask(msk_dxf, doc.LayerCount, net)
                    msk_board = mskeng.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_board, msk_dxf)
                    msk_rb = mskeng.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, msk_rb, msk_dxf)
                End If

                place_sm_shapes_for_touch_shields(msk_board, net)
                place_shapes_for_touch_shields(msk_rb, net)
        End Select

        Debug.Print("done")

        ' Drops the engine and mask references, including the shared ones in mod_public_items.
        ' DoEvents lets the status label repaint before returning.
        mskeng = Nothing
        mod_public_items.Mask = Nothing
        external_wall_shape = Nothing
        mod_public_items.Shapes = Nothing

        msk_soldermask_clearance = Nothing
        msk_board = Nothing
        msk_rb = Nothing
        Debug.Print("done with make_wall_with_board_outline")
        lbl_status.Text = "Done adding wall for shield around board outline."
        System.Windows.Forms.Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Each solid shape becomes a conductive area on the net and a placement obstruct, both tagged
    ''' SHIELDS=True. Each hole is cut out of the area and obstruct whose outline holds it.
    ''' </summary>
    Public Sub place_shapes_for_touch_shields(ByVal mask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask, ByVal net As Net)
        Dim touch_shields_cia As ConductorLayerGfx
        Dim touch_shields_place_obstruct As PlacementObstruct
        Dim points_count As Integer
        Dim points As Object
        Dim external_wall_shape As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim hole_shape As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim attribute_name As String = "SHIELDS"
        Dim attribue_value As String = "True"

        ' All placement runs in one transaction with DRC off, and if TransactionStart returns
        ' False nothing is placed. On any exception the transaction is ended with False instead of
        ' committed, and the exception is rethrown to the caller.
        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
          Try
            ' Cases 0 and 1 differ only in the conductor layer (1 or doc.LayerCount) and the first
            ' argument to PutPlacementObstruct. Any other shield_side places nothing but still
            ' ends the transaction with True.
            Select Case shield_side
                Case 0
                    For Each external_wall_shape In mask.Shapes
                        points = external_wall_shape(EMaskEngineUnit.emeUnitCurrent)
                        points_count = UBound(points, 2) + 1
                        ' The mask yields both solid outlines and holes, and only solids become
                        ' areas and obstructs here.
                        If external_wall_shape.Solid = True Then
                            touch_shields_cia = doc.PutConductiveArea(1, net, points_count, points)
                            touch_shields_cia.PutProperty(attribute_name, attribue_value)

                            touch_shields_place_obstruct = doc.PutPlacementObstruct(1, 0, points_count, points)
                            touch_shields_place_obstruct.PutProperty(attribute_name, attribue_value)

                            ' A hole is cut only into the area and obstruct whose outline holds it.
                            For Each hole_shape In mask.Shapes
                                points = hole_shape(EMaskEngineUnit.emeUnitCurrent)
                                ' Only the hole's first vertex is tested, so a hole goes to the
                                ' area that holds its starting point. Every shape in the mask is
                                ' scanned for each solid, so the work grows with the square of the
                                ' shape count.
                                If hole_shape.Solid = False AndAlso touch_shields_cia.Geometry.IsPointEnclosed(points(0, 0), points(1, 0)) Then
                                    touch_shields_cia.Geometry.PutCutout(points)
                                    touch_shields_place_obstruct.Geometry.PutCutout(points)
                                End If
                            Next
                        End If
                    Next
                Case 1
                    For Each external_wall_shape In mask.Shapes
                        points = external_wall_shape(EMaskEngineUnit.emeUnitCurrent)
                        points_count = UBound(points, 2) + 1
                        If external_wall_shape.Solid = True Then
                            touch_shields_cia = doc.PutConductiveArea(doc.LayerCount, net, points_count, points)
                            touch_shields_cia.PutProperty(attribute_name, attribue_value)

                            touch_shields_place_obstruct = doc.PutPlacementObstruct(512, 0, points_count, points)
                            touch_shields_place_obstruct.PutProperty(attribute_name, attribue_value)

                            ' A hole is cut only into the area and obstruct whose outline holds it.
                            For Each hole_shape In mask.Shapes
                                points = hole_shape(EMaskEngineUnit.emeUnitCurrent)
                                If hole_shape.Solid = False AndAlso touch_shields_cia.Geometry.IsPointEnclosed(points(0, 0), points(1, 0)) Then
                                    touch_shields_cia.Geometry.PutCutout(points)
                                    touch_shields_place_obstruct.Geometry.PutCutout(points)
                                End If
                            Next
                        End If
                    Next
            End Select
            ' Commits every area, obstruct and cutout placed above as one step.
            doc.TransactionEnd(True)
          Catch
            doc.TransactionEnd(False)
            Throw
          End Try
        End If

    End Sub
End Class
