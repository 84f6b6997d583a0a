' Turns the selected user-layer graphics into shield-wall outlines with the mask engine and writes
' the results back into the PCB document. The selected shapes are collected in the shared mask
' held by mod_public_items and checked against the board outline. If any vertex falls outside it,
' the work goes to make_wall_with_board_outline_with_cutout; otherwise the shapes are merged and
' smoothed here. The smoothed walls become user-layer graphics, an enlarged copy becomes trace/via
' obstructs and optionally soldermask, and a copy is left in contour_mask before frm_get_hole_name
' continues the flow.
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports MGCPCB
Imports LogicNP.CryptoLicensing
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    Public Sub add_walls_with_cutout()
        Dim cll As New ArrayList
        lbl_status.Text = "Creating wall objects from userlayer objects . . ."
        ' DoEvents lets the label repaint before the slow mask work that follows.
        System.Windows.Forms.Application.DoEvents()

        mskeng = Nothing
        ' A fresh engine is created on each run, so no masks from an earlier run carry over.
        mskeng = CreateObject("MGCPCBEngines.MaskEngine", "")
        mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit1nm
        ' Matching the document unit lets coordinates read with emeUnitCurrent go straight back
        ' into calls that take epcbUnitCurrent.
        mskeng.CurrentUnit = doc.CurrentUnit


        Dim uls As UserLayerGfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectSelected, "*")
        Dim os As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim tmsk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim ttmsk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        If uls.Count = 0 Then
            lbl_status.Text = "Nothing selected."
            System.Windows.Forms.Application.DoEvents()
        Else

            Dim w As Double = wall_thickness
            Debug.Print("w is " & w)
            Dim w2 As Double = w / 2
            Debug.Print("w2 is " & w2)

            mod_public_items.Mask = Nothing
            mod_public_items.Mask = mskeng.Masks.Add
            mod_public_items.Shapes = mod_public_items.Mask.Shapes
            ' Clears the shapes collection so that only shapes added in the loop below are in the
            ' mask.
            mod_public_items.Shapes.Delete()

            Debug.Print("1")

            Dim i As Integer
            Dim i_ul As Integer = 0
            For Each ul As UserLayerGfx In uls
                i_ul = i_ul + 1

                Dim bl As Geometry = ul.Geometry
                Dim p As Object = bl(EPcbUnit.epcbUnitCurrent)
                ' The array is indexed (coordinate, point), with x in row 0 and y in row 1, so the
                ' upper bound of dimension 2 plus one is the point count.
                Dim num_points As Integer = UBound(p, 2) + 1
                If bl.IsCircle Then
                    ' Despite its name, this holds half the text box value and is passed as the
                    ' radius.
                    Dim diameter As Double = CDbl(txt_screw_mount_boss_diameter.Text) / 2
                    Dim q(2, 2) As Object

                    ' The circle is centred on the geometry's second point, p(0,1) and p(1,1).
                    q = app.Utility.CreateCircleXYR(CDbl(p(0, 1)), CDbl(p(1, 1)), diameter)
                    mod_public_items.Shapes.AddByPointsArray(num_points, q, True)
                ElseIf bl.IsClosed Then
                    mod_public_items.Shapes.AddByPointsArray(num_points, p, True)
                    Debug.Print("got closed loop")
                Else
                    Debug.Print("got open line")
                    ' An open line is widened into a band of width w with round ends, so even a
                    ' single segment yields an area.
                    mod_public_items.Shapes.AddByPath(num_points, p, w, True, EMaskEngineOversizeType.emeOversizeTypeRound)
                End If
                Debug.Print("pass number " & i_ul)
                Debug.Print("there are " & mod_public_items.Mask.Shapes.Count & " shapes in msk.shapes")
            Next

            ' Set when any vertex of any shape lies outside the board outline; one such vertex is
            ' enough to send all the shapes down the board-outline path.
            Dim something_not_completely_enclosed As Boolean = False
            Dim bo As BoardOutline = doc.BoardOutline
            Dim g As Geometry = bo.Geometry
            For Each os In mod_public_items.Mask.Shapes
                Dim oshape As Object = os.Item(EMaskEngineUnit.emeUnitCurrent)

                For i = 0 To UBound(oshape, 2)
                    Dim x As Double = oshape(0, i)
                    Dim y As Double = oshape(1, i)

                    If Not g.IsPointEnclosed(x, y) Then
                        something_not_completely_enclosed = True
                    End If
                Next
            Next


            Debug.Print("1.5")

            If something_not_completely_enclosed = True Then
                'make wall based on bo
                Debug.Print("going to make_wall_with_board_outline")
                make_wall_with_board_outline_with_cutout(uls)
            Else
                'we are good.  boardoutline fully encloses


                mod_public_items.Mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, mod_public_items.Mask)
                Dim it_num As Integer = smoothing_factor 'gets a little expensive computationally with largers numbers
                ' This is a morphological closing that fills gaps and notches and rounds corners.
                ' The mask grows it_num times by w2, then shrinks 2*it_num times by w2/2, so the
                ' net size change is zero. For example, with it_num 2 and w 1, it grows 0.5 twice
                ' (1.0) and shrinks 0.25 four times (1.0). AbsorbHoles removes enclosed holes at
                ' each step.
                For i = 1 To it_num
                    mod_public_items.Mask.Oversize(w2, EMaskEngineOversizeType.emeOversizeTypeRound)
                    mod_public_items.Mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, mod_public_items.Mask)
                    mod_public_items.Mask.AbsorbHoles()
                Next
                For i = 1 To 2 * it_num - 1
                    mod_public_items.Mask.Oversize(-w2 / 2, EMaskEngineOversizeType.emeOversizeTypeRound)
                    mod_public_items.Mask.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, mod_public_items.Mask)
                    mod_public_items.Mask.AbsorbHoles()
                Next
                ' The last shrink step stands alone. With a smoothing factor of 0, neither loop
                ' runs, so only this step applies and the result is w2/2 smaller than the merged
                ' shapes.
                mod_public_items.Mask.Oversize(-w2 / 2, EMaskEngineOversizeType.emeOversizeTypeRound)


                Dim ul As UserLayer = doc.FindUserLayer(rf_walls_output_userlayer)
                ' This loop exits once a name resolves to a user layer, or when the prompt is left empty.
                While ul Is Nothing
                    Dim new_layer_name As String = rf_walls_output_userlayer
                    new_layer_name = InputBox(new_layer_name & " is not a valid userlayer.  Please enter the name of a valid userlayer.", "We need a userlayer to proceed . . .")
                    If String.IsNullOrEmpty(new_layer_name) Then
                        lbl_status.Text = "No userlayer given."
                        System.Windows.Forms.Application.DoEvents()
                        Exit Sub
                    End If
                    ul = doc.FindUserLayer(new_layer_name)
                End While


                For Each os In mod_public_items.Mask.Shapes
                    Dim oshape As Object = os.Item(EMaskEngineUnit.emeUnitCurrent)
                    Dim num_points As Integer = UBound(oshape, 2) + 1
                    ' Each shape gets its own transaction. If TransactionStart returns False, that
                    ' shape is skipped without notice.
                    If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                        Dim user_layer_gfx As UserLayerGfx = doc.PutUserLayerGfx(ul, 0, num_points, oshape, False, Nothing, EPcbUnit.epcbUnitCurrent)
                        doc.TransactionEnd(True)
                    End If
                Next

                tmsk = mskeng.Masks.Add
                ttmsk = mskeng.Masks.Add
                tmsk.Shapes.AddByMask(mod_public_items.Mask)
                ' The obstruct outline is the wall grown by both clearances, which keeps traces
                ' and vias that far from the wall.
                tmsk.Oversize(route_clearance + cutout_clearance, EMaskEngineOversizeType.emeOversizeTypeRound)
                For Each os In tmsk.Shapes
                    Dim oshape As Object = os.Item(EMaskEngineUnit.emeUnitCurrent)
                    Dim num_points As Integer = UBound(oshape, 2) + 1
                    If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                        doc.PutObstruct(0, 0, num_points, oshape, EPcbObstructType.epcbObstructTraceVia)
                        doc.TransactionEnd(True)
                    End If
                Next


                If bo_sm_clearance = True Then
                    ' The soldermask shapes are copied from the enlarged obstruct mask, not from
                    ' the bare wall, and are placed on both the top and bottom sides.
                    ttmsk.Shapes.AddByMask(tmsk)
                    For Each os In ttmsk.Shapes
                        Dim oshape As Object = os.Item(EMaskEngineUnit.emeUnitCurrent)
                        Dim num_points As Integer = UBound(oshape, 2) + 1
                        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                            doc.PutFabricationLayerGfx(EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideTop, 0, num_points, oshape)
                            doc.PutFabricationLayerGfx(EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideBottom, 0, num_points, oshape)

                            doc.TransactionEnd(True)
                        End If
                    Next

                End If

                contour_mask = Nothing
                contour_mask = mskeng.Masks.Add
                contour_mask.Shapes.AddByMask(mod_public_items.Mask)

                ' contour_mask and contour_mode are left set here for the hole-name form to use
                ' after this method returns.
                contour_mode = 2 'inside of mask

                ' TopMost is cleared so the newly shown form can appear in front of this one.
                Me.TopMost = False
                frm_get_hole_name.Show()

            End If
        End If


        lbl_status.Text = "Done with draw_mask_from_shapes"
        System.Windows.Forms.Application.DoEvents()
        ' Releases the shared mask references, so callers see Nothing here after this method
        ' finishes.
        mod_public_items.Mask = Nothing
        mod_public_items.TempMask = Nothing
        tmsk = Nothing
        ttmsk = Nothing
        os = Nothing
        mod_public_items.Shapes = Nothing
        mod_public_items.TempShapes = Nothing
    End Sub

End Class
