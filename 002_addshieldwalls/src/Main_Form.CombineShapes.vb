' Merges every design object that carries the SHIELDS property with value True into as few shapes
' as possible. It does this separately for copper areas, solder mask graphics and placement
' obstructs on the top and bottom layers. Each of the six passes runs in its own document
' transaction. A pass feeds the marked objects' outlines, minus their own cutouts, into one shared
' mask through add_outline_without_cutouts, deletes the originals, ORs the mask into merged
' shapes, and recreates one object per solid shape with its holes cut back in. The helper takes
' its scratch masks from mskeng, so the engine must be created before the first pass, and a
' failing pass does not stop the ones after it.
Imports LogicNP.CryptoLicensing
Imports MGCPCB
Imports MASKENGINEAUTOMATIONCONTROLLERLib

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

#Region " Combine "

    ' Combines shapes marked with the SHIELDS property through mask engine boolean operations

    Public Sub combine_shapes()


        Dim cp As ConductiveAreas
        Dim con_cp As ConductiveArea
        Dim FL_Gfxs As FabricationLayerGfxs
        Dim fl_gfx As FabricationLayerGfx
        Dim pl_objs As PlacementObstructs
        Dim pl_obj As PlacementObstruct

        Dim msk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim sp As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim csp As MASKENGINEAUTOMATIONCONTROLLERLib.Shape

        Dim geo As MGCPCB.Geometry

        ' Left untyped so it can take the two-dimensional point arrays that the PCB and mask
        ' engine calls return; row 0 holds x and row 1 holds y, one column per vertex, as the
        ' IsPointEnclosed calls below read them.
        Dim pts
        Dim pt_cnt As Integer

        Dim nt As Net
        Dim ppts As Properties
        Dim ppt As [property]

        ' Written onto every recreated object and matching the test in each pass, so a later run
        ' picks up the merged objects again and merges them with any newly marked ones.
        Dim pn As String = "SHIELDS"
        Dim pv As String = "True"


        ' The engine is stored in the form field mskeng, which add_outline_without_cutouts also
        ' uses; its unit follows the document so point arrays move between the two without
        ' conversion.
        mskeng = Nothing
        mskeng = CreateObject("MGCPCBEngines.MaskEngine")
        mskeng.Resolution = EMaskEngineResolutionUnit.emeResolutionUnit1nm
        mskeng.CurrentUnit = doc.CurrentUnit
        ' One mask is reused by all six passes; each pass empties it before filling it.
        msk = mskeng.Masks.Add

        ' Merged copper areas are placed on the net named in the chassis-net combo box. This check
        ' runs before any transaction, so a bad name leaves the design unchanged.
        nt = doc.FindNet(cbo_select_chassis_net.Text)

        If nt Is Nothing Then
            MsgBox("Invalid net selection.  Please try again.")
            Exit Sub
        End If

        ' Copper
        ' -----------------------------------------------------------------------------------------

        ' Top Layer
        ' -----------------------------------------------------------------------------------------

        Me.lbl_status.Text = "Combining conductive shapes on the top layer . . ."
        ' Lets the status label repaint before the pass keeps the UI thread busy.
        System.Windows.Forms.Application.DoEvents()

        ' Combine conductive shapes
        Try

            ' If the transaction cannot start, this pass is skipped with no message. DRC mode none
            ' keeps the edits inside it from being checked as they are made.
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then


                ' Empties the shared mask; without this, shapes from an earlier pass would be
                ' recreated on this layer.
                msk.Shapes.Delete()
                msk.Clear()
                ' Layer 1 is read as the top copper layer; the bottom pass uses doc.LayerCount.
                cp = doc.ConductiveAreas(EPcbSelectionType.epcbSelectAll, 1)

                For Each con_cp In cp
                    ppts = con_cp.Properties
                    For Each ppt In ppts
                        If ppt.Name = "SHIELDS" And ppt.Value = "True" Then
                            geo = con_cp.Geometry
                            pts = geo.Points(EPcbUnit.epcbUnitCurrent)
                            ' UBound on dimension 2 gives the last vertex column, so an outline
                            ' with columns 0 to 3 yields pt_cnt 4.
                            pt_cnt = UBound(pts, 2) + 1
                            ' Only filled areas add an outline to the mask, but the marked area is
                            ' deleted whether it is filled or not.
                            If geo.Filled = True Then
                                add_outline_without_cutouts(msk, geo, pt_cnt, pts)
                            End If

                            ' Removing the source now keeps it from lying under the merged area
                            ' placed later in this pass.
                            con_cp.Delete()

                        End If
                    Next
                Next

                ' ORing the mask with itself unions all added outlines. Two overlapping rectangles
                ' spanning x 0 to 10 and 5 to 15 come out as one solid shape spanning 0 to 15, and
                ' any region they ring but do not cover comes out as a non-solid hole shape.
                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)

                For Each sp In msk.Shapes
                    pts = sp.Points(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                    pt_cnt = UBound(pts, 2) + 1

                    ' Only solid shapes become new areas; hole shapes are used by the inner loop.
                    If sp.Solid = True Then
                        ' The new area goes on layer 1 and the selected net, and the tag lets a
                        ' later run find it as a shield object.
                        con_cp = doc.PutConductiveArea(1, nt, pt_cnt, pts)
                        con_cp.PutProperty(pn, pv)

                        ' A hole is cut only into the new area whose outline holds it.
                        For Each csp In msk.Shapes
                            pts = csp.Points(EMaskEngineUnit.emeUnitCurrent)
                            ' Only the hole's first vertex, pts(0, 0) and pts(1, 0), is tested
                            ' against the new outline, and every shape of the mask is scanned
                            ' again for each solid shape.
                            If csp.Solid = False AndAlso con_cp.Geometry.IsPointEnclosed(pts(0, 0), pts(1, 0)) Then
                                con_cp.Geometry.PutCutout(pts)
                            End If
                        Next

                    End If
                Next


                ' Commits this pass's deletions and new areas together.
                doc.TransactionEnd(True)

            End If

        Catch Ex As Exception

            ' The catch ends the transaction with False. Shapes deleted before the error are
            ' restored, and the exception is reported.
            doc.TransactionEnd(False)
            MsgBox("Combining conductive shapes on the top layer failed: " & Ex.Message)

        End Try


        ' Bottom Layer
        ' -----------------------------------------------------------------------------------------

        Me.lbl_status.Text = "Combining conductive shapes on the bottom layer . . ."
        System.Windows.Forms.Application.DoEvents()

        ' Combine conductive shapes
        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then


                msk.Shapes.Delete()
                msk.Clear()
                ' doc.LayerCount is the last layer, used as bottom copper; on a four-layer board
                ' it is layer 4. The rest of the pass matches the top copper pass.
                cp = doc.ConductiveAreas(EPcbSelectionType.epcbSelectAll, doc.LayerCount)

                For Each con_cp In cp
                    ppts = con_cp.Properties
                    For Each ppt In ppts
                        If ppt.Name = "SHIELDS" And ppt.Value = "True" Then
                            geo = con_cp.Geometry
                            pts = geo.Points(EPcbUnit.epcbUnitCurrent)
                            pt_cnt = UBound(pts, 2) + 1
                            If geo.Filled = True Then
                                add_outline_without_cutouts(msk, geo, pt_cnt, pts)
                            End If

                            con_cp.Delete()

                        End If
                    Next
                Next

                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)

                For Each sp In msk.Shapes
                    pts = sp.Points(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                    pt_cnt = UBound(pts, 2) + 1

                    If sp.Solid = True Then
                        ' Placed back on the same last layer the originals were read from.
                        con_cp = doc.PutConductiveArea(doc.LayerCount, nt, pt_cnt, pts)
                        con_cp.PutProperty(pn, pv)

                        For Each csp In msk.Shapes
                            pts = csp.Points(EMaskEngineUnit.emeUnitCurrent)
                            If csp.Solid = False AndAlso con_cp.Geometry.IsPointEnclosed(pts(0, 0), pts(1, 0)) Then
                                con_cp.Geometry.PutCutout(pts)
                            End If
                        Next

                    End If
                Next

                doc.TransactionEnd(True)

            End If

        Catch Ex As Exception

            doc.TransactionEnd(False)
            MsgBox("Combining conductive shapes on the bottom layer failed: " & Ex.Message)

        End Try


        ' Solder mask
        ' -----------------------------------------------------------------------------------------

        ' Top Layer
        ' -----------------------------------------------------------------------------------------

        Me.lbl_status.Text = "Combining Solder Mask shapes on the top layer . . ."
        System.Windows.Forms.Application.DoEvents()

        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then


                msk.Shapes.Delete()
                msk.Clear()
                ' Solder mask graphics are selected by side, not by layer number.
                FL_Gfxs = doc.FabricationLayerGfxs(EPcbFabricationType.epcbFabSoldermask, EPcbSelectionType.epcbSelectAll, EPcbSide.epcbSideTop)

                For Each fl_gfx In FL_Gfxs
                    ppts = fl_gfx.Properties
                    For Each ppt In ppts
                        If ppt.Name = "SHIELDS" And ppt.Value = "True" Then
                            geo = fl_gfx.Geometry
                            pts = geo.Points(EPcbUnit.epcbUnitCurrent)
                            pt_cnt = UBound(pts, 2) + 1
                            ' Unlike copper there is no Filled test, so every marked solder mask
                            ' graphic feeds the mask.
                            add_outline_without_cutouts(msk, geo, pt_cnt, pts)

                            fl_gfx.Delete()

                        End If
                    Next
                Next

                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)

                For Each sp In msk.Shapes
                    pts = sp.Points(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                    pt_cnt = UBound(pts, 2) + 1

                    If sp.Solid = True Then
                        ' Recreated on the top solder mask side; apart from side, count and
                        ' points, the bottom pass passes the same arguments.
                        fl_gfx = doc.PutFabricationLayerGfx(EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideTop, 0, pt_cnt, pts, True)
                        fl_gfx.PutProperty(pn, pv)

                        For Each csp In msk.Shapes
                            pts = csp.Points(EMaskEngineUnit.emeUnitCurrent)
                            If csp.Solid = False AndAlso fl_gfx.Geometry.IsPointEnclosed(pts(0, 0), pts(1, 0)) Then
                                fl_gfx.Geometry.PutCutout(pts)
                            End If
                        Next

                    End If
                Next

                ' Commits the top solder mask changes.
                doc.TransactionEnd(True)

            End If

        Catch Ex As Exception

            doc.TransactionEnd(False)
            MsgBox("Combining Solder Mask shapes on the top layer failed: " & Ex.Message)

        End Try


        ' Bottom Layer
        ' -----------------------------------------------------------------------------------------

        Me.lbl_status.Text = "Combining Solder Mask shapes on the bottom layer . . ."
        System.Windows.Forms.Application.DoEvents()

        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then


                msk.Shapes.Delete()
                msk.Clear()
                ' Same steps as the top solder mask pass, on the bottom side.
                FL_Gfxs = doc.FabricationLayerGfxs(EPcbFabricationType.epcbFabSoldermask, EPcbSelectionType.epcbSelectAll, EPcbSide.epcbSideBottom)

                For Each fl_gfx In FL_Gfxs
                    ppts = fl_gfx.Properties
                    For Each ppt In ppts
                        If ppt.Name = "SHIELDS" And ppt.Value = "True" Then
                            geo = fl_gfx.Geometry
                            pts = geo.Points(EPcbUnit.epcbUnitCurrent)
                            pt_cnt = UBound(pts, 2) + 1
                            add_outline_without_cutouts(msk, geo, pt_cnt, pts)

                            fl_gfx.Delete()

                        End If
                    Next
                Next

                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)

                For Each sp In msk.Shapes
                    pts = sp.Points(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                    pt_cnt = UBound(pts, 2) + 1

                    If sp.Solid = True Then
                        fl_gfx = doc.PutFabricationLayerGfx(EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideBottom, 0, pt_cnt, pts, True)
                        fl_gfx.PutProperty(pn, pv)

                        For Each csp In msk.Shapes
                            pts = csp.Points(EMaskEngineUnit.emeUnitCurrent)
                            If csp.Solid = False AndAlso fl_gfx.Geometry.IsPointEnclosed(pts(0, 0), pts(1, 0)) Then
                                fl_gfx.Geometry.PutCutout(pts)
                            End If
                        Next

                    End If
                Next

                doc.TransactionEnd(True)

            End If

        Catch Ex As Exception

            doc.TransactionEnd(False)
            MsgBox("Combining Solder Mask shapes on the bottom layer failed: " & Ex.Message)

        End Try

        ' Place Obstructs
        ' -----------------------------------------------------------------------------------------

        ' Top Layer
        ' -----------------------------------------------------------------------------------------

        Me.lbl_status.Text = "Combining Placement Obstructs on the top layer . . ."
        System.Windows.Forms.Application.DoEvents()

        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then


                msk.Shapes.Delete()
                msk.Clear()
                ' Placement obstructs are selected by layer number, with 1 as top just as for
                ' copper.
                pl_objs = doc.PlacementObstructs(EPcbSelectionType.epcbSelectAll, 1)

                For Each pl_obj In pl_objs
                    ppts = pl_obj.Properties
                    For Each ppt In ppts
                        If ppt.Name = "SHIELDS" And ppt.Value = "True" Then
                            geo = pl_obj.Geometry
                            pts = geo.Points(EPcbUnit.epcbUnitCurrent)
                            pt_cnt = UBound(pts, 2) + 1
                            ' As with solder mask, there is no Filled test here.
                            add_outline_without_cutouts(msk, geo, pt_cnt, pts)

                            pl_obj.Delete()

                        End If
                    Next
                Next

                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)

                For Each sp In msk.Shapes
                    pts = sp.Points(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                    pt_cnt = UBound(pts, 2) + 1

                    If sp.Solid = True Then
                        ' Layer 1 again; the other numeric arguments are the same in the bottom
                        ' pass.
                        pl_obj = doc.PutPlacementObstruct(1, 0, pt_cnt, pts, 1)
                        pl_obj.PutProperty(pn, pv)

                        For Each csp In msk.Shapes
                            pts = csp.Points(EMaskEngineUnit.emeUnitCurrent)
                            If csp.Solid = False AndAlso pl_obj.Geometry.IsPointEnclosed(pts(0, 0), pts(1, 0)) Then
                                pl_obj.Geometry.PutCutout(pts)
                            End If
                        Next

                    End If
                Next

                doc.TransactionEnd(True)

            End If

        Catch Ex As Exception

            doc.TransactionEnd(False)
            MsgBox("Combining Placement Obstructs on the top layer failed: " & Ex.Message)

        End Try


        ' Bottom Layer
        ' -----------------------------------------------------------------------------------------

        Me.lbl_status.Text = "Combining Placement Obstructs on the bottom layer . . ."
        System.Windows.Forms.Application.DoEvents()

        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then


                msk.Shapes.Delete()
                msk.Clear()
                ' Bottom obstructs come from the last layer, doc.LayerCount.
                pl_objs = doc.PlacementObstructs(EPcbSelectionType.epcbSelectAll, doc.LayerCount)

                For Each pl_obj In pl_objs
                    ppts = pl_obj.Properties
                    For Each ppt In ppts
                        If ppt.Name = "SHIELDS" And ppt.Value = "True" Then
                            geo = pl_obj.Geometry
                            pts = geo.Points(EPcbUnit.epcbUnitCurrent)
                            pt_cnt = UBound(pts, 2) + 1
                            add_outline_without_cutouts(msk, geo, pt_cnt, pts)

                            pl_obj.Delete()

                        End If
                    Next
                Next

                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)
                msk.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, msk)

                For Each sp In msk.Shapes
                    pts = sp.Points(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                    pt_cnt = UBound(pts, 2) + 1

                    If sp.Solid = True Then
                        ' Recreated on the last layer, matching where the originals were read.
                        pl_obj = doc.PutPlacementObstruct(doc.LayerCount, 0, pt_cnt, pts, 1)
                        pl_obj.PutProperty(pn, pv)

                        For Each csp In msk.Shapes
                            pts = csp.Points(EMaskEngineUnit.emeUnitCurrent)
                            If csp.Solid = False AndAlso pl_obj.Geometry.IsPointEnclosed(pts(0, 0), pts(1, 0)) Then
                                pl_obj.Geometry.PutCutout(pts)
                            End If
                        Next

                    End If
                Next

                doc.TransactionEnd(True)

            End If

        Catch Ex As Exception

            doc.TransactionEnd(False)
            MsgBox("Combining Placement Obstructs on the bottom layer failed: " & Ex.Message)

        End Try


        ' End
        ' -----------------------------------------------------------------------------------------

        Me.lbl_status.Text = "Combining objects is complete."
        ' Shown even when some passes failed or were skipped, since each failure already had its
        ' own message box.
        System.Windows.Forms.Application.DoEvents()

        ' Drops the references; the next call to combine_shapes creates a fresh engine and mask.
        mskeng = Nothing
        msk = Nothing


    End Sub

    ''' <summary>
    ''' Adds a shield object's outline (pt_cnt points pts of geo) to msk with the object's own
    ''' cutouts taken out first, so they stay open where no other object covers them.
    ''' </summary>
    Private Sub add_outline_without_cutouts(ByVal msk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask, ByVal geo As MGCPCB.Geometry, ByVal pt_cnt As Integer, ByVal pts As Object)
        ' Both scratch masks come from mskeng, so combine_shapes must have created the engine
        ' before this is called.
        Dim one As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add
        Dim cut_msk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add
        Dim cut As MGCPCB.Geometry
        Dim cut_pts As Object
        ' Starts from the outline points alone; each cutout read from geo.Cutouts is then
        ' subtracted.
        one.Shapes.AddByPointsArray(pt_cnt, pts)
        ' An object without cutouts skips the loop, and its outline is added unchanged.
        For Each cut In geo.Cutouts
            cut_pts = cut.Points(EPcbUnit.epcbUnitCurrent)
            ' Clearing before each cutout means only the current cutout is subtracted, not one
            ' already taken out.
            cut_msk.Clear()
            cut_msk.Shapes.AddByPointsArray(UBound(cut_pts, 2) + 1, cut_pts)
            ' Subtracting here, before the caller ORs all outlines, keeps the hole open unless
            ' another shield object covers it. A square from 0 to 10 with a cutout from 4 to 6
            ' leaves a solid ring around an open 4 to 6 square.
            one.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, cut_msk)
        Next
        ' Copies the result into the caller's mask, where the caller later ORs it with the other
        ' objects' outlines.
        msk.Shapes.AddByMask(one, True)
    End Sub

#End Region


End Class
