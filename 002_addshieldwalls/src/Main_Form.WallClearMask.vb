' Cuts a mask's shapes out of every design object tagged as a shield, across four kinds of objects
' in turn: solder mask fabrication graphics, conductive areas, user layer graphics on the layer
' chosen in the output combo box, and placement obstructs. Each kind runs in its own transaction
' opened with DRC off. A failure in one kind therefore rolls back only that kind, and the others
' still run. The mask itself is only read, and the progress bar and status label are refreshed
' through DoEvents so the form keeps repainting during the loops.
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports MGCPCB

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hands back the mask it receives unchanged, so callers get the input object itself.
    ''' </summary>
    Function get_actual_wall_clear_mask(ByRef clear_mask As Mask) As Mask
        Return clear_mask
    End Function

    ''' <summary>
    ''' Runs the four clearing phases in a fixed order and records any exception in clear_failed; a
    ''' phase whose TransactionStart returns False is skipped without setting the flag or showing a
    ''' message.
    ''' </summary>
    Sub clear_mask_double_take(clear_mask As Mask)
        Dim clear_failed As Boolean = False

        lbl_status.Text = "Clearing Solder Mask . . ."
        ' DoEvents lets the label repaint before the loops start; otherwise the new text would not
        ' appear until the form gets back to its message loop.
        System.Windows.Forms.Application.DoEvents()

        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                ' Selects every solder mask graphic on either side; which of them get cut is
                ' decided by the property check below, not by this query.
                Dim fabricationLayerGfxs As FabricationLayerGfxs = doc.FabricationLayerGfxs(EPcbFabricationType.epcbFabSoldermask, EPcbSelectionType.epcbSelectAll, EPcbSide.epcbSideTopOrBottom, True)
                Dim fabricationLayerGfx As FabricationLayerGfx
                Dim properties As MGCPCB.Properties
                Dim prop As MGCPCB.property

                ' The bar's range is set again in each phase to that phase's object count, so each
                ' phase fills it from the start.
                pb_status.Maximum = fabricationLayerGfxs.Count
                Dim i As Integer = 1

                For Each fabricationLayerGfx In fabricationLayerGfxs
                    properties = fabricationLayerGfx.Properties
                    For Each prop In properties
                        ' Only objects carrying a property named exactly SHIELDS are cut; others
                        ' are counted on the bar but left untouched.
                        If prop.Name = "SHIELDS" Then
                            Dim part As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
                            ' Each shape in the mask becomes its own cutout, so a mask of 3 shapes
                            ' over 2 tagged graphics makes 6 PutCutout calls.
                            For Each part In clear_mask.Shapes
                                ' The shape is read in the mask engine's current unit and handed
                                ' to PutCutout in the PCB's current unit.
                                Dim partObject As Object = part(EMaskEngineUnit.emeUnitCurrent)
                                fabricationLayerGfx.Geometry.PutCutout(partObject, EPcbUnit.epcbUnitCurrent)
                            Next
                        End If
                    Next

                    pb_status.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    i = i + 1
                Next

                pb_status.Value = 0

                ' Committing here keeps the solder mask cutouts even if a later phase fails.
                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            ' An exception ends the transaction with False, so cutouts applied in this phase before
            ' the failure are discarded.
            doc.TransactionEnd(False)
            ' The flag only changes the final status text; the remaining phases still run.
            clear_failed = True
            System.Windows.Forms.MessageBox.Show("Clearing Solder Mask failed: " & ex.Message)
        End Try

        lbl_status.Text = "Clearing Conductive Areas . . ."
        System.Windows.Forms.Application.DoEvents()

        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                ' Selects all conductive areas, then applies the same SHIELDS filter and per-shape
                ' cutout loop as the solder mask phase.
                Dim conductiveAreas As ConductiveAreas = doc.ConductiveAreas(EPcbSelectionType.epcbSelectAll, 0)
                Dim conductiveArea As ConductiveArea
                Dim properties As MGCPCB.Properties
                Dim prop As MGCPCB.property

                pb_status.Maximum = conductiveAreas.Count
                Dim i As Integer = 1

                For Each conductiveArea In conductiveAreas
                    properties = conductiveArea.Properties
                    For Each prop In properties
                        If prop.Name = "SHIELDS" Then
                            Dim part As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
                            For Each part In clear_mask.Shapes
                                Dim partObject As Object = part(EMaskEngineUnit.emeUnitCurrent)
                                conductiveArea.Geometry.PutCutout(partObject, EPcbUnit.epcbUnitCurrent)
                            Next
                        End If
                    Next

                    pb_status.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    i = i + 1
                Next

                pb_status.Value = 0

                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(False)
            clear_failed = True
            System.Windows.Forms.MessageBox.Show("Clearing Conductive Areas failed: " & ex.Message)
        End Try

        lbl_status.Text = "Clearing User Layer Shield objects . . ."
        System.Windows.Forms.Application.DoEvents()

        Try
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                ' The user layer name is taken from the combo box text, so this phase only touches
                ' shield graphics on whichever output layer is currently chosen there.
                Dim userLayerGfxs As UserLayerGfxs = doc.UserLayerGfxs(EPcbSelectionType.epcbSelectAll, cbo_rf_walls_output_userlayer.Text, True)
                Dim userLayerGfx As UserLayerGfx
                Dim properties As MGCPCB.Properties
                Dim prop As MGCPCB.property

                pb_status.Maximum = userLayerGfxs.Count
                Dim i As Integer = 1

                For Each userLayerGfx In userLayerGfxs
                    properties = userLayerGfx.Properties
                    For Each prop In properties
                        If prop.Name = "SHIELDS" Then
                            Dim part As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
                            For Each part In clear_mask.Shapes
                                Dim partObject As Object = part(EMaskEngineUnit.emeUnitCurrent)
                                userLayerGfx.Geometry.PutCutout(partObject, EPcbUnit.epcbUnitCurrent)
                            Next
                        End If
                    Next

                    pb_status.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    i = i + 1
                Next

                pb_status.Value = 0

                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(False)
            clear_failed = True
            System.Windows.Forms.MessageBox.Show("Clearing User Layer Shield objects failed: " & ex.Message)
        End Try

        lbl_status.Text = "Clearing Placement Obstructs . . ."
        System.Windows.Forms.Application.DoEvents()

        Try

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) = True Then
                ' Placement obstructs follow the same pattern; a failure here leaves the earlier
                ' committed phases in place.
                Dim placementObstructs As PlacementObstructs = doc.PlacementObstructs(EPcbSelectionType.epcbSelectAll, 0)
                Dim placementObstruct As PlacementObstruct
                Dim properties As MGCPCB.Properties
                Dim prop As MGCPCB.property

                pb_status.Maximum = placementObstructs.Count
                Dim i As Integer = 1

                For Each placementObstruct In placementObstructs
                    properties = placementObstruct.Properties
                    For Each prop In properties
                        If prop.Name = "SHIELDS" Then
                            Dim part As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
                            For Each part In clear_mask.Shapes
                                Dim partObject As Object = part(EMaskEngineUnit.emeUnitCurrent)
                                placementObstruct.Geometry.PutCutout(partObject, EPcbUnit.epcbUnitCurrent)
                            Next
                        End If
                    Next

                    pb_status.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    i = i + 1
                Next

                pb_status.Value = 0

                doc.TransactionEnd(True)
            End If
        Catch ex As Exception
            doc.TransactionEnd(False)
            clear_failed = True
            System.Windows.Forms.MessageBox.Show("Clearing Placement Obstructs failed: " & ex.Message)
        End Try

        Debug.Print("Done clearing.")

        ' Reports errors if any phase threw, even when the other phases committed.
        If clear_failed Then
            lbl_status.Text = "Clearing shield objects finished with errors."
        Else
            lbl_status.Text = "Done clearing shield objects."
        End If
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
