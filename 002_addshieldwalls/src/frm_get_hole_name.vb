' Shows a dialog that lists holes whose names start with "Rnd" or "Contour", sorted. On OK it
' stores the chosen hole name and size in shared variables and starts a worker thread that places
' board contours with that hole. When contour_mode is 1, the thread combines each selected closed
' user-layer shape with the board outline in a mask engine to get the region to cut. When it is 2,
' it offsets the shared contour_mask instead. Both paths call doc.PutContourEx inside a
' transaction that spans layers 1 through doc.LayerCount.
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports System.Math
Imports System.Diagnostics
Imports MGCPCB
Imports System.Threading


Public Class frm_get_hole_name

    Private status_form As Main_Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Keeps the dialog on top and fills the list. If a hole name is already stored, it is
    ''' preselected, so a repeat run defaults to the last choice.
    ''' </summary>
    Public Sub Frm_get_hole_nameLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.TopMost = True

        load_combo_box()

        If hole_name <> "" Then
            cbo_holes.Text = hole_name
        End If
    End Sub

    Public Sub load_combo_box()
        Dim j As Integer
        Dim i As Integer
        Dim hole_array() As Object
        Dim hole_array_list As ArrayList = New ArrayList

        ' The "*" pattern asks for every hole name. A name is kept only when the prefix is found
        ' at position 1, so "Rnd_40" is kept while "SqRnd_40" is dropped.
        hole_array = doc.HoleNames("*", True)

        hole_array_list.Clear()

        For i = 0 To UBound(hole_array)
            If InStr(1, hole_array(i), "Rnd") = 1 Or _
                InStr(1, hole_array(i), "Contour") = 1 Then
                hole_array_list.Add(hole_array(i))
            End If
        Next i

        quicksort_arrlist_alphanumeric(hole_array_list, 0, hole_array_list.Count - 1, 1)

        cbo_holes.Items.Clear()
        For j = 0 To hole_array_list.Count - 1
            cbo_holes.Items.Add(hole_array_list(j))
        Next j

    End Sub

    ''' <summary>
    ''' Switches to mils before reading the hole, so hole_size is in mils for the mask offsets in
    ''' add_edge_contours. Both branches put the caller's unit back.
    ''' </summary>
    Public Sub Cmd_okClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim old_unit As Integer
        Dim msgstr As String
        Dim hole As MGCPCB.Hole
        Dim t1 As Thread
        '------------------------------------------------------------------------------------------------+
        ' select the drill that was chosen
        '------------------------------------------------------------------------------------------------+
        old_unit = doc.CurrentUnit
        doc.CurrentUnit = EPcbUnit.epcbUnitMils
        If cbo_holes.Text = "" Then
            msgstr = "You have not selected a hole. "
            msgstr = msgstr & vbCrLf & vbCrLf
            msgstr = msgstr & "Please do so."
            MsgBox(msgstr)
            doc.CurrentUnit = old_unit
        Else
            hole_name = cbo_holes.Text ' set the drillname
            hole = doc.PutHole(cbo_holes.Text)
            hole_size = hole(EPcbUnit.epcbUnitCurrent)
            Debug.Print("you have selected " & hole_size.ToString & " for this contour.")

            Select Case contour_mode
                Case 1
                    t1 = New Thread(AddressOf Me.add_edge_contours)
                Case 2 ' inside objects
                    t1 = New Thread(AddressOf Me.add_inside_contours)
            End Select

            ' The contour work runs on its own thread while this form closes, in the original
            ' unit. add_edge_contours sets mils itself rather than relying on the unit here.
            doc.CurrentUnit = old_unit
            ' status_form must be assigned before the thread starts, because add_edge_contours
            ' updates its label through it.
            status_form = My.Forms.Main_Form
            t1.Start()
        End If

        ' bring the main form forward and close form upon exit
        My.Forms.Main_Form.TopMost = True
        ' The form closes at once, while the started thread keeps running in the background.
        Me.Close()
    End Sub

    Public Sub add_edge_contours()
        ' Runs on a worker thread, so the label is changed through Invoke on the form that owns
        ' it.
        status_form.Invoke(New MethodInvoker(Sub() status_form.lbl_status.Text = "Add Board Outline Contours in progress . . . "))
        System.Windows.Forms.Application.DoEvents()

        Dim contour_arr1_us As Integer
        Dim old_units As Integer = doc.CurrentUnit
        doc.CurrentUnit = EPcbUnit.epcbUnitMils
        Dim board_outline As MGCPCB.BoardOutline
        Dim contour_arr2 As Object
        Dim contour_arr1 As Object
        Dim geom As MGCPCB.Geometry
        Dim selected_ugfx As MGCPCB.UserLayerGfx
        Dim selected_ugfxs As MGCPCB.UserLayerGfxs
        Dim user_layer As MGCPCB.UserLayer
        Dim hole As MGCPCB.Hole
        Dim msgstr As String
        Dim crap As Boolean

        Dim mask1, mask2, mask5, mask6 As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
        Dim shapes1, shapes2, shapes5, shapes6 As MASKENGINEAUTOMATIONCONTROLLERLib.Shapes

        ' Tries the plain ProgID first and then the one with the prog_id suffix. If both fail, it
        ' reports the first error and End stops the whole application. The engine's unit is copied
        ' from doc, which is mils at this point.
        Try
            mskeng = CType(CreateObject("MGCPCBEngines.MaskEngine"), MASKENGINEAUTOMATIONCONTROLLERLib.MaskEngine)
            mskeng.Resolution = MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineResolutionUnit.emeResolutionUnit10nm
            mskeng.CurrentUnit = CType(doc.CurrentUnit, EMaskEngineUnit)
        Catch ex As Exception
            Try
                mskeng = CType(CreateObject("MGCPCBEngines.MaskEngine." & prog_id.ToString), MASKENGINEAUTOMATIONCONTROLLERLib.MaskEngine)
                mskeng.Resolution = MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineResolutionUnit.emeResolutionUnit10nm
                mskeng.CurrentUnit = CType(doc.CurrentUnit, EMaskEngineUnit)
            Catch ex2 As Exception
                mask_engine_error(ex.Message)
                End
            End Try
        End Try

        ' first, delete all masks
        mask1 = Nothing
        mask1 = mskeng.Masks.Add
        shapes1 = mask1.Shapes
        shapes1.Delete()

        mask2 = Nothing
        mask2 = mskeng.Masks.Add
        shapes2 = mask2.Shapes
        shapes2.Delete()

        mask5 = Nothing
        mask5 = mskeng.Masks.Add
        shapes5 = mask5.Shapes
        shapes5.Delete()

        mask6 = Nothing
        mask6 = mskeng.Masks.Add
        shapes6 = mask6.Shapes
        shapes6.Delete()

        selected_ugfxs = doc.UserLayerGfxs(MGCPCB.EPcbSelectionType.epcbSelectSelected, "*", True)

        '------------------------------------------------------------------------------------------------+
        ' loop through every closed user_layer gfx and add it to the Mask.
        '------------------------------------------------------------------------------------------------+
        If selected_ugfxs.Count = 0 Then
            msgstr = "You need to select some closed-loop User Layer objects that intersect whatever "
            msgstr = msgstr & "parts of the board outline you'd like to add the contours to."
            msgstr = msgstr & vbCrLf & vbCrLf
            msgstr = msgstr & "Please select some objects and try again."
            MsgBox(msgstr, MsgBoxStyle.SystemModal)
            doc.CurrentUnit = old_units
            Exit Sub
        End If

        ' A shape is used if it is a circle, closed or a rectangle. Any other shape jumps to
        ' continue_crap and is skipped.
        For Each selected_ugfx In selected_ugfxs
            geom = selected_ugfx.Geometry
            crap = False

            If geom.IsCircle Then
                crap = True
            End If

            If geom.IsClosed Then
                crap = True
            End If

            If geom.IsRect Then
                crap = True
            End If

            If Not crap Then
                GoTo continue_crap
            End If

            contour_arr1 = geom(EPcbUnit.epcbUnitCurrent)
            ' The point count is the upper bound of the array's second dimension plus one, so
            ' points lie along that dimension.
            contour_arr1_us = UBound(contour_arr1, 2) + 1
            shapes1.AddByPointsArray(contour_arr1_us, contour_arr1, True, EMaskEngineUnit.emeUnitMils)

            shapes2.AddByPointsArray(contour_arr1_us, contour_arr1, True, EMaskEngineUnit.emeUnitMils)

            ' add the board outline
            board_outline = doc.BoardOutline
            geom = board_outline.Geometry
            contour_arr2 = geom(EPcbUnit.epcbUnitCurrent)
            contour_arr1_us = UBound(contour_arr2, 2) + 1
            shapes5.AddByPointsArray(contour_arr1_us, contour_arr2, True, EMaskEngineUnit.emeUnitMils)
            shapes6.AddByPointsArray(contour_arr1_us, contour_arr2, True, EMaskEngineUnit.emeUnitMils)

            ' Worked example with hole_size 40: mask5 is the outline grown by 20 and mask6 the
            ' outline grown by 30. mask1 becomes the selection minus outline+20, and mask2 becomes
            ' (selection+10) minus outline+30. Subtracting mask2 leaves the part of the selection
            ' between 20 and 30 mils beyond the board outline.
            mask5.Oversize(((hole_size / 2)), EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            mask6.Oversize(((hole_size / 2) + 10), EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)
            mask1.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, mask5)

            mask2.Oversize(10, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

            mask2.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, mask6)
            mask1.BooleanOp(EMaskEngineBooleanOp.emeBooleanOpSubtract, mask2)

            hole = doc.PutHole(hole_name)

            ' If the transaction cannot start, no contours are placed for this shape, but the
            ' masks are still cleared. Each shape of the band is placed with center compensation
            ' on layers 1 to doc.LayerCount.
            If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
                For Each mod_public_items.Shape In mask1.Shapes
                    contour_arr2 = mod_public_items.Shape(EMaskEngineUnit.emeUnitCurrent)
                    contour_arr1_us = UBound(contour_arr2, 2) + 1
                    user_layer = doc.FindUserLayer("ARX_TEMP")

                    doc.PutContourEx(contour_arr1_us, contour_arr2, 1, _
                                     doc.LayerCount, hole, EPcbCompensationType.epcbCompensationCenter, _
                                     EPcbContourType.epcbContourBoard, False, Nothing, EPcbUnit.epcbUnitCurrent)
                Next
                doc.TransactionEnd(True)
            End If

            ' Clears all four masks, so the next selected shape starts empty and the board outline
            ' is added again.
            shapes1.Delete()
            shapes2.Delete()
            shapes5.Delete()
            shapes6.Delete()
