' Builds a shield wall from user-layer graphics along the board edge and reshapes the board around
' it, using the mask engine for all polygon arithmetic. The routine loads the current board
' outline and the given graphics into separate masks. It grows the graphics into a wall, removes
' the wall and its clearance from the outline, and writes the result back as the board outline and
' as a route border pulled inward. When bo_sm_clearance is set, it also replaces the solder mask
' near the new edge with a ring on both sides. Document changes run inside transactions, and each
' catch block ends its transaction with False.
Imports MGCPCB
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports System.Runtime

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each graphic in ulgs becomes one shape of the wall: circles become screw bosses, closed
    ''' loops stay polygons and open lines become paths.
    ''' </summary>
    Sub make_wall_with_board_outline_with_cutout( ulgs As UserLayerGfxs )
        Dim flines, brd_out As BoardOutline
        Dim rb As RouteBorder
        Dim g As UserLayerGfx
        Dim geo As Geometry
        Dim objs As Object
        Dim p As Integer
        Dim smooth As Integer
        Dim n_pts As Integer
        Dim screw_circle_rad As Double
        Dim m As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim temp_sarr(,) As Object
        Dim ul As UserLayer = doc.FindUserLayer("GALROZA_SANDBOX")

        mskeng = Nothing

        ' A fresh engine is created on each call and released at the end.
        mskeng = CreateObject("MGCPCBEngines.MaskEngine")

        ' Geometry is held at 1 nm resolution, but points and distances are exchanged in the
        ' document's current unit, so every oversize value below is in that unit.
        mskeng.Resolution = MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineResolutionUnit.emeResolutionUnit1nm
        mskeng.CurrentUnit = doc.CurrentUnit

        Debug.Print( vbCrLf & vbCrLf )

        Debug.Print( "-------------------------------------------------------------------------------------------------------------------" )
        Debug.Print( vbTab & vbTab & vbTab & "In make_wall_with_board_outline." )
        Debug.Print( "-------------------------------------------------------------------------------------------------------------------" )

        Dim w As Double = wall_thickness
        Debug.Print( "w is " & w )
        ' Half the wall thickness is the step size used by the smoothing loops.
        Dim w2 As Double = w / 2
        Debug.Print( "w2 is " & w2 )

        Dim balx, baly, barx, bary, brdx, brdy As Double
        Dim G4, G3 As FabricationLayerGfx
        Dim layer_text As String

        ' mrow collects the graphics and later the area cut from the board, mrow2 holds the
        ' outline, mswall the wall and mcutout the solder mask ring.
        Dim mrow As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add
        Dim rowshps As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes = mrow.Shapes
        Dim mrow2 As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add
        Dim rowshps2 As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes = mrow2.Shapes
        Dim mswall As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add
        Dim wallshps As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes = mswall.Shapes
        Dim mcutout As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add
        Dim cutoutshps As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes = mcutout.Shapes
        Dim mrtbord As MASKENGINEAUTOMATIONCONTROLLERLib.Mask = mskeng.Masks.Add
        Dim rtbordshps As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes = mrtbord.Shapes

        flines = doc.BoardOutline
        geo = flines.Geometry
        objs = geo.Points( EPcbUnit.epcbUnitCurrent )
        ' The second dimension of the points array indexes the vertices, so its upper bound plus
        ' one is the vertex count.
        n_pts = UBound( objs, 2 ) + 1
        mrow2.Shapes.AddByPointsArray( n_pts, objs )

        For Each g In ulgs
            p += 1
            geo = g.Geometry
            objs = geo.Points( EPcbUnit.epcbUnitCurrent )
            n_pts = UBound( objs, 2 ) + 1

            If geo.IsCircle Then
                screw_circle_rad = CDbl( txt_screw_mount_boss_diameter.Text ) / 2
                ReDim temp_sarr( 2, 2 )
                ' The circle is rebuilt at the x and y of the second point column with half the
                ' boss diameter, so a diameter of 3 gives radius 1.5.
                temp_sarr = app.Utility.CreateCircleXYR( objs( 0, 1 ), objs( 1, 1 ), screw_circle_rad )
                rowshps.AddByPointsArray( n_pts, temp_sarr )
            ElseIf geo.IsClosed Then
                rowshps.AddByPointsArray( n_pts, objs )
                Debug.Print( "got closed loop" )
            Else
                Debug.Print( "got open line" )
                ' An open line becomes a path of width w.
                rowshps.AddByPath( n_pts, objs, w )
            End If
        Next

        Debug.Print( "done collecting shape objects" )

        ' The wall is a copy of the graphics grown by 2w with round corners, so a path of width 1
        ' becomes 5 wide; the subtract then keeps only the part outside the board outline.
        wallshps.AddByMask( mrow )
        mswall.Oversize( w * 2, EMaskEngineOversizeType.emeOversizeTypeRound )
        mswall.BooleanOp( EMaskEngineBooleanOp.emeBooleanOpSubtract, mrow2 )
        ' The graphics grow by the cutout clearance and are merged with the wall; OR with itself
        ' merges overlapping shapes.
        mrow.Oversize( cutout_clearance )
        mrow.BooleanOp( EMaskEngineBooleanOp.emeBooleanOpOR, mswall )
        mrow.BooleanOp( EMaskEngineBooleanOp.emeBooleanOpOR, mrow )
        ' Growth is smooth*w2 and shrinkage is (2*smooth-1)*w2/2 plus the final w2/2, so the net
        ' size change is zero. With smooth 2 and w 1 it grows 1.0 and shrinks 1.0. Narrow gaps
        ' stay filled and AbsorbHoles removes enclosed holes. With smooth 0 both loops are
        ' skipped, and only the final shrink of w2/2 applies.
        smooth = smoothing_factor
        For p = 1 To smooth
            mrow.Oversize( w2 )
            mrow.BooleanOp( EMaskEngineBooleanOp.emeBooleanOpOR, mrow )
            mrow.AbsorbHoles()
        Next
        For p = 1 To 2 * smooth - 1
            mrow.Oversize( -w2 / 2 )
            mrow.BooleanOp( EMaskEngineBooleanOp.emeBooleanOpOR, mrow )
            mrow.AbsorbHoles()
        Next
        mrow.Oversize( -w2 / 2 )
        ' The new board shape is the old outline minus the smoothed wall area.
        mrow2.BooleanOp( EMaskEngineBooleanOp.emeBooleanOpSubtract, mrow )

        Try
            ' If no transaction can be started, nothing is written.
            If doc.TransactionStart( EPcbDRCMode.epcbDRCModeNone ) Then
                For Each m In mrow2.Shapes
                    ' Non-solid shapes are holes and are not sent as outlines.
                    If m.Solid = False Then Continue For
                    objs = m.Points( EMaskEngineUnit.emeUnitCurrent )
                    n_pts = UBound( objs, 2 ) + 1
                    brd_out = doc.PutBoardOutline( n_pts, objs, 0, EPcbUnit.epcbUnitCurrent )
                Next

                doc.TransactionEnd( True )

            End If


        Catch ex As Exception
            doc.TransactionEnd( False )
            Debug.Print( "creation of new board outline failed." )
        End Try
        Try
            ' A negative oversize shrinks the outline to form the route border. mrow2 stays shrunk
            ' for the solder mask step.
            mrow2.Oversize( route_border_offset * -1 )
            For Each m In mrow2.Shapes
                If m.Solid = False Then Continue For
                objs = m.Points( EMaskEngineUnit.emeUnitCurrent )
                n_pts = UBound( objs, 2 ) + 1
                ' Here each route border shape gets its own transaction.
                If doc.TransactionStart( EPcbDRCMode.epcbDRCModeNone ) Then
                    rb = doc.PutRouteBorder( n_pts, objs, 0, doc.CurrentUnit )
                    doc.TransactionEnd( True )

                End If

            Next
        Catch ex As Exception
            doc.TransactionEnd( False )
            Debug.Print( "creation of new route border failed with message:" & vbCrLf & vbCrLf & ex.Message )
        End Try


        If bo_sm_clearance Then
            ' A further half offset places the vertices 1.5 times route_border_offset inside the
            ' new outline; an offset of 2 gives 3.
            mrow2.Oversize( route_border_offset / 2 * -1 )

            For Each m In mrow2.Shapes
                objs = m.Points( EMaskEngineUnit.emeUnitCurrent )
                ' Only the first vertex of each shape is probed, with a box 2*pick_distance wide
                ' centred on it.
                balx = objs( 0, 0 )
                baly = objs( 1, 0 )
                barx = balx - pick_distance
                bary = baly - pick_distance
                brdx = balx + pick_distance
                brdy = baly + pick_distance
                Dim pltall As Object = doc.Pick( barx, bary, brdx, brdy, EPcbObjectClassType.epcbObjectClassFabricationLayerGfx, Nothing, False, True, EPcbUnit.epcbUnitCurrent )
                For Each f As FabricationLayerGfx In pltall
                    ' Only solder mask graphics found by the pick are deleted, each in its own
                    ' transaction.
                    If f.Type = EPcbFabricationType.epcbFabSoldermask Then

                        f.Selected = True
                        If doc.TransactionStart( EPcbDRCMode.epcbDRCModeNone ) Then
                            f.Delete()
                            doc.TransactionEnd( True )

                        End If
                    End If
                Next
            Next
            ' The outline is read back from the document because mrow2 has been shrunk twice.
            flines = doc.BoardOutline
            mrow2.Shapes.Delete()
            mrow2.Clear()
            geo = flines.Geometry
            objs = geo.Points( EPcbUnit.epcbUnitCurrent )
            n_pts = UBound( objs, 2 ) + 1
            mrow2.Shapes.AddByPointsArray( n_pts, objs )
            mcutout.Shapes.Delete()
            mcutout.Clear()
            mcutout.Shapes.AddByPointsArray( n_pts, objs )
            ' Shrinking one copy by soldermask_clearance and subtracting it from the full outline
            ' leaves a band of that width inside the edge; a clearance of 0.5 gives a ring 0.5
            ' wide.
            mcutout.Oversize( soldermask_clearance * -1 )
            mcutout = mskeng.BooleanOp( EMaskEngineBooleanOp.emeBooleanOpSubtract, mrow2, mcutout )
            Try
                If doc.TransactionStart( EPcbDRCMode.epcbDRCModeNone ) Then
                    For Each m In mcutout.Shapes
                        If m.Solid = True Then
                            objs = m.Points( EMaskEngineUnit.emeUnitCurrent )
                            n_pts = UBound( objs, 2 ) + 1
                            ' The same polygon is placed on the top and bottom solder mask.
                            G3 = doc.PutFabricationLayerGfx( EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideTop, _
                                 0, n_pts, objs, True, Nothing, EPcbUnit.epcbUnitCurrent )
                            G4 = doc.PutFabricationLayerGfx( EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideBottom, _
                                 0, n_pts, objs, True, Nothing, EPcbUnit.epcbUnitCurrent )
                        End If
                    Next
                    ' Holes in the ring become cutouts on the last placed top and bottom graphics;
                    ' the G3 check skips this when no solid shape was placed.
                    For Each m In mcutout.Shapes
                        If m.Solid = False Then
                            If G3 IsNot Nothing Then
                                G3.Geometry.PutCutout( m.Points( EMaskEngineUnit.emeUnitCurrent ), EPcbUnit.epcbUnitCurrent )
                                G4.Geometry.PutCutout( m.Points( EMaskEngineUnit.emeUnitCurrent ), EPcbUnit.epcbUnitCurrent )
                            End If
                        End If
                    Next
                    doc.TransactionEnd( True )

                End If


            Catch ex As Exception
                doc.TransactionEnd( False )
                MsgBox( "Placing the solder mask ring failed: " & ex.Message )
            End Try
        End If

        ' The COM references and the shared mask fields are cleared so the engine objects can be
        ' released.
        mskeng = Nothing
        mod_public_items.Mask = Nothing
        mod_public_items.TempMask = Nothing
        m = Nothing
        mod_public_items.Shapes = Nothing
        mod_public_items.TempShapes = Nothing
        mrow = Nothing
        rowshps = Nothing
        mrow2 = Nothing
        rowshps2 = Nothing
        mswall = Nothing
        wallshps = Nothing
        mcutout = Nothing
        cutoutshps = Nothing
        Debug.Print( "done with make_wall_with_board_outline" )

    End Sub

End Class
