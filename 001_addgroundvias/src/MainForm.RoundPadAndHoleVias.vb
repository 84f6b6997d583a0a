' Fills pin pads and selected mounting holes with vias in the open PCB document.
' fill_pad_with_vias_2 measures the pin's pad and reads a via diameter from the padstack chosen in
' cbo_select_via. It probes the via-to-via clearance with two temporary vias, lays out a centered
' grid of via positions, then rotates and shifts that grid onto the pin and places each point that
' falls inside the pad. When the pin's original padstack has a circular pad, it hands off to
' fill_round_pad_with_vias, which, like fill_mounting_hole_with_vias, places eight vias on a ring
' between the hole edge and the pad edge. All three rely on the class members app, doc, drc_mode,
' max_density, add_property_to_vias, get_rotated_coordinate and add_property_to_via.
Imports MGCPCB

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' span supplies the start and end layers of the via padstack. ct counts placed vias, and if it
    ''' is still zero at pad_done a single via goes at the pin position.
    ''' </summary>
    Public Sub fill_pad_with_vias_2(span As span, pin As Pin)

        'here we put vias in to a pad, for arbitrary diameter pads
        Dim layer As Integer = app.Gui.ActiveRouteLayer
        Dim ct As Integer = 0
        Dim pad As MGCPCB.Pad
        Dim geo As Geometry
        Dim geo2 As Geometry

        ' Exit For leaves only the inner loop, so geo ends as the first geometry of the last pad
        ' enumerated; it is later used to test whether grid points lie inside the pad.
        For Each pad In pin.Pads(0, False)
            For Each geo In pad.Geometries
                Exit For
            Next
        Next

        ' If any geometry of the original padstack is a circle, the ring routine does the work and
        ' control jumps straight to pad_done.
        For Each pad In pin.OriginalPadstack.Pads(0)
            For Each geo2 In pad.Geometries
                If geo2.IsCircle Then
                    fill_round_pad_with_vias(pin)
                    GoTo pad_done
                End If
            Next
        Next

        ' pad still holds the last pad from the loop above, so its bounding box gives the pad
        ' width x and height y.
        Dim ex As MGCPCB.Extrema = pad.Extrema

        Dim x As Double = ex.MaxX(EPcbUnit.epcbUnitCurrent) - ex.MinX(EPcbUnit.epcbUnitCurrent)
        Dim y As Double = ex.MaxY(EPcbUnit.epcbUnitCurrent) - ex.MinY(EPcbUnit.epcbUnitCurrent)
        Dim maxsize As Double

        ' maxsize is the larger side, for example x 2.0 and y 1.2 give 2.0.
        If x > y Then

            maxsize = x

        Else
            maxsize = y

        End If


        Dim nc = pin.Net.NetClass

        Dim st_name As String = cbo_select_via.Text

        ' The via padstack is built for the span's layers from the name currently selected in the
        ' combo box.
        Dim ps As Padstack = doc.PutPadstack(span.start_layer, span.end_layer, st_name, False, False)

        Dim vdia As Double = 0.0


        ' The via diameter is twice the radius of a circular geometry, and the last circle found
        ' wins; with no circle vdia stays 0 and the method exits below.
        For Each pad In ps.Pads(0)
            For Each geo2 In pad.Geometries
                If geo2.IsCircle Then
                    vdia = geo2.CircleR(EPcbUnit.epcbUnitCurrent) * 2
                End If
            Next
        Next

        If vdia = 0 Then
            MsgBox("Unable to get via diameter from default via.")
            Exit Sub
        End If


        Dim via As Via = Nothing
        Dim via2 As Via = Nothing
        Dim min_space As Double = 0

        ' Two probe vias go at opposite corners of the pin's extents, inset by half a via, so the
        ' clearance rule between two vias of this padstack can be read. They are deleted in the
        ' same transaction, and DRC is off so placement is not refused.
        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then

            via = doc.PutVia(pin.Extrema.MinX(EPcbUnit.epcbUnitCurrent) + vdia / 2,
                                 pin.Extrema.MinY(EPcbUnit.epcbUnitCurrent) + vdia / 2, ps, pin.Net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)

            via2 = doc.PutVia(pin.Extrema.MaxX(EPcbUnit.epcbUnitCurrent) - vdia / 2,
                                 pin.Extrema.MaxY(EPcbUnit.epcbUnitCurrent) - vdia / 2, ps, pin.Net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)

            Dim item_a As Object = Nothing
            Dim item_b As Object = Nothing

            If Not IsNothing(via) Then
                item_a = via
            Else

            End If
            If Not IsNothing(via2) Then
                item_b = via2
            Else

            End If

            min_space = doc.Clearance.GetClearanceRule(item_a, item_b, layer, layer, EPcbUnit.epcbUnitCurrent)

            via.Delete()
            via2.Delete()

            doc.TransactionEnd(True)

        End If

        ' A zero clearance is treated as a failed probe, and nothing is placed.
        If min_space = 0 Then
            MsgBox("Unable to determine minimum via spacing. Try again.")

            Exit Sub
        End If

        'now we will iterate through the pad several times, 
        'at first we consider the min_space to be too tight. 

        'we will increase min space by 10% each time until we get the needed via quantity

        While maxsize > min_space * 30
            ' Spacing grows 10% per pass until maxsize is at most 30 times the spacing; for
            ' example maxsize 3.0 and spacing 0.08 pass through 0.088 and 0.0968 and stop at
            ' 0.10648, since 30 times that is 3.19.
            min_space = min_space * 1.1
        End While

        Debug.Print("Max Density: " & max_density)

        ' With max_density the spacing is dropped to zero so vias sit edge to edge.
        If max_density Then
            min_space = 0
        End If

        ' Because of Or, the grid is tried when either side fits two vias plus spacing; otherwise
        ' control falls through to pad_done.
        If x > vdia * 2 + min_space Or y > vdia * 2 + min_space Then

            'if the pad size is sufficiently large to fit more than one via, lets try the calculation.

            'here we will attempt to fit as many vias as will fit by first fitting the most vias possible in x, and the most vias possible in y.
            Dim mvx As Double = 0 'max vias that will fit in x
            Dim ncx As Integer = 0 'num_vias i x
            Dim mvy As Double = 0 'max_vias that will fit in y
            Dim ncy As Integer = 0 'num vias in y
            Dim itc As Integer = 0

            'we'll begin with x

            While x >= mvx

                ' ncx vias need ncx*vdia plus (ncx-1)*min_space. With x 2.0, vdia 0.5 and spacing
                ' 0.2, widths 1.2 and 1.9 fit and 2.6 does not, so ncx is 3; if even two vias do
                ' not fit, ncx stays 1.
                mvx = vdia
                ncx = 1
                mvx = vdia + min_space + vdia

                If mvx > x Then
                    Exit While
                End If

                ncx = 2
                itc = 1

                Do
                    mvx = mvx + vdia + min_space
                    If mvx > x Then
                        Exit Do
                    End If


                    ncx = ncx + 1
                    itc = itc + 1
                Loop Until itc > 10000
            End While

            'now with y

            While y >= mvy

                ' Same count along y, giving ncy rows.
                mvy = vdia
                ncy = 1
                mvy = vdia + min_space + vdia

                If mvy > y Then
                    Exit While
                End If

                ncy = 2
                itc = 1

                Do
                    mvy = mvy + vdia + min_space
                    If mvy > y Then
                        Exit Do
                    End If


                    ncy = ncy + 1
                    itc = itc + 1
                Loop Until itc > 10000
            End While

            ' Leftover width is spread evenly so the outer columns touch the pad edges, for
            ' example (2.0 - 1.5) / 2 = 0.25. With one column the divisor is zero, which Double
            ' division allows without an exception, and the gap is only added after the last
            ' column.
            Dim space_between_vias_x As Double = (x - (vdia * ncx)) / (ncx - 1)
            Dim space_between_vias_y As Double = (y - (vdia * ncy)) / (ncy - 1)

            ' Upper bounds are inclusive in Visual Basic, so the last row is ncx * ncy - 1.
            Dim coords(ncx * ncy - 1, 1)

            ' Positions are relative to the pad center: the first center sits half a via in from
            ' the edge, so 2.0 wide with vias 0.5 gives columns at -0.75, 0 and 0.75. A single
            ' column or row is centered at 0.
            Dim startx As Double = -(x / 2) + vdia / 2
            Dim starty As Double = -(y / 2) + vdia / 2

            If ncx = 1 Then
                startx = 0
            End If

            If ncy = 1 Then
                starty = 0
            End If
            Dim c As Integer = 0
            ' Rows are filled one after another, so entry c = h*ncx + i.
            For h = 0 To ncy - 1
                For i = 0 To ncx - 1
                    coords(c, 0) = startx
                    coords(c, 1) = starty
                    c = c + 1
                    startx = startx + vdia + space_between_vias_x

                Next

                ' Each new row restarts at the left column and moves up by one via plus the y gap.
                startx = -(x / 2) + vdia / 2
                If ncx = 1 Then
                    startx = 0
                End If
                starty = starty + vdia + space_between_vias_y

            Next



            'coords should contain the vias we need to place at 0,0

            For h = 0 To UBound(coords)

                ' Each offset is rotated by the pin orientation in degrees, so the grid follows a
                ' rotated pad.
                Dim coords2 As Double() = get_rotated_coordinate(coords(h, 0), coords(h, 1), pin.Orientation(EPcbAngleUnit.epcbAngleUnitDegrees))

                coords(h, 0) = coords2(0)
                coords(h, 1) = coords2(1)


            Next

            For h = 0 To UBound(coords)
                ' Offsets are then translated by the pin position into board coordinates.
                coords(h, 0) = coords(h, 0) + pin.PositionX(EPcbUnit.epcbUnitCurrent)
                coords(h, 1) = coords(h, 1) + pin.PositionY(EPcbUnit.epcbUnitCurrent)

            Next

            For h = 0 To UBound(coords)

                ' x and y are reused for the via center; the pad dimensions are no longer needed.
                x = coords(h, 0)
                y = coords(h, 1)

                ' In DRC mode each via gets its own DRC transaction, and an exception rolls back
                ' only that via before moving to the next point.
                If drc_mode = True Then

                    Try

                        doc.TransactionStart(EPcbDRCMode.epcbDRCModeDRC)


                        'vias will be placed in to the pad until we run out of room!!
                        If geo.IsPointEnclosed(x, y, doc.CurrentUnit) = True Then
                            ' Only grid points inside the pad geometry get a via, so corners of a
                            ' non-rectangular pad are skipped.
                            Dim vv As MGCPCB.Via = doc.PutVia(x, y, ps, pin.Net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)

                            If add_property_to_vias Then
                                add_property_to_via(vv)
                            End If
                            If Not IsNothing(vv) Then
                                ct = ct + 1
                            End If
                        End If
                        doc.TransactionEnd(True)


                    Catch exc As Exception
                        doc.TransactionEnd(False)
                        Continue For

                    End Try

                Else

                    ' Without DRC, a point is only tried when a transaction could be started, and
                    ' the commit follows the Try block.
                    If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                        Try
                            If geo.IsPointEnclosed(x, y, doc.CurrentUnit) = True Then
                                'vias will be placed in to the pad until we run out of room!!
                                Dim vv As MGCPCB.Via = doc.PutVia(x, y, ps, pin.Net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)

                                If add_property_to_vias Then
                                    add_property_to_via(vv)
                                End If

                                If Not IsNothing(vv) Then
                                    ct = ct + 1
                                End If
                            End If

                        Catch exc As Exception
                            doc.TransactionEnd(False)
                            Continue For

                        End Try


                        doc.TransactionEnd(True)


                    End If


                End If

            Next

        End If