continue_crap:
        Next selected_ugfx

        ' Puts the caller's unit back and drops the mask engine references.
        doc.CurrentUnit = old_units
        mask1 = Nothing
        mask2 = Nothing
        mask5 = Nothing
        mask6 = Nothing
        mod_public_items.Shape = Nothing
        mskeng = Nothing
    End Sub

    ''' <summary>
    ''' Uses the shared contour_mask as prepared by other code and changes it in place, so each call
    ''' offsets it again. Example: with cutout_clearance 30 and hole_size 40, the net offset is 30 −
    ''' 20 = 10. A center-compensated cut of diameter 40 on that edge then reaches 30 out from the
    ''' original boundary.
    ''' </summary>
    Public Sub add_inside_contours()
        ' get the shield mask which is used to create holes
        contour_mask.Oversize(cutout_clearance, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        Dim contour_arr1_us As Integer
        Dim contour_arr1 As Object
        Dim user_layer As MGCPCB.UserLayer
        Dim hole As MGCPCB.Hole = doc.PutHole(hole_name)

        ' Reads the size in doc's current unit. This method does not switch to mils.
        hole_size = hole(EPcbUnit.epcbUnitCurrent)
        Debug.Print("hole_size is " & hole_size)

        contour_mask.Oversize(-hole_size / 2, EMaskEngineOversizeType.emeOversizeTypeRound, EMaskEngineUnit.emeUnitCurrent)

        ' Each shape of the offset mask becomes one board contour cut with the chosen hole through
        ' all layers. If the transaction does not start, nothing is placed.
        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            For Each mod_public_items.Shape In contour_mask.Shapes
                contour_arr1 = mod_public_items.Shape(EMaskEngineUnit.emeUnitCurrent)
                contour_arr1_us = UBound(contour_arr1, 2) + 1
                user_layer = doc.FindUserLayer("ARX_TEMP")

                doc.PutContourEx(contour_arr1_us, contour_arr1, 1, _
                                 doc.LayerCount, hole, EPcbCompensationType.epcbCompensationCenter, _
                                 EPcbContourType.epcbContourBoard, False, Nothing, EPcbUnit.epcbUnitCurrent)
            Next
            doc.TransactionEnd(True)
        End If

    End Sub

End Class
