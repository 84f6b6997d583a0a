' Places a fabrication-layer reference designator text in or around its part's outline by trying
' placement strategies in a fixed order, each at shrinking text heights, and keeping the first
' candidate that check_assy_text accepts. moveassytext drives the sequence and the helper
' functions move TextRect's center to candidate points, learning the result from the shared
' pass_check flag that each check sets. All of them read shared form state: the part extents minx,
' maxx, miny and maxy, gap, dist_past_part_edge, the placement factors and the current TextRect.
' After every height change, resize_rct runs before the next check. If no strategy succeeds, the
' designator is recorded for attention and left centered on the part at height 10.
Imports System.Math

Namespace place_designators
Partial Public Class Main_Form
    Inherits Form

    ''' <summary>
    ''' Runs placement modes 1 through 12 in order and stops at the first accepted candidate by
    ''' jumping to apply_placement, which copies TextRect's center, height and Offset back onto the
    ''' text object. The mode field is updated as each strategy starts, so it names the strategy
    ''' that was in effect when placement succeeded or failed.
    ''' </summary>
    Public Sub moveassytext(ByVal fabtxt_obj As MGCPCB.FabricationLayerText, ByVal prt_orient As Integer)

        ' Records the starting orientation in whole degrees before later steps rotate the text.
        ' The final scan loop uses it to choose its first rotation, and the failure path restores
        ' it.
        Dim ltr_orient As Integer = CInt(fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees))
        Dim x, y As Double
        Dim h, a As Double
        Dim test As Integer
        Dim end_loop_outer As Boolean

        Dim view As MGCPCB.View
        Dim pcbPlacementOutlines As MGCPCB.PlacementOutlines = Nothing
        Dim pcbPlacementOutline As MGCPCB.PlacementOutline = Nothing
        Dim pcbExtrema As MGCPCB.Extrema = Nothing
        Dim h_limit As Integer
        Dim step_scan As Integer
        Dim t4, t5, t7 As Double
        Dim ty As Integer
        Dim list_result As Object

        Dim refdes_text As String = fabtxt_obj.TextString
        Debug.Print("moveassytext  " & fabtxt_obj.TextString)

        Dim ctitem As ListViewItem
        Dim rowdata As List(Of String)
        Dim display_output As Integer

        Dim lchar_ary() As String
        ' Keeps only the first line of a multi-line designator, so "R1" followed by a line break
        ' and more text becomes "R1". Any exception here is ignored and the text is left
        ' unchanged.
        Try
            If InStr(refdes_text, vbCrLf) > 0 Then
                lchar_ary = Split(refdes_text, vbCrLf)
                fabtxt_obj.TextString = lchar_ary(0)
                refdes_text = lchar_ary(0)
            End If
        Catch ex As System.Exception                                                         ' error causing case
        End Try


        ' t4 is the shorter side of the part, for example 80 for a 200 by 80 outline. It later
        ' caps the start height so the text is never taller than that side.
        t5 = maxx - minx
        t7 = maxy - miny
        If t5 > t7 Then
            t4 = t7
        Else
            t4 = t5
        End If


        ' Scales the part's rounded area into a factor clamped to the range 0.1 to 1. For example,
        ' with min_area 100 and area_average 1000, an area of 600 gives 0.5. An area equal to
        ' min_area would give 0 but is forced to 1, and an area below min_area ends at 0.1.
        a = Round((maxx - minx) * (maxy - miny))
        area_factor = (a - min_area) / area_average
        If a = min_area Then area_factor = 1
        If area_factor > 1 Then area_factor = 1

        If area_factor < 0.1 Then area_factor = 0.1


        ' CInt raises an exception if the minimum-height box does not hold a number, and nothing
        ' here catches it.
        min_assy_refdes_ht = CInt(_minRefdesHeightBox.Text)
        display_output = min_assy_refdes_ht
        ' Interpolates the start height between the minimum and the previous start by the area
        ' factor, plus 5. For example, min 20, start 60 and factor 0.5 give 20 + 20 + 5 = 45.
        ' assy_refdes_ht_start is a field that is read and rewritten, so its value carries into
        ' the next call before the clamps below apply.
        assy_refdes_ht_start = CInt(min_assy_refdes_ht + (assy_refdes_ht_start - min_assy_refdes_ht) * area_factor + 5)
        ' Designators beginning with MP, in any case, get a minimum of 90% of the start height,
        ' truncated, so a start of 45 gives Int(40.5) = 40. All other designators keep the minimum
        ' from the box.
        If (InStr(UCase(refdes_text), "MP") = 1) Then
            min_assy_refdes_ht = CInt(Int(assy_refdes_ht_start - assy_refdes_ht_start / 10))
        Else
            min_assy_refdes_ht = display_output
        End If

        ' These compare against the text boxes' strings through implicit conversion. They clamp
        ' the start height into the range between the box minimum and the box start, then cap it
        ' at t4. Because the t4 cap comes last it wins, so a t4 of 30 with a box minimum of 35
        ' still yields 30.
        If assy_refdes_ht_start > txt_assy_refdes_ht_start.Text Then assy_refdes_ht_start = CDbl(txt_assy_refdes_ht_start.Text)
        If assy_refdes_ht_start < _minRefdesHeightBox.Text Then assy_refdes_ht_start = CDbl(_minRefdesHeightBox.Text)
        If assy_refdes_ht_start > t4 Then assy_refdes_ht_start = t4

        ' Modes 1 to 3 work from the box start height, RefdesHeightAlt. Only modes 4 onward use
        ' the area-scaled assy_refdes_ht_start.
        RefdesHeightAlt = CInt(CDbl(txt_assy_refdes_ht_start.Text))
        view = Licensing.CadAutomation.ActiveDocument.ActiveView

        fabtxt_obj.Format.Height(MGCPCB.EPcbUnit.epcbUnitCurrent) = RefdesHeightAlt

        ' Rebuilds TextRect from the text object so its geometry matches the new height before the
        ' first centered check.
        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        TextRect.Height = RefdesHeightAlt
        mode = 1
        resize_rct()

        pass_check = False
        If assy_center_place_full_size() Then
            GoTo apply_placement
        End If

        ' The shrink range covers half the gap down toward the minimum height, with a step of one
        ' fifth of that range, at least 3, and negative so the loop descends. For example, a start
        ' of 60 and a minimum of 20 give h_limit = 40 and a step of -4, so the loop tries 60, 56,
        ' ... 40.
        h_limit = CInt(Int((RefdesHeightAlt - min_assy_refdes_ht) / 2))
        h_limit = RefdesHeightAlt - h_limit
        step_scan = CInt(Int((RefdesHeightAlt - h_limit) / 5))
        If step_scan < 3 Then step_scan = 3
        step_scan = step_scan * -1

        For ty = RefdesHeightAlt To h_limit Step step_scan
            TextRect.Height = ty
            resize_rct()
            pass_check = False
            If assy_center_place_full_size() Then
                GoTo apply_placement
            End If
        Next
        ' Mode 2 toggles orientation: 0 degrees becomes 90 when side is 1 and 270 otherwise, and
        ' any non-zero angle becomes 0. TextRect is then rebuilt so it picks up the rotation.
        If fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 0 Then
            If side = 1 Then
                fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 90
            Else
                fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 270
            End If
        Else
            fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 0
        End If
        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        TextRect.Height = RefdesHeightAlt
        mode = 2
        resize_rct()

        pass_check = False
        ' The centered full-size try runs only while twice TextRect.x is below the part's width.
        ' The shrinking sweep that follows repeats the mode 1 heights in the new orientation.
        If TextRect.x * 2 < (maxx - minx) Then
            If assy_center_place_full_size() Then
                GoTo apply_placement
            End If
        End If

        For ty = RefdesHeightAlt To h_limit Step step_scan
            TextRect.Height = ty
            resize_rct()
            pass_check = False
            If assy_center_place_full_size() Then
                GoTo apply_placement
            End If
        Next

        ' Mode 3 returns to 0 degrees and the box start height, then tries a horizontal sweep
        ' through the part center and, if that fails, a vertical one.
        fabtxt_obj.Format.Height(MGCPCB.EPcbUnit.epcbUnitCurrent) = RefdesHeightAlt
        fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 0
        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        TextRect.Height = RefdesHeightAlt
        mode = 3
        resize_rct()

        pass_check = False
        If TextRect.x * 2 < (maxx - minx) Then
            If assy_center_place_horizontal() Then
                GoTo apply_placement
            End If
            pass_check = False
            If assy_center_place_vertical() Then
                GoTo apply_placement
            End If
        End If
        mode = 4
        fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 0
        fabtxt_obj.Format.Height(MGCPCB.EPcbUnit.epcbUnitCurrent) = assy_refdes_ht_start

        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        ' Mode 4 steps by one third of the range between the scaled start and the minimum, at
        ' least 3. For example, 45 and 20 give Int(25 / 3) = 8, so the heights tried are 45, 37,
        ' 29 and 21. This step_scan is reused by every later height loop.
        step_scan = CInt(Int(((assy_refdes_ht_start - min_assy_refdes_ht) / 3)))
        If step_scan < 3 Then step_scan = 3
        step_scan = step_scan * -1
        ' With a negative step, this loop and the later ones do not run at all when the start
        ' height is already below the minimum.
        For ty = assy_refdes_ht_start To min_assy_refdes_ht Step step_scan
            TextRect.Height = ty
            resize_rct()
            pass_check = False
            If TextRect.x * 2 < (maxx - minx) Then
                If assy_center_place_horizontal() Then
                    GoTo apply_placement
                End If
            End If
        Next


        ' Mode 5 turns the text to 90 or 270 degrees depending on side. It gates each sweep on
        ' twice TextRect.y being below the part's height instead of comparing against the width.
        mode = 5
        If side = 1 Then
            fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 90
        Else
            fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 270
        End If

        fabtxt_obj.Format.Height(MGCPCB.EPcbUnit.epcbUnitCurrent) = assy_refdes_ht_start

        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        For ty = assy_refdes_ht_start To min_assy_refdes_ht Step step_scan
            TextRect.Height = ty
            resize_rct()
            pass_check = False
            If TextRect.y * 2 < (maxy - miny) Then
                If assy_center_place_horizontal() Then
                    GoTo apply_placement
                End If
            End If
        Next

        ' The length and height factors are read here, before modes 5.5 to 11. The scan functions
        ' multiply the text offset from the part edge by them.
        assyplace_l_factor = CDbl(txt_assyplace_l_factor.Text)
        assyplace_h_factor = CDbl(txt_assyplace_h_factor.Text)
        mode = 5.5
        fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = 0
        TextRect = Nothing
        TextRect = get_rekt(fabtxt_obj)
        For ty = assy_refdes_ht_start To min_assy_refdes_ht Step step_scan
            TextRect.Height = ty
            resize_rct()
            pass_check = False
            If assy_basic_place_horizontal() Then
                GoTo apply_placement
            End If
        Next


        mode = 6

        ' Mode 6 reuses the current TextRect turned by rotate_rct_to_90 rather than rebuilding it
        ' from the text object.
        rotate_rct_to_90(side)

        For ty = assy_refdes_ht_start To min_assy_refdes_ht Step step_scan
            TextRect.Height = ty
            resize_rct()
            pass_check = False
            If assy_basic_place_horizontal() Then
                GoTo apply_placement
            End If
        Next

        ' Raises the start to the minimum so the final scan loop runs at least once, since the
        ' negative step would otherwise skip it.
        If assy_refdes_ht_start < min_assy_refdes_ht Then assy_refdes_ht_start = min_assy_refdes_ht

        ' For each height the scans begin in the original orientation. If all five fail, the
        ' rectangle is swapped between 0 and 90 based on TextRect.Offset and the scans run once
        ' more. end_loop_outer caps the Do loop at two passes per height.
        For ty = assy_refdes_ht_start To min_assy_refdes_ht Step step_scan
            If ltr_orient = 0 Then rotate_rct_to_0() Else rotate_rct_to_90(side)
            end_loop_outer = False
            TextRect.Height = ty
            resize_rct()
            Do
                mode = 7
                If assy_scan_bottom() Then
                    GoTo apply_placement
                End If
                mode = 8
                If assy_scan_right() Then
                    GoTo apply_placement
                End If
                mode = 9
                If assy_scan_left() Then
                    GoTo apply_placement
                End If
                mode = 10
                If assy_scan_top() Then
                    GoTo apply_placement
                End If
                mode = 11
                If assy_scan_cross() Then
                    GoTo apply_placement
                End If


                If end_loop_outer Then
                    end_loop_outer = False
                    Exit Do
                End If
                If TextRect.Offset = 0 Then
                    rotate_rct_to_90(side)
                Else
                    rotate_rct_to_0()
                End If
                end_loop_outer = True
            Loop

        Next

        ' Gives one last check at wherever TextRect was left. The Contains test keeps each
        ' designator in need_to_fix only once.
        mode = 12
        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then GoTo apply_placement
        If Not need_to_fix.Contains(refdes_text) Then test = need_to_fix.Add(refdes_text)

        ' Control.Invoke runs add_list_item on the thread that owns lst_need_to_fix, which is
        ' required when this runs off the UI thread.
        list_result = lst_need_to_fix.Invoke(New set_list_item_value(AddressOf add_list_item), {fabtxt_obj.TextString.ToString})

        ' Fallback placement puts the text at the part center with height 10 and restores the
        ' orientation saved at entry.
        x = minx + (maxx - minx) / 2
        y = miny + (maxy - miny) / 2
        fabtxt_obj.Move((x), (y), MGCPCB.EPcbUnit.epcbUnitCurrent)
        fabtxt_obj.Format.Height(MGCPCB.EPcbUnit.epcbUnitCurrent) = 10

        fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = ltr_orient
        Exit Sub