pad_done:
        Debug.Print("ct: " & ct)

        ' When no via was placed, a single via goes at the pin origin.
        If ct = 0 Then

            x = pin.PositionX(EPcbUnit.epcbUnitCurrent)
            y = pin.PositionY(EPcbUnit.epcbUnitCurrent)

            'no vias placed at all

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                Try
                    Dim vv As MGCPCB.Via = doc.PutVia(x, y, ps, pin.Net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)

                    If add_property_to_vias Then
                        add_property_to_via(vv)
                    End If
                Catch exc As Exception
                    doc.TransactionEnd(False)

                End Try


                doc.TransactionEnd(True)

            End If

        End If

    End Sub

    ''' <summary>
    ''' The hole diameter is that of the last hole, or 0 for a surface-mount pin.
    ''' </summary>
    Public Sub fill_round_pad_with_vias(pin As Pin)

        Dim xx As Double = pin.PositionX(EPcbUnit.epcbUnitCurrent)
        Dim yy As Double = pin.PositionY(EPcbUnit.epcbUnitCurrent)

        Dim hole_diameter As Double

        If pin.IsSMD = True Then

            hole_diameter = 0

        Else


            For Each hole As Hole In pin.Holes

                hole_diameter = hole.Diameter(EPcbUnit.epcbUnitCurrent)

            Next

        End If

        Dim pd As Padstack = pin.OriginalPadstack

        Dim pad As Pad

        ' The pad width comes from the last pad on layer 0 of the original padstack and is treated
        ' as its diameter.
        For Each p In pd.Pads(0)
            pad = p
        Next

        Dim ex As MGCPCB.Extrema = pad.Extrema
        Dim x As Double = ex.MaxX(EPcbUnit.epcbUnitCurrent) - ex.MinX(EPcbUnit.epcbUnitCurrent)
        Dim y As Double = ex.MaxY(EPcbUnit.epcbUnitCurrent) - ex.MinY(EPcbUnit.epcbUnitCurrent)

        Dim nt As MGCPCB.NetClass = pin.Net.NetClass

        ' The via padstack comes from the net class indexed with layers 1 to the layer count and
        ' the name "(Master)".
        Dim ps As Padstack = nt(1, doc.LayerCount, "(Master)")

        Dim pad2 As Pad

        ' The via diameter is the width of the last via pad on the component's layer.
        For Each p In ps.Pads(pin.Component.Layer)
            pad2 = p
        Next


        Dim vd As Double = pad2.Extrema.MaxX(EPcbUnit.epcbUnitCurrent) - pad2.Extrema.MinX(EPcbUnit.epcbUnitCurrent)

        ' Nothing is placed when the via is wider than the pad.
        If vd > x Then
            'via diameter is larger than the pad diameter the these don't fit
            Exit Sub
        End If

        ' d is the ring radius midway between hole edge and pad edge, for example pad 2.0 and hole
        ' 0.8 give (1.0 - 0.4) / 2 + 0.4 = 0.7.
        Dim d As Double = (x / 2 - hole_diameter / 2) / 2 + hole_diameter / 2


        ' br takes 0, 45 and so on up to 315, giving eight vias, each in its own transaction with
        ' DRC off, so overlaps are not checked.
        For br = 0 To 355 Step 45


            Dim coord As Double() = get_rotated_coordinate(d, 0, br)

            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                doc.PutVia(coord(0) + xx, coord(1) + yy, ps, pin.Net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)
                doc.TransactionEnd(True)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Runs the same ring placement for every selected mounting hole, reading the via diameter from
    ''' pads on layer 1.
    ''' </summary>
    Public Sub fill_mounting_hole_with_vias()


        Dim mhs As MountingHoles = doc.MountingHoles(EPcbSelectionType.epcbSelectSelected)

        For Each mh As MountingHole In mhs

            Dim xx As Double = mh.PositionX(EPcbUnit.epcbUnitCurrent)
            Dim yy As Double = mh.PositionY(EPcbUnit.epcbUnitCurrent)

            Dim hole_diameter As Double

            ' hole_diameter is that of the last hole, or 0 when the mounting hole has none.
            For Each hole As Hole In mh.Holes

                hole_diameter = hole.Diameter(EPcbUnit.epcbUnitCurrent)

            Next

            Dim pd As Padstack = mh.OriginalPadstack

            Dim pad As Pad

            For Each p In pd.Pads(0)
                pad = p
            Next

            Dim ex As MGCPCB.Extrema = pad.Extrema
            Dim x As Double = ex.MaxX(EPcbUnit.epcbUnitCurrent) - ex.MinX(EPcbUnit.epcbUnitCurrent)
            Dim y As Double = ex.MaxY(EPcbUnit.epcbUnitCurrent) - ex.MinY(EPcbUnit.epcbUnitCurrent)

            Dim net As MGCPCB.Net = mh.Net
            Dim nt As MGCPCB.NetClass = net.NetClass

            Debug.Print("net is " & net.Name)
            Dim ps As Padstack = nt(1, doc.LayerCount, "(Master)")

            Dim pad2 As Pad

            For Each p In ps.Pads(1)
                pad2 = p
            Next


            Dim vd As Double = pad2.Extrema.MaxX(EPcbUnit.epcbUnitCurrent) - pad2.Extrema.MinX(EPcbUnit.epcbUnitCurrent)

            Debug.Print("vd is " & vd & " and x is " & x)


            ' Exit Sub ends the whole method, so the selected holes after this one are not
            ' processed.
            If vd > x Then
                'via diameter is larger than the pad diameter the these don't fit
                Exit Sub
            End If

            ' Same midpoint ring radius as for round pads.
            Dim d As Double = (x / 2 - hole_diameter / 2) / 2 + hole_diameter / 2


            Debug.Print("d is " & d)


            For br = 0 To 355 Step 45


                Dim coord As Double() = get_rotated_coordinate(d, 0, br)
                Debug.Print("for n of " & br & " trying to place a via at " & coord(0) + xx & "," & coord(1) + yy)
                If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                    Debug.Print("trying to place a via at " & coord(0) + xx & "," & coord(1) + yy)

                    doc.PutVia(coord(0) + xx, coord(1) + yy, ps, net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)
                    Debug.Print("was via placed?")

                    doc.TransactionEnd(True)

                End If

            Next
        Next

    End Sub

End Class
