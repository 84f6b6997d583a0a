Imports MGCPCB
Imports Licensing

Namespace place_designators
Partial Public Class Main_Form
    Inherits Form

    Public Function silk_scan_top(id As String) As Boolean

        'this is top side - we start in the center
        '

        'basically what we want to find is c and h value

        'get value of minx etc from actual part silk line
        'this will be either component body or silk

        Dim ctrx As Double
        Dim ctry As Double
        Dim halfx As Double
        Dim halfy As Double

        ctrx = (minx + maxx) / 2
        ctry = (miny + maxy) / 2

        halfx = (maxx - minx) / 2
        halfy = (maxy - miny) / 2

        Dim pminx As Double
        Dim pmaxx As Double
        Dim pminy As Double
        Dim pmaxy As Double

        pminx = ctrx - halfx
        pmaxx = ctrx + halfx

        pmaxy = ctry + halfy
        pminy = ctry - halfy

        'before switch, put x-y on the longer side
        'to guarantee that x will go in orig direction

        'do test silk always in same axis so as to avoid skipping over text
        ' may look funny but will be more reliable
        'in this case it is the side not the direction

        '=================================
        Dim ny As Double

        If TextRect.X > TextRect.Y Then '


            ' TextRect.Y is half the text height, so this puts the text bottom exactly gap above
            ' the part top. For example, pmaxy 100, gap 5 and TextRect.Y 8 give a centre at 113
            ' and a bottom at 105.
            ny = pmaxy + gap + TextRect.Y


        Else

            ny = pmaxy + gap + TextRect.Y

        End If
        '=================================

        'code to examine new location
        '=================================
        scan_step = Int((halfx + dist_past_part_edge) / 5)
        If scan_step = 0 Then scan_step = 1


        ' The Integer loop variable rounds ctrx to the nearest whole unit, so the scan runs on a
        ' whole-unit grid. This first pass walks left from the centre and returns on the first
        ' fit, so spots left of centre win over spots to the right.
        For x As Integer = ctrx To pminx - dist_past_part_edge Step -scan_step
            TextRect.CenterX = x
            TextRect.CenterY = ny
            If check_silk_text(id, "R0") = True Then Return True


        Next


        ' The second pass starts at the centre again, so the centre spot is tested twice.
        For x As Integer = ctrx To pmaxx + dist_past_part_edge Step scan_step
            TextRect.CenterX = x
            TextRect.CenterY = ny
            If check_silk_text(id, "R0") = True Then Return True
        Next

        Return False

    End Function

    Public Function silk_scan_left(id As String) As Boolean

        'this case we come in from silk gap to left of part
        '

        'basically what we want to find is c and h value

        Dim nx As Double

        'get value of minx etc from actual part silk line
        'this will be either component body or silk

        Dim ctrx As Double
        Dim ctry As Double
        Dim halfx As Double
        Dim halfy As Double

        ctrx = (minx + maxx) / 2
        ctry = (miny + maxy) / 2

        halfx = (maxx - minx) / 2
        halfy = (maxy - miny) / 2

        Dim pminx As Double
        Dim pmaxx As Double
        Dim pminy As Double
        Dim pmaxy As Double

        pminx = ctrx - halfx
        pmaxx = ctrx + halfx

        pmaxy = ctry + halfy
        pminy = ctry - halfy

        'before switch, put x-y on the longer side
        'to guarantee that x will go in orig direction

        '=================================

        If TextRect.X > TextRect.Y Then

            ' TextRect.X is half the text width, so the text's right edge sits gap left of the
            ' part.
            nx = pminx - gap - TextRect.X

        Else

            nx = pminx - gap - TextRect.X

        End If
        '=================================


        'code to examine new location
        '=================================
        scan_step = Int((halfy + dist_past_part_edge) / 5)
        If scan_step = 0 Then scan_step = 1


        ' Upward first and then downward, so spots above centre are preferred. Every spot is
        ' tested rotated R270.
        For y As Integer = ctry To pmaxy + dist_past_part_edge Step scan_step
            TextRect.CenterX = nx
            TextRect.CenterY = y
            If check_silk_text(id, "R270") = True Then Return True

        Next


        For y As Integer = ctry To pminy - dist_past_part_edge Step -scan_step
            TextRect.CenterX = nx
            TextRect.CenterY = y

            If check_silk_text(id, "R270") = True Then Return True
        Next


        Return False


    End Function

    Public Function silk_scan_right(id As String) As Boolean

        'this case we come in from silk gap to right of part
        '

        'basically what we want to find is c and h value

        Dim nx As Double

        'get value of minx etc from actual part silk line
        'this will be either component body or silk

        Dim ctrx As Double
        Dim ctry As Double
        Dim halfx As Double
        Dim halfy As Double

        ctrx = (minx + maxx) / 2
        ctry = (miny + maxy) / 2

        halfx = (maxx - minx) / 2
        halfy = (maxy - miny) / 2

        Dim pminx As Double
        Dim pmaxx As Double
        Dim pminy As Double
        Dim pmaxy As Double

        pminx = ctrx - halfx
        pmaxx = ctrx + halfx

        pmaxy = ctry + halfy
        pminy = ctry - halfy

        'before switch, put x-y on the longer side
        'to guarantee that x will go in orig direction

        '=================================

        If TextRect.X > TextRect.Y Then


            ' The text's left edge sits gap right of the part. Spots are tested rotated R90.
            nx = pmaxx + gap + TextRect.X

        Else

            nx = pmaxx + gap + TextRect.X

        End If
        '=================================

        'code to examine new location
        '=================================
        scan_step = Int((halfy + dist_past_part_edge) / 5)
        If scan_step = 0 Then scan_step = 1


        For y As Integer = ctry To pmaxy + dist_past_part_edge Step scan_step
            TextRect.CenterX = nx
            TextRect.CenterY = y

            If check_silk_text(id, "R90") = True Then Return True
        Next


        For y As Integer = ctry To pminy - dist_past_part_edge Step -scan_step
            TextRect.CenterX = nx
            TextRect.CenterY = y

            If check_silk_text(id, "R90") = True Then Return True
        Next


        Return False


    End Function

    ''' <summary>
    ''' Tries four straight runs out from the part centre: right, left, below and above. Each run
    ''' covers max_cross_dist from its starting spot, and every spot is tested at R0.
    ''' </summary>
    Public Function silk_scan_cross(id As String) As Boolean

        'this case we come in diagonally beyond the corners
        ' no other scan comes kitty cornered this way
        'top 
        Dim nx As Double

        'get value of minx etc from actual part silk line
        'this will be either component body or silk

        Dim ctrx As Double = (minx + maxx) / 2
        Dim ctry As Double = (miny + maxy) / 2

        Dim halfx As Double = (maxx - minx) / 2
        Dim halfy As Double = (maxy - miny) / 2

        Dim pminx As Double = ctrx - halfx
        Dim pmaxx As Double = ctrx + halfx

        Dim pmaxy As Double = ctry + halfy
        Dim pminy As Double = ctry - halfy

        'before switch, put x-y on the longer side
        'to guarantee that x will go in orig direction

        '=================================

        If TextRect.X > TextRect.Y Then

            nx = ctrx + (halfx + TextRect.X) + gap

        Else

            nx = ctrx + (halfx + TextRect.X) + gap

        End If
        '=================================

        'code to examine new location
        '=================================
        scan_step = Int(max_cross_dist / 5)
        If scan_step = 0 Then scan_step = 1

        '0 deg
        For x As Integer = nx To Math.Round(nx) + max_cross_dist Step scan_step
            TextRect.CenterX = x
            TextRect.CenterY = ctry
            If check_silk_text(id, "R0") = True Then Return True
        Next

        If TextRect.X > TextRect.Y Then

            nx = ctrx - (halfx + TextRect.X)

        Else

            nx = ctrx - (halfx + TextRect.X)

        End If

        ' ctry is still the part centre here. The reassignment keeps the left run on the centre
        ' line.
        ctry = (miny + maxy) / 2

        ' x = ind var, nx = control var, last term = step
        'for cross 180 deg cases
        For x As Integer = nx To Math.Round(nx) - max_cross_dist Step -scan_step
            TextRect.CenterX = x
            TextRect.CenterY = ctry

            If check_silk_text(id, "R0") = True Then Return True
        Next

        '==============

        If TextRect.X > TextRect.Y Then

            ' ctry now holds the start of the run below the part. The run above recomputes the
            ' centre from miny and maxy because ctry was overwritten here.
            ctry = ctry - (halfy + TextRect.Y)

        Else

            ctry = ctry - (halfy + TextRect.Y)

        End If

        ' use ctrx since we want loc of ctr and this is value to change

        ctrx = (minx + maxx) / 2

        scan_step = Int(max_cross_dist / 5)
        If scan_step = 0 Then scan_step = 1
        '==============

        ' y = ind var, ctry control var, last term = step
        ' for cross 270 deg cases


        For y As Integer = ctry To Math.Round(ctry) - max_cross_dist Step -scan_step
            TextRect.CenterX = ctrx
            TextRect.CenterY = y

            If check_silk_text(id, "R0") = True Then Return True
        Next


        If TextRect.X > TextRect.Y Then

            ctry = (miny + maxy) / 2 + (halfy + TextRect.Y)

        Else

            ctry = (miny + maxy) / 2 + (halfy + TextRect.Y)

        End If

        ctrx = (minx + maxx) / 2

        ' 
        ' y = ind var, ctry control var, last term = step
        ' for cross 90 deg cases


        For y As Integer = ctry To Math.Round(ctry) + max_cross_dist Step scan_step
            TextRect.CenterX = ctrx
            TextRect.CenterY = y
            If check_silk_text(id, "R0") = True Then Return True
        Next

        Return False

    End Function
    ''' <summary>
    ''' Draws the current TextRect as a closed outline on the PTH_DESG_TMP user layer. The layer is
    ''' created on first use.
    ''' </summary>
    Public Sub draw_text_rekt()
        'put down a line corresponding to passed parm
        'if first time init define layer

        Dim uzr_layer As UserLayer
        ' VB bounds are upper limits, so this is 3 rows (x, y, z) by 5 points.
        Dim gfx As Object(,) = New Object(2, 4) {} 'always 5 points since we need closed polygon,
        'x,y,z where z always 0, 

        uzr_layer = CadAutomation.ActiveDocument.FindUserLayer("PTH_DESG_TMP")

        If uzr_layer Is Nothing Then
            CreateUserLayer("PTH_DESG_TMP", CadAutomation.ActiveDocument)
            uzr_layer = CadAutomation.ActiveDocument.FindUserLayer("PTH_DESG_TMP")
        End If


        'X = x de facto dist to unrotated rekt edges
        'Y = dist to top and bottom of unrotated rekt
        'CenterX, CenterY cordinate of ctr

        Dim xll As Double

        xll = TextRect.CenterX - TextRect.X

        Dim yll As Double

        yll = TextRect.CenterY - TextRect.Y

        Dim xur As Double

        xur = TextRect.CenterX + TextRect.X

        Dim yur As Double

        yur = TextRect.CenterY + TextRect.Y

        ' Points run upper-left, upper-right, lower-right, lower-left, then back to upper-left to
        ' close the outline.
        gfx(0, 0) = xll ' and y unchanged
        gfx(1, 0) = yur
        gfx(2, 0) = 0


        gfx(0, 1) = xur
        gfx(1, 1) = yur
        gfx(2, 1) = 0


        gfx(0, 2) = xur
        gfx(1, 2) = yll
        gfx(2, 2) = 0

        gfx(0, 3) = xll
        gfx(1, 3) = yll
        gfx(2, 3) = 0


        'add 5th point to close the rect
        gfx(0, 4) = xll 'x of point 1
        gfx(1, 4) = yur 'Y of point 1
        gfx(2, 4) = 0


        ' Only the newest outline is kept in rkt_gfx, so each draw needs a delete_text_rekt before
        ' the next draw, or the earlier outline stays on the layer.
        rkt_gfx = CadAutomation.ActiveDocument.PutUserLayerGfx(uzr_layer, 0, 5, gfx)

        System.Threading.Thread.Sleep(5)

    End Sub

    Public Sub delete_text_rekt()

        ' Requires an earlier draw_text_rekt call that set rkt_gfx.
        rkt_gfx.Delete()


    End Sub
    ''' <summary>
    ''' Lists refdes with integer positions, writes them unsorted to test0.txt, sorts on the chosen
    ''' column, then writes test1.txt.
    ''' </summary>
    Public Sub test_sort()


        'Expression of the ComponentCollection type to query.
        Dim comps As Components

        'Expression of the Component type of items in the ComponentCollection
        Dim testcomp As Component
        Dim test As String
        Dim x As Integer
        Dim iiter As Integer

        Dim cmpa As String() = New String(2) {}
        Dim sort_indx As Integer

        Dim sbuilder2 As System.Text.StringBuilder
        Dim myText2 As String
        sbuilder2 = New System.Text.StringBuilder


        comps = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectAll, EPcbComponentType.epcbCompGeneral,
                                        EPcbCelltype.epcbCelltypePackage, "ALTIUM")

        'we get list of all refdes
        ' for each refdes we will check what the x value and save it along with the refdes
        ' into a combined data structure
        'we then will run this into the qucksort

        alist.Clear()
        'exclude J Z TP

        For Each testcomp In comps

            ' InStr = 1 means the refdes starts with the letter. The empty J and Z branches drop
            ' those parts, as the TP check does.
            If (InStr(1, testcomp.RefDes, "J") = 1) Then

            ElseIf (InStr(1, testcomp.RefDes, "Z") = 1) Then

            Else

                If (InStr(1, testcomp.RefDes, "TP") = 1) Then

                    Continue For

                End If

                cmpa = New String(2) {}


                cmpa(0) = testcomp.RefDes
                ' Int floors the position, and the value is stored as text in the string array.
                cmpa(1) = Int(testcomp.PositionX(EPcbUnit.epcbUnitCurrent)) 'x value as int
                cmpa(2) = Int(testcomp.PositionY(EPcbUnit.epcbUnitCurrent)) 'y value as int

                x = alist.Add(cmpa)

            End If


        Next



        ' Cancel returns an empty string; that or non-numeric text ends the routine unsorted.
        If Not Integer.TryParse(InputBox("Enter index of sort 0=x 1=y"), sort_indx) Then Exit Sub

        'this sb and and string to hold compiled text info items
        'to save to file

        'wipe out data held from last scan
        sbuilder2.Length = 0

        For iiter = 0 To alist.Count - 1
            cmpa = alist.Item(iiter)

            test = cmpa(0) & vbTab & cmpa(1) & vbTab & cmpa(2) & vbCrLf
            sbuilder2.Append(test)

        Next

        myText2 = sbuilder2.ToString

        save_file(myText2, "test0.txt")

        quicksort_arrlist_of_arrays_numeric(alist, sort_indx, 0, alist.Count - 1, 0)

        'this sb and and string to hold compiled text info items
        'to save to file

        'wipe out data held from last scan
        sbuilder2.Length = 0

        For iiter = 0 To alist.Count - 1
            cmpa = alist.Item(iiter)

            test = cmpa(0) & vbTab & cmpa(1) & vbTab & cmpa(2) & vbCrLf
            sbuilder2.Append(test)

        Next

        myText2 = sbuilder2.ToString

        Dim dummy As Boolean
        dummy = save_file(myText2, "test1.txt")

    End Sub

    Public Sub report_mode()

        Debug.Print("Move/Preserve mode = " & mode)

    End Sub

    ''' <summary>
    ''' The timer is created stopped. Elapsed fires on a thread-pool thread, so T1Tick must marshal
    ''' any form control access onto the UI thread.
    ''' </summary>
    Public Sub start_timer()

        ' SystemTimers.Timer.Interval is Double
        ' the windows form timer is integer
        ' crucial difference

        PlacementTimer = New System.Timers.Timer

        PlacementTimer.Interval = 100

        ' Hook up the Elapsed event for the timer.
        AddHandler PlacementTimer.Elapsed, AddressOf T1Tick

    End Sub

    ''' <summary>
    ''' Fills both checklists with each base refdes once, with nothing checked. It also lists every
    ''' net class.
    ''' </summary>
    Public Sub get_reflist_to_show(ByVal comps As MGCPCB.Components)

        Dim c As Component
        Dim cmp As String
        Dim x As Integer
        Dim g As MGCPCB.NetClasses
        Dim k As MGCPCB.NetClass
        Dim txt As String

        reflist_to_preserve.Clear()
        reflist_to_move.Clear()

        chklst_move.Items.Clear()

        chklst_preserve.Items.Clear()

        ' reflist_to_move serves here only to drop duplicates such as U1A and U1B, and is cleared
        ' once the checklists are filled.
        For Each c In comps

            'c is actually a long form designator like U1A
            cmp = parse_refdes_text(c.RefDes.ToString)

            If reflist_to_move.Contains(cmp) Then

            Else

                reflist_to_move.Add(cmp)

            End If



        Next

        'populte chlist now
        For Each txt In reflist_to_move

            x = chklst_move.Items.Add(txt)
            x = chklst_preserve.Items.Add(txt)

        Next

        reflist_to_move.Clear()

        netclasses_to_avoid.Clear()
        chklist_net_classes.Items.Clear()

        'populate netclass dialog
        g = CadAutomation.ActiveDocument.NetClasses("ALTIUM")
        'NOTE non access to list of nets in a netclass


        For Each k In g

            x = chklist_net_classes.Items.Add(k.Name)

        Next

    End Sub
    ''' <summary>
    ''' Move and preserve exclude each other. A refdes checked for move is taken off the preserve
    ''' list and unchecked there.
    ''' </summary>
    Public Sub modify_reflist_to_show()

        Dim t As Object
        Dim i As Integer
        Dim test As String
        Dim x As Integer


        ' Rebuilt from the current checks each call. reflist_to_preserve is only trimmed, never
        ' rebuilt here.
        reflist_to_move.Clear()

        ' go get items array which contains what you want either
        ' get strings directly or convert to name

        For Each t In chklst_move.CheckedItems

            test = t.ToString

            x = reflist_to_move.Add(test)

            If reflist_to_preserve.Contains(test) Then

                reflist_to_preserve.Remove(test)

            End If

            For i = 0 To chklst_preserve.Items.Count - 1

                If (chklst_preserve.Items(i).ToString = test) Then

                    chklst_preserve.SetItemChecked(i, False)

                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Only ticks matching items. reflist_to_move changes on the next modify_reflist_to_show call.
    ''' </summary>
    Public Sub check_ref_type_in_chklst_move(ByVal ref As String)

        Dim t As Object
        Dim i As Integer

        For i = 0 To chklst_move.Items.Count - 1

            If (chklst_move.Items(i).ToString = ref) Then

                chklst_move.SetItemChecked(i, True)

            End If

        Next


    End Sub
    ''' <summary>
    ''' The mirror of modify_reflist_to_show: preserve checks remove the refdes from the move list
    ''' and checklist.
    ''' </summary>
    Public Sub modify_reflist_to_preserve()

        Dim t As Object
        Dim i As Integer
        Dim test As String
        Dim x As Integer


        reflist_to_preserve.Clear()

        ' go get items array which contains what you want either
        ' get strings directly or convert to name

        For Each t In chklst_preserve.CheckedItems

            test = t.ToString

            x = reflist_to_preserve.Add(test)

            If reflist_to_move.Contains(test) Then

                reflist_to_move.Remove(test)

            End If

            For i = 0 To chklst_move.Items.Count - 1

                If (chklst_move.Items(i).ToString = test) Then

                    chklst_move.SetItemChecked(i, False)

                End If

            Next

        Next

    End Sub

    Public Sub modify_netclasses_to_avoid()

        netclasses_to_avoid = New List(Of String)
        ' avoid_nets ends True only when at least one net class is checked.
        avoid_nets = False

        Dim t As Object
        Dim i As Integer
        Dim test As String


        ' go get items array which contains what you want either
        ' get strings directly or convert to name

        For Each t In chklist_net_classes.CheckedItems

            test = t.ToString

            netclasses_to_avoid.Add(test)

            avoid_nets = True

        Next

        Debug.Print("avoid  nets " & avoid_nets)

    End Sub
    ''' <summary>
    ''' Prints one row per test-point pin, sorted by refdes, so a multi-pin test point gives several
    ''' rows.
    ''' </summary>
    Public Sub report_tp_refdes_and_net_names()


        Dim tp_comps As Components
        Dim testcomp As Component
        Dim tppin As Pin
        Dim tp_net As Net
        Dim tp_pins As Pins
        Dim sbuilder As System.Text.StringBuilder

        sbuilder = New System.Text.StringBuilder


        Dim s_array() As String
        Dim s_arraylist As ArrayList
        Dim i As Integer

        s_arraylist = New ArrayList
        s_arraylist.Clear()


        tp_comps = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectAll, EPcbComponentType.epcbCompTestPoint, EPcbCelltype.epcbCelltypePackage, "ALTIUM")

        For Each testcomp In tp_comps

            tp_pins = testcomp.Pins("ALTIUM")

            For Each tppin In tp_pins
                tp_net = tppin.Net

                s_array = New String(1) {}
                s_array(0) = testcomp.RefDes
                s_array(1) = If(tp_net Is Nothing, "", tp_net.Name)

                i = s_arraylist.Add(s_array)

            Next

        Next

        quicksort_arrlist_of_arrays_alphanumeric(s_arraylist, 0, 0, s_arraylist.Count - 1, 1)


        'now have sorted array of arrays containing refdes and net

        sbuilder.Length = 0

        For Each s_array In s_arraylist

            sbuilder.AppendLine(s_array(0) & vbTab & s_array(1))
        Next

        Debug.Print(sbuilder.ToString)

        _statusLabel.Text = "done"

    End Sub

    Public Sub put_tp_and_their_net_names_on_userlayer()

        Dim tp_comps As Components
        Dim testcomp As Component
        Dim tppin As Pin
        Dim tp_net As Net
        Dim tp_pins As Pins
        Dim sbuilder As System.Text.StringBuilder

        sbuilder = New System.Text.StringBuilder


        Dim s_array() As String
        Dim s_arraylist As ArrayList

        Dim outlines2 As MGCPCB.PlacementOutlines
        Dim outlines As MGCPCB.PlacementOutline
        Dim StartX As Double
        Dim StartY As Double
        Dim Rotation As Double

        s_arraylist = New ArrayList

        CreateUserLayer("TP__PUNITS", CadAutomation.ActiveDocument)
        Dim uzr_layer As UserLayer
        uzr_layer = CadAutomation.ActiveDocument.FindUserLayer("TP__PUNITS")

        s_arraylist.Clear()


        tp_comps = CadAutomation.ActiveDocument.Components(EPcbSelectionType.epcbSelectAll, EPcbComponentType.epcbCompAll, EPcbCelltype.epcbCelltypePackage, "ALTIUM")

        For Each testcomp In tp_comps

            ' Test points are picked out by Type here rather than by the component query.
            If Not (testcomp.Type = EPcbComponentType.epcbCompTestPoint) Then

                Continue For

            Else

                'get all its pins
                ' get net name from the pin(s)
                'y will only work if 1 pin per comp

                tp_pins = testcomp.Pins("ALTIUM")
                For Each tppin In tp_pins
                    tp_net = tppin.Net
                Next

            End If


        Next


    End Sub

    Public Sub pick_test_bak()


    End Sub


    ''' <summary>
    ''' Checks only the selected silkscreen texts on either side and reports whether each one lies
    ''' fully inside the board outline.
    ''' </summary>
    Public Sub pick_test()

        Dim test_dims(3) As Double


        board_geom = CadAutomation.ActiveDocument.BoardOutline.Geometry

        Dim Silk_text As MGCPCB.FabricationLayerText

        Dim silk_texts As MGCPCB.FabricationLayerTexts

        Dim rct As txt_rect


        silk_texts = CadAutomation.ActiveDocument.FabricationLayerTexts(EPcbFabricationType.epcbFabSilkscreen, EPcbSelectionType.epcbSelectSelected, EPcbSide.epcbSideTopOrBottom, True)

        For Each Silk_text In silk_texts

            rct = get_rekt(Silk_text)

            ' The text bounds are the centre plus or minus the half extents.
            RectMinX = rct.CenterX - rct.X
            rcty1 = rct.CenterY - rct.Y
            RectMaxX = rct.CenterX + rct.X
            rcty2 = rct.CenterY + rct.Y


            If is_rect_inside_board(RectMinX, rcty1, RectMaxX, rcty2) = False Then

                Debug.Print("silk not fully into places")

            Else

                Debug.Print("all place")

            End If


        Next

    End Sub

End Class
End Namespace
