' Places ground stitching vias around differential trace pairs and just inside the board's route
' border. The mask engine turns copper or border outlines into offset outlines, and vias are
' placed along those outlines. For each pair, both nets' traces, pads and conductive areas are
' drawn into a working mask, copied into an output mask, merged and grown outward. The outline
' points go to get_via_locs_from_ptary, and each returned location gets a via on the chosen ground
' net. For the route border, the outline is shrunk inward instead, and each resulting shape is
' handed to process_ptarys through the shared ptarys list. Both methods rebuild the shared masks
' msk and mskout and build the padstack from the form's via and span choices before any via is
' placed.
Option Strict Off
Option Explicit On

Imports MGCPCB


Partial Public Class MainForm
    Inherits Form


    ''' <summary>
    ''' Each pair is handled on its own: both masks are cleared at the top of the loop, so no
    ''' outline carries over from one pair to the next. Each via goes in its own transaction, with
    ''' or without DRC depending on drc_mode.
    ''' </summary>
    Public Sub add_stitching_vias_to_diff_pairs(ByVal trace_pairs As List(Of trace_pair))
        Dim trace_pair As trace_pair
        Dim traces As MGCPCB.Traces
        Dim this_pt_loc As New pt_loc
        Dim next_pt_loc As New pt_loc
        Dim pts As Object(,)
        Dim num_pts As Integer
        Dim line_width As Double
        Dim geo As MGCPCB.Geometry
        Dim geos As MGCPCB.Geometries
        Dim trace As MGCPCB.Trace
        Dim pins As MGCPCB.Pins
        Dim pin As MGCPCB.Pin
        Dim pads As MGCPCB.Pads
        Dim pad As MGCPCB.Pad
        Dim cond_areas As MGCPCB.ConductiveAreas
        Dim cond_area As MGCPCB.ConductiveArea
        Dim oversize_value As Double
        Dim pt As Integer
        Dim side As Integer
        Dim pt_locs As New List(Of pt_loc)
        Dim x As Double
        Dim y As Double
        Dim XY(1) As Double

        ' DoEvents lets the status label repaint before the long loop blocks the UI thread.
        lbl_status.Text = "Adding stitching vias to differential traces . . ."
        System.Windows.Forms.Application.DoEvents()

        Dim via As MGCPCB.Via
        Dim selected_name As String = cbo_select_via.Text
        ' The span's layers are stored in the shared span_start and span_end fields, then used
        ' with the selected via name to get the one padstack every via here uses.
        Dim span As span = spans(cbo_via_span.Text)
        span_start = span.start_layer
        span_end = span.end_layer
        Dim padstack As MGCPCB.Padstack
        padstack = doc.PutPadstack(span_start, span_end, selected_name, False, False)
        Dim scale_factor As Double
        Dim current_unit As MGCPCB.EPcbUnit

        do_units_conversion()

        current_unit = doc.CurrentUnit
        ' scale_factor is one mil in the current unit: mils 1, inch 0.001, mm 0.0254, um 25.4. Any
        ' other unit leaves it at 0. It replaces a zero line width below, so a zero-width trace is
        ' still stroked 1 mil wide.
        Select Case current_unit
            Case EPcbUnit.epcbUnitMils
                scale_factor = 1
            Case EPcbUnit.epcbUnitInch
                scale_factor = 0.001
            Case EPcbUnit.epcbUnitMM
                scale_factor = 0.0254
            Case EPcbUnit.epcbUnitUM
                scale_factor = 25.4
        End Select

        Dim Clr As MGCPCB.Clearance
        Clr = doc.Clearance

        ' Deleting every mask and adding two gives a fresh mskout (output, shapes in shpsout) and
        ' msk (working, shapes in shps); the steps below rely on these pairings.
        mskeng.Masks.Delete()
        mskout = mskeng.Masks.Add
        shpsout = mskout.Shapes
        msk = mskeng.Masks.Add
        shps = msk.Shapes

        For Each trace_pair In trace_pairs
            msk.Clear()
            mskout.Clear()
            Dim trace_1 As MGCPCB.Trace = trace_pair.trace_1
            Dim trace_2 As MGCPCB.Trace = trace_pair.trace_2
            Dim net_1 As MGCPCB.Net = trace_1.Net
            Dim net_2 As MGCPCB.Net = trace_2.Net
            ' side, the layer of the pair's first trace, filters the pads below, while traces are
            ' filtered on active_layer instead.
            side = trace_1.Layer
            ' ************ plot net 1.
            traces = net_1.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)
            ' The outline sits this far from copper, so a via centred on it keeps its pad gap
            ' away: gap 10 and pad diameter 20 give 10 + 20/2 = 20.
            oversize_value = gap + via_pad_diameter / 2
            ' shps is emptied only here, before net 1, so net 2's shapes are added on top and the
            ' mask ends up holding both nets.
            shps.Delete()
            '######################################################################################################
            ' ****** Draw traces segments into SHPS mask **********
            ' add trace segments.
            For Each trace In traces
                If trace.Layer <> active_layer Then
                    ' not on active layer
                Else
                    geo = trace.Geometry
                    pts = geo(MGCPCB.EPcbUnit.epcbUnitCurrent)
                    ' Points run along the second, zero-based dimension, so UBound 4 means 5
                    ' points.
                    num_pts = UBound(pts, 2) + 1
                    line_width = 0
                    line_width = geo.LineWidth(MGCPCB.EPcbUnit.epcbUnitCurrent)
                    If line_width = 0 Then
                        line_width = scale_factor
                    End If
                    ' Each trace is stroked along its points at its width with round ends, giving
                    ' the copper outline of the segment.
                    shps.AddByPath(num_pts, pts, line_width, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                End If
            Next

            ' *** add pads
            pins = net_1(MGCPCB.EPcbSelectionType.epcbSelectAll)

            For Each pin In pins
                ' InStr returns the 1-based match position, so only RefDes values starting with
                ' ATP are skipped: ATP3 gives 1 and is skipped, XATP gives 2 and is kept.
                If InStr(pin.Component.RefDes, "ATP") = 1 Then
                    ' skip it.
                Else
                    pads = pin.Pads(0)
                    For Each pad In pads
                        ' Only pads on the first trace's layer are drawn; pads on other layers
                        ' would not constrain via placement on this side.
                        If pad.Layer <> side Then
                            ' not on active layer
                        Else
                            geos = pad.Geometries
                            For Each geo In geos
                                pts = geo(MGCPCB.EPcbUnit.epcbUnitCurrent)
                                num_pts = UBound(pts, 2) + 1
                                shps.AddByPointsArray(num_pts, pts, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                            Next
                        End If
                    Next
                End If
            Next


            ' *** add conductive areas
            cond_areas = net_1.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectAll)
            ' Conductive areas are added with no layer check, so every area of the net enters the
            ' mask whatever its layer.
            For Each cond_area In cond_areas
                geo = cond_area.Geometry
                pts = geo(MGCPCB.EPcbUnit.epcbUnitCurrent)
                num_pts = UBound(pts, 2) + 1
                shps.AddByPointsArray(num_pts, pts, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
            Next

            '#####################################################################################################

            '*******************************  Plot next net

            ' ************ plot net 2.
            traces = net_2.Traces(MGCPCB.EPcbSelectionType.epcbSelectAll)
            oversize_value = gap + via_pad_diameter / 2
            '######################################################################################################
            ' ****** Draw traces segments into SHPS mask **********
            For Each trace In traces
                If trace.Layer <> active_layer Then
                    ' not on active layer
                Else
                    geo = trace.Geometry
                    pts = geo(MGCPCB.EPcbUnit.epcbUnitCurrent)
                    num_pts = UBound(pts, 2) + 1
                    line_width = 0
                    line_width = geo.LineWidth(MGCPCB.EPcbUnit.epcbUnitCurrent)
                    If line_width = 0 Then
                        line_width = scale_factor
                    End If
                    shps.AddByPath(num_pts, pts, line_width, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                End If
            Next

            ' *** add pads
            pins = net_2(MGCPCB.EPcbSelectionType.epcbSelectAll)

            ' Net 2's pins follow the same ATP and layer rules as net 1's.
            For Each pin In pins
                If InStr(pin.Component.RefDes, "ATP") = 1 Then
                    ' skip it.
                Else
                    pads = pin.Pads(0)
                    For Each pad In pads
                        If pad.Layer <> side Then
                            ' not on active layer
                        Else
                            geos = pad.Geometries
                            For Each geo In geos
                                pts = geo(MGCPCB.EPcbUnit.epcbUnitCurrent)
                                num_pts = UBound(pts, 2) + 1
                                shps.AddByPointsArray(num_pts, pts, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
                            Next
                        End If
                    Next
                End If
            Next

            ' *** add conductive areas
            cond_areas = net_2.ConductiveAreas(MGCPCB.EPcbSelectionType.epcbSelectAll)
            For Each cond_area In cond_areas
                geo = cond_area.Geometry
                pts = geo(MGCPCB.EPcbUnit.epcbUnitCurrent)
                num_pts = UBound(pts, 2) + 1
                shps.AddByPointsArray(num_pts, pts, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
            Next


            '*********  Now Add the 2 nets together

            shpsout.Delete()
            ' The combined copper of both nets is copied from the working mask into the output
            ' mask, which is the one that gets oversized.
            shpsout.AddByMask(msk, True)

            ' Now oversize mask
            mskout.BooleanOp(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineBooleanOp.emeBooleanOpOR, mskout)
            mskout.Oversize(oversize_value, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
            ' get the pts, and place vias.
            pt_locs.Clear()
            For Each shp In mskout.Shapes
                ' Via locations from every resulting outline are collected first and placed
                ' afterwards; pt_locs was cleared above so it holds only this pair's points.
                pt_locs.AddRange(get_via_locs_from_ptary(shp(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)))
            Next
            Dim gnd_net As MGCPCB.Net
            gnd_net = doc.FindNet(cbo_ground_plane_net.Text)
            For pt = 0 To pt_locs.Count - 1
                this_pt_loc = pt_locs(pt)
                ' In DRC mode each via gets its own checked transaction; if PutVia throws, the
                ' transaction ends with False so that via is not committed, and the loop goes on
                ' to the next point.
                If drc_mode = True Then
                    x = this_pt_loc.x
                    y = this_pt_loc.y

                    Try
                        doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeDRC)
                        via = doc.PutVia(x, y, padstack, gnd_net, Type:=Nothing, AnchorType:=MGCPCB.EPcbAnchorType.epcbAnchorNone,
                                    ValueInUnit:=MGCPCB.EPcbUnit.epcbUnitCurrent)
                        doc.TransactionEnd(True)
                    Catch ex As Exception
                        doc.TransactionEnd(False)
                    End Try

                Else
                    Try
                        ' Without DRC a via is placed only when TransactionStart returns True.
                        ' Placed vias are selected so the new ones stay highlighted afterwards.
                        If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                            via = doc.PutVia(this_pt_loc.x, this_pt_loc.y, padstack, gnd_net, Type:=Nothing,
                                         AnchorType:=MGCPCB.EPcbAnchorType.epcbAnchorNone, ValueInUnit:=MGCPCB.EPcbUnit.epcbUnitCurrent)
                            If via IsNot Nothing Then
                                via.Selected = True
                            End If
                            doc.TransactionEnd(True)
                        End If
                    Catch ex As Exception
                        doc.TransactionEnd(False)
                    End Try
                End If
            Next
        Next
        ' ***************************
        lbl_status.Text = "Done adding stitching vias to differential traces."
        System.Windows.Forms.Application.DoEvents()

        ' ****************
    End Sub

    ''' <summary>
    ''' Shrinks the route border inward by slightly more than a via pad and lets process_ptarys
    ''' place vias along each resulting outline, one transaction per shape.
    ''' </summary>
    Public Sub add_vias_to_route_border()
        lbl_status.Text = "Adding stitching vias to route border . . ."
        System.Windows.Forms.Application.DoEvents()
        ' These assign the shared fields selected_name, span, span_start and span_end rather than
        ' locals, so they stay set after this method returns.
        selected_name = cbo_select_via.Text
        span = spans(cbo_via_span.Text)
        span_start = span.start_layer
        span_end = span.end_layer
        Dim route_border As MGCPCB.RouteBorder
        Dim route_msk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim route_shps As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes
        Dim route_shp As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim geo As MGCPCB.Geometry
        Dim valueobject As Object
        Dim num_pts As Integer
        Dim i As Integer
        Dim mask_oversize_val As Double
        Dim padstack As MGCPCB.Padstack
        padstack = doc.PutPadstack(span_start, span_end, selected_name, False, False)
        ' Setting the engine unit to mils makes every emeUnitCurrent below mean mils.
        mskeng.CurrentUnit = MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitMils
        mskeng.Masks.Delete()
        mskout = mskeng.Masks.Add
        shpsout = mskout.Shapes
        msk = mskeng.Masks.Add
        route_shps = msk.Shapes

        ' The pad diameter plus ten percent, e.g. 20 gives 22; CDbl throws if the text is not a
        ' number.
        mask_oversize_val = CDbl(txt_via_pad_diameter.Text) * 1.1 ' Need some room.

        shpsout.Delete()
        route_border = doc.RouteBorder
        geo = route_border.Geometry
        valueobject = geo.Item(MGCPCB.EPcbUnit.epcbUnitCurrent)
        num_pts = UBound(valueobject, 2) + 1
        ' The border polygon goes straight into the output mask; the working mask is left empty
        ' here.
        shpsout.AddByPointsArray(num_pts, valueobject, True, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
        mskout.BooleanOp(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineBooleanOp.emeBooleanOpOR, mskout)
        ' A negative oversize shrinks the border inward, e.g. by 22. Shrinking can leave several
        ' shapes or none, so the loop below handles any number.
        mskout.Oversize(-mask_oversize_val, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineOversizeType.emeOversizeTypeRound, MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
        For Each route_shp In mskout.Shapes

            valueobject = route_shp.Item(MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit.emeUnitCurrent)
            ' ptarys is reset to hold just this shape's points, so each process_ptarys call sees
            ' one outline inside its own transaction.
            ptarys.Clear()
            ptarys.Add(valueobject)
            ' And then place vias.
            Try
                If doc.TransactionStart(MGCPCB.EPcbDRCMode.epcbDRCModeNone) Then
                    ' These shared flags are set just before process_ptarys is called, so these
                    ' values are in effect for that call.
                    do_shape_loop = True
                    fill_shape_with_vias = False
                    process_ptarys()
                    doc.TransactionEnd(True)
                End If
            Catch ex As Exception
                ' A failure ends the transaction with False and reports the message; the loop
                ' still goes on to the next shape.
                doc.TransactionEnd(False)
                MsgBox("Adding vias to the route border failed: " & ex.Message)
            End Try

        Next 'route_shp
        route_shps = Nothing
        route_shp = Nothing
        route_msk = Nothing

        ' ***************************
        lbl_status.Text = "Done adding vias to route border."
        System.Windows.Forms.Application.DoEvents()
        ' ****************
    End Sub

End Class