apply_placement:
        ' Every successful strategy jumps here, so the final position, height and angle always
        ' come from TextRect.
        fabtxt_obj.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent) = TextRect.CenterX
        fabtxt_obj.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent) = TextRect.CenterY
        fabtxt_obj.Format.Height(MGCPCB.EPcbUnit.epcbUnitCurrent) = TextRect.Height
        fabtxt_obj.Format.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees) = TextRect.Offset

    End Sub

    ''' <summary>
    ''' Makes a single check with TextRect centered on the part, at whatever size and orientation
    ''' the caller last set.
    ''' </summary>
    Public Function assy_center_place_full_size() As Boolean

        TextRect.CenterX = (minx + maxx) / 2
        TextRect.CenterY = (miny + maxy) / 2

        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tries the part center, then sweeps the center x rightward to maxx + gap and leftward to minx
    ''' - gap at the rounded center y. For example, minx 0, maxx 100 and gap 10 give center 50, a
    ''' step of Int(60 / 5) = 12, x values of 50, 62, ... 110, then 50, 38, ... -10. The step
    ''' computed for the right side is reused for the left.
    ''' </summary>
    Public Function assy_center_place_horizontal() As Boolean
        Dim i As Integer
        Dim j, k, h, r, center_ht As Double

        TextRect.CenterX = (minx + maxx) / 2
        TextRect.CenterY = (miny + maxy) / 2

        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then
            Return True
        End If


        center_ht = Round((maxx + minx) / 2)
        r = maxx + gap
        scan_step = Int((r - center_ht) / 5)
        ' A Step of 0 would make the For loop repeat forever, so the step is kept at 1 or more.
        If scan_step = 0 Then scan_step = 1
        h = Round((maxy + miny) / 2)
        For i = CInt(center_ht) To CInt(r) Step scan_step
            TextRect.CenterX = i
            TextRect.CenterY = h

            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next


        r = minx - gap
        For i = CInt(center_ht) To CInt(r) Step -scan_step
            TextRect.CenterX = i
            TextRect.CenterY = h

            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Mirrors the horizontal sweep along y, first up to maxy + gap and then down to miny - gap,
    ''' with x fixed at the rounded part center. The step comes from the upper distance and is
    ''' reused going down.
    ''' </summary>
    Public Function assy_center_place_vertical() As Boolean
        Dim i As Integer
        Dim j, k, h, r, center_ht As Double

        TextRect.CenterX = (minx + maxx) / 2
        TextRect.CenterY = (miny + maxy) / 2

        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then
            Return True
        End If


        center_ht = Round((maxx + minx) / 2)
        h = Round((maxy + miny) / 2)
        r = maxy + gap
        scan_step = Int((r - h) / 5)
        If scan_step = 0 Then scan_step = 1

        For i = CInt(h) To CInt(r) Step scan_step
            TextRect.CenterX = center_ht
            TextRect.CenterY = i

            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next


        r = miny - gap
        For i = CInt(h) To CInt(r) Step -scan_step
            TextRect.CenterX = center_ht
            TextRect.CenterY = i

            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Tests four fixed candidates in turn: beyond minx, beyond maxx, beyond miny and beyond maxy.
    ''' Each sits one gap plus TextRect.x (sideways) or TextRect.y (vertically) past the part edge,
    ''' on the part's center line.
    ''' </summary>
    Public Function assy_basic_place_horizontal() As Boolean
        Dim h, w, x, y As Double
        Dim center_y, center_x, half_width, half_height As Double

        center_x = (minx + maxx) / 2
        center_y = (miny + maxy) / 2
        half_width = (maxx - minx) / 2
        half_height = (maxy - miny) / 2

        x = center_x - half_width - TextRect.x - gap
        y = center_y
        TextRect.CenterX = x
        TextRect.CenterY = y

        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then
            Return True
        End If

        x = center_x + half_width + TextRect.x + gap
        y = center_y
        TextRect.CenterX = x
        TextRect.CenterY = y

        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then
            Return True
        End If

        x = center_x
        y = center_y - half_height - TextRect.y - gap
        TextRect.CenterX = x
        TextRect.CenterY = y

        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then
            Return True
        End If

        x = center_x
        y = center_y + half_height + TextRect.y + gap
        TextRect.CenterX = x
        TextRect.CenterY = y

        pass_check = False
        check_assy_text(TextRect)
        If pass_check Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Fixes y below miny by gap plus TextRect.y times the height factor when TextRect.x exceeds
    ''' TextRect.y, and times the length factor otherwise. It then sweeps x from the center leftward
    ''' to dist_past_part_edge past minx, then rightward past maxx. For example, width 100 and dist
    ''' 25 give a step of 15, so x goes 50, 35, 20, 5, -10, -25.
    ''' </summary>
    Public Function assy_scan_bottom() As Boolean
        Dim x, y, uwidth, uheight, rr As Double
        Dim a, i, ty As Integer
        Dim center, center_y, center_x, half_width, half_height, center_top, center_bottom, center_left, center_right As Double

        center_x = (minx + maxx) / 2  'the middle of x for the current part
        center_y = (miny + maxy) / 2  'the center or middle of the y

        half_width = (maxx - minx) / 2
        half_height = (maxy - miny) / 2
        center_left = center_x - half_width
        center_right = center_x + half_width
        center_top = center_y + half_height
        center_bottom = center_y - half_height

        If TextRect.x > TextRect.y Then
            y = center_bottom - gap - TextRect.y * assyplace_h_factor
        Else
            y = center_bottom - gap - TextRect.y * assyplace_l_factor
        End If

        scan_step = Int((half_width + dist_past_part_edge) / 5)
        If scan_step = 0 Then scan_step = 1
        For i = CInt(center_x) To CInt(center_left - dist_past_part_edge) Step -scan_step
            TextRect.CenterX = i
            TextRect.CenterY = y
            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next
        For i = CInt(center_x) To CInt(center_right + dist_past_part_edge) Step scan_step
            TextRect.CenterX = i
            TextRect.CenterY = y
            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Mirrors assy_scan_bottom above maxy, choosing between the same two factors by the same
    ''' comparison.
    ''' </summary>
    Public Function assy_scan_top() As Boolean
        Dim x, y, uwidth, uheight, rr As Double
        Dim a, i, ty As Integer
        Dim center, center_y, center_x, half_width, half_height, center_top, center_bottom, center_left, center_right As Double

        center_x = (minx + maxx) / 2  'the middle of x for the current part
        center_y = (miny + maxy) / 2  'the center or middle of the y

        half_width = (maxx - minx) / 2
        half_height = (maxy - miny) / 2
        center_left = center_x - half_width
        center_right = center_x + half_width
        center_top = center_y + half_height
        center_bottom = center_y - half_height

        If TextRect.x > TextRect.y Then
            y = center_top + gap + TextRect.y * assyplace_h_factor
        Else
            y = center_top + gap + TextRect.y * assyplace_l_factor
        End If

        scan_step = Int((half_width + dist_past_part_edge) / 5)
        If scan_step = 0 Then scan_step = 1
        For i = CInt(center_x) To CInt(center_left - dist_past_part_edge) Step -scan_step
            TextRect.CenterX = i
            TextRect.CenterY = y
            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next
        For i = CInt(center_x) To CInt(center_right + dist_past_part_edge) Step scan_step
            TextRect.CenterX = i
            TextRect.CenterY = y
            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Fixes x left of minx by gap plus TextRect.x times a factor, with the choice swapped relative
    ''' to the bottom and top scans: the length factor when TextRect.x exceeds TextRect.y. It sweeps
    ''' y upward past maxy by dist_past_part_edge, then downward past miny, in steps of one fifth of
    ''' half the height plus that distance.
    ''' </summary>
    Public Function assy_scan_left() As Boolean
        Dim x, y, uwidth, uheight, rr As Double
        Dim a, i, ty As Integer
        Dim center, center_y, center_x, half_width, half_height, center_top, center_bottom, center_left, center_right As Double

        center_x = (minx + maxx) / 2  'the middle of x for the current part
        center_y = (miny + maxy) / 2  'the center or middle of the y

        half_width = (maxx - minx) / 2
        half_height = (maxy - miny) / 2
        center_left = center_x - half_width
        center_right = center_x + half_width
        center_top = center_y + half_height
        center_bottom = center_y - half_height

        If TextRect.x > TextRect.y Then
            x = center_left - gap - TextRect.x * assyplace_l_factor
        Else
            x = center_left - gap - TextRect.x * assyplace_h_factor
        End If

        scan_step = Int((half_height + dist_past_part_edge) / 5)
        If scan_step = 0 Then scan_step = 1
        For i = CInt(center_y) To CInt(center_top + dist_past_part_edge) Step scan_step
            TextRect.CenterX = x
            TextRect.CenterY = i
            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If

        Next

        For i = CInt(center_y) To CInt(center_bottom - dist_past_part_edge) Step -scan_step
            TextRect.CenterX = x
            TextRect.CenterY = i
            pass_check = False
            check_assy_text(TextRect)
            If pass_check Then
                Return True
            End If

        Next

        Return False
    End Function
End Class
End Namespace
