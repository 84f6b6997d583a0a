' Turns the dialog's size entries into one working unit, lists the document's via spans, and adds
' vias to the pads of the selected pins. do_units_conversion reads the target unit from unit_name
' and each text box's own units combo, then writes the results to form fields for other code to
' use. get_via_spans rebuilds the spans collection and the cbo_via_span list together from the
' document's layer ranges, keyed by span name. fill_pad_with_vias looks spans up by those same
' names, so get_via_spans has to run before it. The per-pin work is handed to fill_pad_with_vias_2
' for each span chosen.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each input is read as the text of its box times a factor from its own unit into unit_name.
    ''' If unit_name or a combo's text matches none of the four cases, the matching fields are not
    ''' assigned and keep their earlier values. Text that cannot be read as a number makes the
    ''' implicit string-to-number conversion throw.
    ''' </summary>
    Public Sub do_units_conversion()

        ' unit_name is the output unit; the inner Select Case blocks choose the factor from the
        ' unit picked for each input.
        Select Case unit_name

            Case "th"

                ' The drill and pad diameters share one units combo, so both are always scaled by
                ' the same factor.
                Select Case cbo_via_diameter_units.Text

                    Case "th"

                        ' When the input unit matches the output unit, the text is assigned as it
                        ' stands and converted implicitly to the field's type.
                        via_drill_diameter = txt_via_diameter.Text
                        via_pad_diameter = txt_via_pad_diameter.Text

                    Case "in"

                        ' The factors in this block put 1 in at 1000 th, so 0.012 in becomes 12
                        ' th.
                        via_drill_diameter = txt_via_diameter.Text * 1000
                        via_pad_diameter = txt_via_pad_diameter.Text * 1000

                    Case "mm"

                        ' Example: 0.3 mm times 39.3700787 gives about 11.811 th.
                        via_drill_diameter = txt_via_diameter.Text * 39.3700787
                        via_pad_diameter = txt_via_pad_diameter.Text * 39.3700787

                    Case "uM"

                        ' Example: 254 uM times 0.0393700787 gives 10 th.
                        via_drill_diameter = txt_via_diameter.Text * 0.0393700787
                        via_pad_diameter = txt_via_pad_diameter.Text * 0.0393700787

                End Select

                ' Trace width, trace-to-plane gap and plane obstruct gap each have their own units
                ' combo. They convert independently of the via units.
                Select Case cbo_trace_width_units.Text

                    Case "th"

                        trace_width = txt_trace_width.Text

                    Case "in"

                        trace_width = txt_trace_width.Text * 1000

                    Case "mm"

                        trace_width = txt_trace_width.Text * 39.3700787

                    Case "uM"

                        trace_width = txt_trace_width.Text * 0.0393700787

                End Select

                Select Case cbo_trace_plane_gap_units.Text

                    Case "th"

                        gap = txt_trace_plane_gap.Text

                    Case "in"

                        gap = txt_trace_plane_gap.Text * 1000

                    Case "mm"

                        gap = txt_trace_plane_gap.Text * 39.3700787

                    Case "uM"

                        gap = txt_trace_plane_gap.Text * 0.0393700787

                End Select

                Select Case cbo_add_plane_obstruct_to_trace_units.Text

                    Case "th"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text

                    Case "in"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 1000

                    Case "mm"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 39.3700787

                    Case "uM"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 0.0393700787

                End Select

            ' Output in inches; each factor here is the th-target factor divided by 1000.
            Case "in"

                Select Case cbo_via_diameter_units.Text

                    Case "th"

                        via_drill_diameter = txt_via_diameter.Text * 0.001
                        via_pad_diameter = txt_via_pad_diameter.Text * 0.001

                    Case "in"

                        via_drill_diameter = txt_via_diameter.Text
                        via_pad_diameter = txt_via_pad_diameter.Text

                    Case "mm"

                        via_drill_diameter = txt_via_diameter.Text * 0.0393700787
                        via_pad_diameter = txt_via_pad_diameter.Text * 0.0393700787

                    Case "uM"

                        ' Example: 254 uM times 0.0000393700787 gives 0.01 in.
                        via_drill_diameter = txt_via_diameter.Text * 0.0000393700787
                        via_pad_diameter = txt_via_pad_diameter.Text * 0.0000393700787
                End Select

                Select Case cbo_trace_width_units.Text

                    Case "th"

                        trace_width = txt_trace_width.Text * 0.001

                    Case "in"

                        trace_width = txt_trace_width.Text

                    Case "mm"

                        trace_width = txt_trace_width.Text * 0.0393700787

                    Case "uM"

                        trace_width = txt_trace_width.Text * 0.0000393700787


                End Select

                Select Case cbo_trace_plane_gap_units.Text

                    Case "th"

                        gap = txt_trace_plane_gap.Text * 0.001

                    Case "in"

                        gap = txt_trace_plane_gap.Text

                    Case "mm"

                        gap = txt_trace_plane_gap.Text * 0.0393700787

                    Case "uM"

                        gap = txt_trace_plane_gap.Text * 0.0000393700787

                End Select

                Select Case cbo_add_plane_obstruct_to_trace_units.Text

                    Case "th"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 0.001

                    Case "in"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text

                    Case "mm"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 0.0393700787

                    Case "uM"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 0.0000393700787

                End Select

            ' Output in millimetres; for example 10 th times 0.0254 gives 0.254 mm, and 1 in gives
            ' 25.4 mm.
            Case "mm"


                Select Case cbo_via_diameter_units.Text

                    Case "th"

                        via_drill_diameter = txt_via_diameter.Text * 0.0254
                        via_pad_diameter = txt_via_pad_diameter.Text * 0.0254

                    Case "in"

                        via_drill_diameter = txt_via_diameter.Text * 25.4
                        via_pad_diameter = txt_via_pad_diameter.Text * 25.4

                    Case "mm"

                        via_drill_diameter = txt_via_diameter.Text
                        via_pad_diameter = txt_via_pad_diameter.Text

                    Case "uM"

                        via_drill_diameter = txt_via_diameter.Text * 0.001
                        via_pad_diameter = txt_via_pad_diameter.Text * 0.001
                End Select

                Select Case cbo_trace_width_units.Text

                    Case "th"

                        trace_width = txt_trace_width.Text * 0.0254

                    Case "in"

                        trace_width = txt_trace_width.Text * 25.4

                    Case "mm"

                        trace_width = txt_trace_width.Text

                    Case "uM"

                        trace_width = txt_trace_width.Text * 0.001


                End Select

                Select Case cbo_trace_plane_gap_units.Text

                    Case "th"

                        gap = txt_trace_plane_gap.Text * 0.0254

                    Case "in"

                        gap = txt_trace_plane_gap.Text * 25.4

                    Case "mm"

                        gap = txt_trace_plane_gap.Text

                    Case "uM"

                        gap = txt_trace_plane_gap.Text * 0.001

                End Select

                Select Case cbo_add_plane_obstruct_to_trace_units.Text

                    Case "th"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 0.0254

                    Case "in"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 25.4

                    Case "mm"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text

                    Case "uM"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 0.001

                End Select

            ' Output in uM; each factor here is the mm-target factor times 1000, so 0.01 in times
            ' 25400 gives 254.
            Case "uM"



                Select Case cbo_via_diameter_units.Text

                    Case "th"

                        via_drill_diameter = txt_via_diameter.Text * 25.4
                        via_pad_diameter = txt_via_pad_diameter.Text * 25.4

                    Case "in"

                        via_drill_diameter = txt_via_diameter.Text * 25400
                        via_pad_diameter = txt_via_pad_diameter.Text * 25400

                    Case "mm"

                        via_drill_diameter = txt_via_diameter.Text * 1000
                        via_pad_diameter = txt_via_pad_diameter.Text * 1000
                    Case "uM"

                        via_drill_diameter = txt_via_diameter.Text
                        via_pad_diameter = txt_via_pad_diameter.Text
                End Select

                Select Case cbo_trace_width_units.Text

                    Case "th"

                        trace_width = txt_trace_width.Text * 25.4

                    Case "in"

                        trace_width = txt_trace_width.Text * 25400

                    Case "mm"

                        trace_width = txt_trace_width.Text * 1000

                    Case "uM"

                        trace_width = txt_trace_width.Text


                End Select

                Select Case cbo_trace_plane_gap_units.Text

                    Case "th"

                        gap = txt_trace_plane_gap.Text * 25.4

                    Case "in"

                        gap = txt_trace_plane_gap.Text * 25400

                    Case "mm"

                        gap = txt_trace_plane_gap.Text * 1000

                    Case "uM"

                        gap = txt_trace_plane_gap.Text
                End Select

                Select Case cbo_add_plane_obstruct_to_trace_units.Text

                    Case "th"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 25.4

                    Case "in"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 25400

                    Case "mm"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text * 1000

                    Case "uM"

                        plane_obstruct_gap = txt_add_plane_obstruct_to_trace.Text

                End Select

        End Select


    End Sub

    ''' <summary>
    ''' Builds one span per layer range in doc and fills both the spans collection and cbo_via_span
    ''' with the span names. The two lists stay in step so the combo text can later be used as a
    ''' key.
    ''' </summary>
    Public Sub get_via_spans()
        Dim tv_layer_range As MGCPCB.LayerRange
        Dim sp As span

        ' Both lists are emptied first so that calling this again does not keep stale spans from
        ' an earlier call.
        spans.Clear()
        cbo_via_span.Items.Clear()

        For Each tv_layer_range In doc.LayerRanges

            sp = New span

            sp.start_layer = tv_layer_range.StartLayer
            sp.end_layer = tv_layer_range.EndLayer

            ' start_layer and end_layer are set before this call, and sp.name is read only after
            ' it, because the name is the key for both lists.
            sp.set_span_name()

            sp.default_via_name = tv_layer_range.ViaPadstackName

            ' The layer range object is kept on the span so later code can reach the document's
            ' own range.
            sp.d = tv_layer_range

            ' When two layer ranges give the same name, only the first is kept; later ones are
            ' dropped from both lists.
            If Not spans.ContainsKey(sp.name) Then

                spans.Add(sp.name, sp)

                If cbo_via_span.Items.Contains(sp.name) = False Then

                    cbo_via_span.Items.Add(sp.name)

                End If

            End If

        Next

        ' Selects the first span by default. This assumes at least one span was added, since
        ' Items.Item(0) on an empty list raises an exception.
        cbo_via_span.Text = cbo_via_span.Items.Item(0).ToString

    End Sub


    ''' <summary>
    ''' Works on the pins currently selected in doc. It advances the progress bar once per pin,
    ''' whatever the number of spans tried for that pin.
    ''' </summary>
    Public Sub fill_pad_with_vias()

        Dim pin As MGCPCB.Pin

        Dim pins As MGCPCB.Pins

        pins = doc.Pins(MGCPCB.EPcbSelectionType.epcbSelectSelected)

        ' With no selected pins nothing runs, and the progress bar and status label are left as
        ' they were.
        If pins.Count = 0 Then Exit Sub

        ' Maximum equals the pin count, so one PerformStep per pin fills the bar exactly.
        pb_status.Maximum = pins.Count
        pb_status.Minimum = 0
        pb_status.Step = 1

        For Each pin In pins

            If try_all_spans Then

                Dim s As span

                For Each kvp As KeyValuePair(Of String, span) In spans

                    s = kvp.Value

                    ' Only spans that start or end on the pin's layer are tried. A pin can get
                    ' vias from several spans, and a span whose start and end are both that layer
                    ' is still tried only once.
                    If s.start_layer = pin.Layer Or s.end_layer = pin.Layer Then

                        fill_pad_with_vias_2(s, pin)

                    End If

                Next

            Else

                Dim s As span


                ' Uses the span named in the combo. This depends on the combo text being a key
                ' that get_via_spans added, so the lookup succeeds only for those names.
                s = spans.Item(cbo_via_span.Text)

                fill_pad_with_vias_2(s, pin)

            End If

            pb_status.PerformStep()

            ' Lets the form repaint the progress bar and handle input between pins during the long
            ' loop.
            System.Windows.Forms.Application.DoEvents()

        Next

        ' Resets the bar once every pin is done so the next run starts empty.
        pb_status.Value = 0

        lbl_status.Text = "Done Adding Vias to Pads"

        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
