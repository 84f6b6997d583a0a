' Places stitching vias on the ground-plane net around copper of other nets, using the mask engine
' to build a keep-away outline and drop vias along it. For each trace in the first list, the
' copper of that trace's whole net is collected into one mask. That copper is the net's traces and
' conductive areas on the active layer, plus its pads on the trace's layer. The mask is copied
' into the output mask, grown by the gap plus half the via pad, and turned into via points. The
' list of conductive areas then goes through the same outline-and-place steps once, as a group.
' Both passes share the two masks, the via padstack and the span layers, so the setup at the top
' must run before either loop.
Option Strict Off
Option Explicit On

Imports MGCPCB
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.InteropServices.Marshal
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports System.Windows.Forms



Partial Public Class MainForm
	Inherits System.Windows.Forms.Form

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'creates stitching vias from the traces, makes sure they are not already there
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Public Sub add_stitching_vias(se_traces_list As List(Of Trace), cshapes_list As List(Of ConductiveArea)) 'creates vias of the given padstack size on tous les traces
        Dim pt_centre As New pt_loc
        Dim pt_unrot As New pt_loc
        Dim unrotate_angle As Double
        Dim geometry As Geometry

        Dim net As Net
        Dim layer_ As Integer
        Dim geometries As MGCPCB.Geometries
        Dim traces As Traces
        Dim trace As Trace
        Dim m_trace As Trace
        Dim powlist As New List(Of pt_loc)
        Dim pins As Pins
        Dim pin As pin
        Dim pads As Pads
        Dim pad As pad
        Dim conductiveareas As ConductiveAreas
        Dim conductivearea As ConductiveArea
        Dim oversize_amount As Double
        Dim nvertices As Integer
        Dim trace_width As Double
        Dim vertices(,) As Object

        Dim via As Via
        Dim ps_0 As Padstack


        lbl_status.Text = "Adding stitching vias to trace . . ."
        Dim padstack_name As String = cbo_select_via.Text

        ' The span chosen in the combo box supplies the start and end layers, kept in the
        ' form-level span_start and span_end, so the padstack fetched next covers exactly that
        ' layer range.
        Dim sel_span As span = spans(cbo_via_span.Text)
        span_start = sel_span.start_layer
        span_end = sel_span.end_layer

        ' PutPadstack returns the via padstack of the chosen name for that layer span, and this
        ' same object is used for every via placed below.
        ps_0 = doc.PutPadstack(span_start, span_end, padstack_name, False, False)

        do_units_conversion()

        ' unrotate_angle ends up as one mil in the document's current unit: 1 mil, 0.001 inch,
        ' 0.0254 mm or 25.4 um. It is the fallback width for zero-width traces and the half-size
        ' of the existing-via search box. Any other unit leaves it at 0.
        Select Case doc.CurrentUnit
            Case EPcbUnit.epcbUnitMils
                unrotate_angle = 1.0
            Case EPcbUnit.epcbUnitInch
                unrotate_angle = 0.001
            Case EPcbUnit.epcbUnitMM
                unrotate_angle = 0.0254
            Case EPcbUnit.epcbUnitUM
                unrotate_angle = 25.4
        End Select



        ' All existing masks are removed first. Then msk receives the copper shapes and mskout
        ' holds the grown outline, and both are reused for every net and for the second pass.
        mskeng.Masks.Delete()

        mskout = mskeng.Masks.Add()
        shpsout = mskout.Shapes

        msk = mskeng.Masks.Add()
        shps = msk.Shapes
        Debug.Print(vbCrLf & vbCrLf & "*********************************************************************")
        Debug.Print("there are: " & se_traces_list.Count & " traces in se_traces_list")
        Debug.Print("*********************************************************************" & vbCrLf & vbCrLf)
        For Each m_trace In se_traces_list
            ' Both masks are emptied for each trace so one net's outline does not carry into the
            ' next.
            msk.Clear()
            mskout.Clear()
            net = m_trace.Net
            layer_ = m_trace.Layer

            If net.Name = cbo_ground_plane_net.Text Then
                'wont add vias to its own plane
            Else
                traces = net.Traces(EPcbSelectionType.epcbSelectAll)

                ' A net with no traces is skipped entirely through GetNextInstance, so its pads
                ' and areas are not used either.
                If traces.Count = 0 Then
                    GoTo GetNextInstance
                End If

                ' The outline is pushed out by the clearance gap plus the via pad radius, so a via
                ' centred on it just clears the copper; for example, gap 8 and pad diameter 20
                ' give 8 + 10 = 18.
                oversize_amount = (gap) + (via_pad_diameter * 0.5 / 1.0)
                shps.Delete()
                For Each trace In traces
                    If trace.Layer = active_layer Then
                        geometry = trace.Geometry()

                        ' PointsArray is a two-dimensional array whose second dimension indexes
                        ' the vertices, so its upper bound plus one is the vertex count the mask
                        ' engine expects.
                        vertices = CType(geometry.PointsArray(EPcbUnit.epcbUnitCurrent), Object(,))
                        nvertices = UBound(vertices, 2) + 1
                        trace_width = 0.0#

                        trace_width = geometry.LineWidth(EPcbUnit.epcbUnitCurrent)

                        ' A zero-width trace would add no area, so it is drawn one mil wide
                        ' instead.
                        If trace_width = 0.0 Then
                            trace_width = unrotate_angle
                        End If

                        ' The trace centreline becomes a filled stroke of its own width, using the
                        ' round oversize type.
                        shps.AddByPath(nvertices, vertices, trace_width, True, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
                    End If

                Next


                pins = net.Pins(EPcbSelectionType.epcbSelectAll)

                For Each pin In pins
                    'skipping TP Pins
                    If InStr(pin.Component.RefDes, "ATP") = 1 Then
                        GoTo early_outP
                    End If
                    pads = pin.Pads

                    For Each pad In pads        'this loop adds the components powertrace areas that will have vias
                        ' Pads are matched to the layer of the trace being processed, while traces
                        ' and conductive areas are filtered by active_layer.
                        If pad.Layer = layer_ Then
                            geometries = pad.Geometries
                            For Each geometry In geometries
                                vertices = CType(geometry.PointsArray(EPcbUnit.epcbUnitCurrent), Object(,))
                                nvertices = UBound(vertices, 2) + 1
                                shps.AddByPointsArray(nvertices, vertices, True, EMaskEngineUnit.emeUnitCurrent)

                            Next
                        End If
                    Next
early_outP:
                Next

                conductiveareas = net.ConductiveAreas(EPcbSelectionType.epcbSelectAll)


                For Each conductivearea In conductiveareas

                    If conductivearea.Layer = active_layer Then

                        geometry = conductivearea.Geometry()

                        vertices = CType(geometry.PointsArray(EPcbUnit.epcbUnitCurrent), Object(,))
                        nvertices = UBound(vertices, 2) + 1
                        shps.AddByPointsArray(nvertices, vertices, True, EMaskEngineUnit.emeUnitCurrent)
                    End If

                Next

                ' The collected copper is copied into mskout, which is then merged and grown, so
                ' its shape outlines lie the oversize distance away from all of this net's
                ' gathered copper.
                shpsout.Delete()
                shpsout.AddByMask(msk, True)

                mskout.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, mskout)
                mskout.Oversize(oversize_amount, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

                ' powlist is rebuilt for each net from every outline shape, with
                ' get_via_locs_from_ptary turning each outline's points into candidate via
                ' centres.
                powlist.Clear()
                For Each shp In mskout.Shapes
                    powlist.AddRange(get_via_locs_from_ptary(shp.PointsArray(EMaskEngineUnit.emeUnitCurrent)))
                Next


                'the component pad areas already have their vias
                'powlist contains the location of the new stitching vias

                net = doc.FindNet(cbo_ground_plane_net.Text)

                ' Vias go on the ground-plane net found by name just above, not on the net whose
                ' outline produced the point.
                For Each pt_centre In powlist

                    If drc_mode = True Then
                        Dim x As Double = pt_centre.x
                        Dim y As Double = pt_centre.y
                        ' In DRC mode a square two mils wide around the point is searched for
                        ' padstack objects, and finding any via skips this point, which keeps
                        ' repeated runs from stacking vias in the same place.
                        Dim items = doc.Pick(x - unrotate_angle, y - unrotate_angle, x + unrotate_angle, y + unrotate_angle, EPcbObjectClassType.epcbObjectClassPadstackObject, Nothing, True, True, doc.CurrentUnit)

                        For Each item In items
                            Dim pds As PadstackObject = CType(item, PadstackObject)

                            If pds.Type = EPcbPadstackObjectType.epcbPadstackObjectVia Then
                                GoTo early_outV
                            End If
                        Next

                        Try
                            ' Each via is its own transaction, committed once placement finishes;
                            ' an exception rolls back only that via, and the loop carries on with
                            ' the next point.
                            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeDRC) Then
                                via = Nothing
                                via = doc.PutVia(x, y, ps_0, net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)
                                If via IsNot Nothing Then
                                    If add_property_to_vias Then add_property_to_via(via)
                                End If
                                doc.TransactionEnd(True)

                            End If
                        Catch ex As Exception
                            doc.TransactionEnd(False)
                        End Try
                    Else
                        Try
                            ' Without DRC no existing-via search is made, and each placed via is
                            ' selected so the new vias end up highlighted together.
                            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                                via = Nothing
                                via = doc.PutVia(pt_centre.x, pt_centre.y, ps_0, net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)
                                If via IsNot Nothing Then
                                    If add_property_to_vias Then add_property_to_via(via)
                                    via.Selected = True
                                End If
                                doc.TransactionEnd(True)


                            End If
                        Catch ex As Exception
                            doc.TransactionEnd(False)
                        End Try
                    End If
early_outV:
                Next
GetNextInstance:
            End If

        Next


        ' The passed conductive areas are handled as one group after all traces, reusing the same
        ' masks, padstack and oversize, and only areas on active_layer are taken.
        If cshapes_list.Count > 0 Then

            msk.Clear()
            shps.Delete()
            mskout.Clear()

            oversize_amount = (gap) + (via_pad_diameter * 0.5 / 1.0)

            For Each conductivearea In cshapes_list

                If conductivearea.Layer = active_layer Then

                    geometry = conductivearea.Geometry()

                    vertices = CType(geometry.PointsArray(EPcbUnit.epcbUnitCurrent), Object(,))
                    nvertices = UBound(vertices, 2) + 1
                    shps.AddByPointsArray(nvertices, vertices, True, EMaskEngineUnit.emeUnitCurrent)
                End If

            Next

            shpsout.Delete()
            shpsout.AddByMask(msk, True)

            mskout.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpOR, mskout)
            mskout.Oversize(oversize_amount, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

            powlist.Clear()
            For Each shp In mskout.Shapes
                powlist.AddRange(get_via_locs_from_ptary(shp.PointsArray(EMaskEngineUnit.emeUnitCurrent)))
            Next
            net = doc.FindNet(cbo_ground_plane_net.Text)


            ' This loop repeats the placement rules of the trace pass: an existing-via search and
            ' DRC placement in DRC mode, and selection of placed vias otherwise.
            For Each pt_centre In powlist

                If drc_mode = True Then
                    Dim x As Double = pt_centre.x
                    Dim y As Double = pt_centre.y
                    Dim items = doc.Pick(x - unrotate_angle, y - unrotate_angle, x + unrotate_angle, y + unrotate_angle, EPcbObjectClassType.epcbObjectClassPadstackObject, Nothing, True, True, doc.CurrentUnit)

                    For Each item In items
                        Dim pds As PadstackObject = CType(item, PadstackObject)

                        If pds.Type = EPcbPadstackObjectType.epcbPadstackObjectVia Then
                            GoTo via_off
                        End If
                    Next

                    Try
                        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeDRC) Then
                            via = doc.PutVia(x, y, ps_0, net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)
                            If add_property_to_vias Then add_property_to_via(via)

                            doc.TransactionEnd(True)
                        End If
                    Catch ex As Exception
                        doc.TransactionEnd(False)
                    End Try
                Else
                    Try
                        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                            via = doc.PutVia(pt_centre.x, pt_centre.y, ps_0, net, Nothing, EPcbAnchorType.epcbAnchorNone, EPcbUnit.epcbUnitCurrent)
                            If add_property_to_vias Then add_property_to_via(via)

                            If via IsNot Nothing Then via.Selected = True
                            doc.TransactionEnd(True)
                        End If
                    Catch ex As Exception
                        doc.TransactionEnd(False)
                    End Try
                End If

via_off:
            Next

        End If

    End Sub

End Class
