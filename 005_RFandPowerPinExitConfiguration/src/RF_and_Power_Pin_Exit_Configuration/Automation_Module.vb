' Holds shared state and helpers for a tool that attaches to a running PCB design session, gets a
' document license, lets the user pick points on pads and graphics, and works out which side of
' its part a pin faces. Connection comes first: the program identifier and launcher path are read
' from a settings file or, failing that, from the registry, and then the running application is
' looked up and licensed; any failure clears the shared proceed flag. After connecting, point
' picking searches pads, then user-layer graphics, then conductor graphics, snapping to vertices
' or segment midpoints and marking each pick with temporary motion graphics tracked by the shared
' tag fields. The angle, rotation, midpoint and intersection helpers only compute values, while
' the direction helpers read component and pin positions from the document. The file helpers use
' the main form's dialogs when no path is given.
Imports System.Windows.Forms.cursor
Imports System.Windows
Imports System.Math
Imports System.io
Imports System.Drawing.Font
Imports System.Drawing
Imports Microsoft.Win32

Namespace RF_and_Power_Pin_Exit_Configuration
Module Automation_Module

    ''' <summary>
    ''' Filled by MGCPCB_Connect. The picking, drawing and direction helpers below dereference doc
    ''' or app, so they work only after a successful connect and before MGCPCB_Disconnect.
    ''' </summary>
    Public app As MGCPCB.Application
    Public doc As MGCPCB.Document
    Public gui As MGCPCB.Gui
    ''' <summary>
    ''' Set True only by a successful connect; nothing in this module sets it back to False.
    ''' </summary>
    Public pcb_running As Boolean

    Public mskeng As MASKENGINEAUTOMATIONCONTROLLERLib.MaskEngine
    Public ActiveMask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public intermediate_msk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public end_cap_msk As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public trim_mask_1 As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public trim_mask_2 As MASKENGINEAUTOMATIONCONTROLLERLib.Mask
    Public ActiveShape As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
    Public set_filename As Integer
    ''' <summary>
    ''' Cleared when connection, licensing or a registry lookup fails; nothing in this module sets
    ''' it True, so callers must set it before a run.
    ''' </summary>
    Public proceed As Boolean
    ''' <summary>
    ''' -1 means unknown; otherwise it is the number appended to the application's COM name for the
    ''' second connection attempt.
    ''' </summary>
    Public prog_id As Integer
    Public mglaunch_path As String
    Public mode As Integer
    Public angle As Double
    Public dist As Double
    Public extension As Double
    Public bend_radius As Double
    Public bend_angle As Double
    Public base_extension As Double
    Public set_angle As Double
    Public set_distance As Double
    Public trace_width As Double
    Public trace_width_old As Double
    ''' <summary>
    ''' -1 means no motion-graphics group is held; ClearMotionGraphics deletes by this tag and
    ''' resets it.
    ''' </summary>
    Public tagMotion As Integer = -1
    ''' <summary>
    ''' Tag passed to the pick-marker drawing below and deleted by ClearMotionGraphics0, which sets
    ''' it back to -1.
    ''' </summary>
    Public tagmotion0 As Integer = -1
    Public draw_shape As Boolean
    Public file_path As String
    Public bend_direction As String

    Public side_exit As Boolean
    Public side_exit_dir As Integer
    Public last_ptary
    Public end_condition As Integer
    Public dir As Integer
    Public comp_n_rot As Double
    Public csr_x As Double
    Public csr_y As Double
    Public pin_x As Double
    Public pin_y As Double
    Public Spacing As Double
    Public SecondSpacing As Double
    Public pin_ptary
    Public base_ptary
    Public TargetDistance As Double
    Public pin_maxx As Double
    Public pin_minx As Double
    Public pin_maxy As Double
    Public pin_miny As Double
    Public pin_l As Double
    Public pin_h As Double
    Public end_cap As Boolean
    Public min_pt_d As Double
    ''' <summary>
    ''' get_point treats zero as the first click and records the picked pad's position in pin_loc;
    ''' with any other value it skips a first pad at that recorded position.
    ''' </summary>
    Public mouse_ctr As Integer
    Public draw_ctr As Integer
    Public ReferenceX As Double
    Public ReferenceY As Double
    Public Point1X As Double
    Public Point1Y As Double
    Public Point2X As Double
    Public Point2Y As Double
    ''' <summary>
    ''' Half the side of the square pick window in get_point and the reach of the red pick marker,
    ''' in current document units.
    ''' </summary>
    Public pick_d As Double
    ''' <summary>
    ''' Overwritten by every successful get_point with the returned point, whatever object class
    ''' supplied it.
    ''' </summary>
    Public last_pstack_pt As Point2D
    Public global_td As Point2D
    ''' <summary>
    ''' Text key made by joining the pad's X and Y strings, so X 1.5 and Y 2 give "1.52".
    ''' </summary>
    Public pin_loc As String
    Public add_bend As Boolean
    Public width_override As Boolean
    Public start_pin As MGCPCB.Pin
    Public version_set_path As String
    Public local_app_data As String

    Public clg_exclusion_list As New List(Of Integer)   'When selecting the pin location with the mouse, ignore ConductorLayerGfx that have a type 2 value in this list.  This prevents selecting certain traces and shapes.

    Sub MGCPCB_Connect()
        Dim value As Short

        ' Runs first because the fallback attempt below needs prog_id.
        get_id_and_mglaunch()

        Try
            ' GetObject with an empty path attaches to an instance that is already running and
            ' throws if none is registered; the Catch absorbs that so the versioned name can be
            ' tried.
            app = GetObject(, "MGCPCB.ExpeditionPCBApplication")
            doc = app.ActiveDocument
            ' Only a license result of exactly 1 keeps the document; any other code leaves doc as
            ' Nothing, so the second attempt or the failure branch runs.
            value = licenseDoc(doc)
            If value <> 1 Then
                doc = Nothing
            End If
        Catch ex As Exception
            'Next, try another way.
        End Try

        If doc Is Nothing Then
            Try
                ' The versioned COM name is the plain name plus a dot and prog_id; if prog_id is
                ' still -1 this lookup fails into the Catch.
                app = GetObject(, "MGCPCB.ExpeditionPCBApplication." & prog_id.ToString)
                doc = app.ActiveDocument
                value = licenseDoc(doc)
                If value <> 1 Then
                    doc = Nothing
                End If
            Catch ex As Exception
            End Try
        End If

        ' A Nothing doc here means neither name gave a licensed document.
        If doc Is Nothing Then
            proceed = False
        Else
            pcb_running = True
        End If
    End Sub


    ''' <summary>
    ''' Drops the application and document references only; gui and the mask objects are left as
    ''' they are, and pcb_running is not reset.
    ''' </summary>
    Sub MGCPCB_Disconnect()

        doc = Nothing
        app = Nothing

    End Sub


    Sub get_id_and_mglaunch()
        Dim strary As New ArrayList
        Dim i As Integer
        Dim tmp() As String

        'Try to get these 2 parameters from the Selected_Version.txt file in the local application data folder.
        version_set_path = ""
        prog_id = -1
        mglaunch_path = ""
        ' The settings folder sits under the user's local application data directory; if it is
        ' absent, version_set_path stays empty and the file step is skipped.
        local_app_data = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObroRix"
        If Directory.Exists(local_app_data) Then
            version_set_path = local_app_data & "\Selected_Version.txt"
        End If

        If version_set_path <> "" Then
            If File.Exists(version_set_path) Then
                'read the file
                strary = read_file(version_set_path)
                ' Each line is expected as a key, a tab and a value. Lines without a tab and
                ' unknown keys are ignored, a later line with the same key overwrites an earlier
                ' one, and a non-numeric id makes CInt throw.
                For i = 0 To strary.Count - 1
                    If InStr(strary(i), vbTab) > 0 Then
                        tmp = Split(strary(i), vbTab)
                        If tmp(0) = "id" Then
                            prog_id = CInt(tmp(1))
                        End If
                        If tmp(0) = "mglaunch_path" Then
                            mglaunch_path = tmp(1)
                        End If
                    End If
                Next
            End If
        End If

        ' Both values must be found; if either is missing, both are read again from the registry,
        ' so a value from the file can be replaced.
        If prog_id = -1 Or mglaunch_path = "" Then
            Debug.Print("get_id_and_mglaunch failed.  Calling get_ver and get_mglaunch instead.")
            get_ver()
            get_mglaunch()
        Else
            Debug.Print("get_id_and_mglaunch success.")
        End If

    End Sub


    Sub get_ver()
        Dim key As RegistryKey = Nothing
        Dim tmp As String

        ' The default value of CurVer holds the versioned COM name; the text after its last dot is
        ' the version number.
        key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\MGCPCB.ExpeditionPCBApplication\CurVer", False)
        If key Is Nothing Then
            tmp = "Critical registry keys are missing.  This most likely means that the Mentor Graphics "
            tmp = tmp & "tools have not been installed properly." & vbCrLf & vbCrLf
            tmp = tmp & "Try to correct that then start over. "
            ' A missing key shows a message and clears proceed; prog_id keeps its earlier value.
            MsgBox(tmp)
            proceed = False
        Else
            tmp = key.GetValue("")
            ' InStrRev gives the 1-based position of the last dot, which, used as a 0-based
            ' Substring start, selects the text just after the dot.
            tmp = tmp.Substring(InStrRev(tmp, ".")) '"MGCPCB.ExpeditionPCBApplication.719"
            prog_id = CInt(tmp)
            key.Close()
        End If
    End Sub


    Sub get_mglaunch()
        Dim key As RegistryKey = Nothing
        Dim tmp As String

        ' Reads the launcher's full path from the App Paths default value; a missing key shows a
        ' message, clears proceed and leaves mglaunch_path unchanged.
        key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\mglaunch.exe", False)
        If key Is Nothing Then
            tmp = "Critical registry keys are missing.  This most likely means that the Mentor Graphics "
            tmp = tmp & "tools have not been installed properly." & vbCrLf & vbCrLf
            tmp = tmp & "Try to correct that then start over. "
            MsgBox(tmp)
            proceed = False
        Else
            mglaunch_path = key.GetValue("")
            key.Close()
        End If
    End Sub


    Function get_point(ByVal x As Double, ByVal y As Double) As Point2D
        'In this application, when picking points for defining shape outlines for masks,
        'always look for the closest connected point on one of the objects sequentially listed in the code below.
        'First, look for a pad.  If found that point will be returned.
        'Otherwise, look for a UserLayerGfx.
        'Otherwise, look for a ConductorLayerGfx.
        'If found that point will be returned.
        'Otherwise, return Nothing.
        Dim pt As Point2D
        Dim pads As MGCPCB.Objects
        Dim tgs As MGCPCB.Objects
        Dim pad As MGCPCB.PadstackObject
        Dim tg As MGCPCB.UserLayerGfx
        Dim clg1 As MGCPCB.ConductorLayerGfx
        Dim item
        Dim x2 As Double
        Dim y2 As Double
        Dim d As Double
        Dim clgs As MGCPCB.Objects
        Dim ln1 As line2
        Dim geom As MGCPCB.Geometry

        If doc Is Nothing Then
            Return Nothing
        End If

        ' The pick window is a square of side 2 * pick_d centred on (x, y), and only the first pad
        ' returned is used.
        pads = doc.Pick(x - pick_d, y - pick_d, x + pick_d, y + pick_d, MGCPCB.EPcbObjectClassType.epcbObjectClassPadstackObject)
        For Each item In pads
            pad = item
            ' On the first click the pad's position key is recorded. On later clicks, a first pad
            ' at that recorded position ends the pad loop without a result, so the search moves on
            ' to user-layer graphics instead of returning the starting pad again.
            If mouse_ctr = 0 Then
                pin_loc = pad.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent) & pad.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)
            Else
                If pad.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent) & pad.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent) = pin_loc Then
                    Exit For
                End If
            End If

            x2 = pad.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
            y2 = pad.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)
            last_pstack_pt = New Point2D
            last_pstack_pt.x = x2
            last_pstack_pt.y = y2

            ' Pads are marked here; graphics hits are marked inside get_closest_point_in_geom.
            draw_motiongraphics_circle_at_point(x2, y2)

            pt = New Point2D
            pt.x = x2
            pt.y = y2

            Return (pt)
        Next item

        ' The first picked user-layer graphic wins, and the vertex or segment midpoint nearest the
        ' click is returned.
        tgs = doc.Pick(x - pick_d, y - pick_d, x + pick_d, y + pick_d, MGCPCB.EPcbObjectClassType.epcbObjectClassUserLayerGfx)
        For Each item In tgs
            tg = item
            geom = tg.Geometry
            pt = get_closest_point_in_geom(geom, x, y)
            last_pstack_pt = New Point2D
            last_pstack_pt.x = pt.x
            last_pstack_pt.y = pt.y
            Return pt
        Next item

        clgs = doc.Pick(x - pick_d, y - pick_d, x + pick_d, y + pick_d, MGCPCB.EPcbObjectClassType.epcbObjectClassConductorLayerGfx)
        For Each item In clgs
            clg1 = item
            ' Continue For skips an excluded item, so the search goes on with the next picked
            ' object.
            If clg_exclusion_list.Contains(clg1.Type2) Then
                Continue For
            End If
            geom = clg1.Geometry
            pt = get_closest_point_in_geom(geom, x, y)
            last_pstack_pt = New Point2D
            last_pstack_pt.x = pt.x
            last_pstack_pt.y = pt.y
            Return pt
        Next item

        ' Reached when nothing in the window matched, or only excluded conductor graphics did;
        ' last_pstack_pt then keeps its previous value.
        Return Nothing

    End Function


    ''' <summary>
    ''' Draws a diamond rather than a true circle: four points at distance pick_d on the axes around
    ''' (x, y), with the first point repeated to close the outline. Needs app and doc to be set.
    ''' </summary>
    Sub draw_motiongraphics_circle_at_point(ByVal x As Double, ByVal y As Double)
        Dim ary(2, 4)
        Dim clr As MGCPCB.Color
        Dim r As Double
        Dim i As Integer

        r = pick_d
        clr = app.Utility.NewColor(255, 0, 0)

        ' Row 2 of the point array is zeroed so every segment is drawn straight.
        For i = 0 To 4
            ary(2, i) = 0
        Next i

        ary(0, 0) = x + r
        ary(1, 0) = y
        ary(0, 1) = x
        ary(1, 1) = y + r
        ary(0, 2) = x - r
        ary(1, 2) = y
        ary(0, 3) = x
        ary(1, 3) = y - r
        ary(0, 4) = x + r
        ary(1, 4) = y

        ' Static red motion graphics with width 0 under tagmotion0; MotionGfxDrawAnyUndrawn shows
        ' them at once.
        doc.ActiveView.MotionGfxPutPointsArray(ary, MGCPCB.EPcbMotionGfxPointType.epcbMotionGfxPointStatic, tagmotion0, 0, clr, MGCPCB.EPcbUnit.epcbUnitCurrent)
        doc.ActiveView.MotionGfxDrawAnyUndrawn()
    End Sub


    Sub draw_motiongraphics_X_at_point(ByVal x As Double, ByVal y As Double, ByVal w As Double)   'x & y specify the center of the X.  w specifies the width of the rectangle that the X fits into.
        Dim ary(2, 1)
        Dim ary2(2, 1)
        Dim clr As MGCPCB.Color
        Dim i As Integer

        ' Each arm reaches w/3 from the centre, so the X spans two thirds of the box. For w = 3
        ' the arms run from x-1 to x+1, and the line width passed below is 0.25.
        w = w / 3

        clr = app.Utility.NewColor(255, 0, 0)

        For i = 0 To 1
            ary(2, i) = 0
            ary2(2, i) = 0
        Next i

        ary(0, 0) = x - w
        ary(1, 0) = y + w

        ary(0, 1) = x + w
        ary(1, 1) = y - w

        ary2(0, 0) = x - w
        ary2(1, 0) = y - w

        ary2(0, 1) = x + w
        ary2(1, 1) = y + w

        doc.ActiveView.MotionGfxPutPointsArray(ary, MGCPCB.EPcbMotionGfxPointType.epcbMotionGfxPointStatic, tagmotion0, w / 4, clr, MGCPCB.EPcbUnit.epcbUnitCurrent)
        doc.ActiveView.MotionGfxPutPointsArray(ary2, MGCPCB.EPcbMotionGfxPointType.epcbMotionGfxPointStatic, tagmotion0, w / 4, clr, MGCPCB.EPcbUnit.epcbUnitCurrent)
        doc.ActiveView.MotionGfxDrawAnyUndrawn()
    End Sub


    Function get_distance_between_points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim d As Double

        ' Euclidean distance; (0,0) to (3,4) gives 5.
        d = (((x2 - x1) ^ 2) + ((y2 - y1) ^ 2)) ^ 0.5

        Return d
    End Function


    ''' <summary>
    ''' Snaps (x, y) to the nearest vertex or segment midpoint of the geometry and marks that point.
    ''' It also overwrites the shared Point1X and Point1Y.
    ''' </summary>
    Function get_closest_point_in_geom(ByVal geom As MGCPCB.Geometry, ByVal x As Double, ByVal y As Double) As Point2D
        Dim pt As Point2D
        Dim ary
        Dim d As Double
        Dim d_min As Double
        Dim min_pt As Integer
        Dim i As Integer
        Dim r As Double

        pt = New Point2D
        ' Any point closer than this starting distance replaces it; if none is closer, min_pt
        ' stays 0 and the first point is returned.
        d_min = 1000000.0
        ary = geom.Points(MGCPCB.EPcbUnit.epcbUnitCurrent)
        If geom.IsCircle Then
            'Define an array with 5 points that completely define the shape of the circle.
            r = ary(2, 1)
            Point1X = ary(0, 1)
            Point1Y = ary(1, 1)
            ReDim ary(2, 4)
            ary(0, 0) = Point1X
            ary(1, 0) = Point1Y
            ary(2, 0) = 0
            ary(0, 1) = Point1X + r
            ary(1, 1) = Point1Y
            ary(2, 1) = 0
            ary(0, 2) = Point1X
            ary(1, 2) = Point1Y + r
            ary(2, 2) = 0
            ary(0, 3) = Point1X - r
            ary(1, 3) = Point1Y
            ary(2, 3) = 0
            ary(0, 4) = Point1X
            ary(1, 4) = Point1Y - r
            ary(2, 4) = 0
        End If

        ' Midpoints add snap targets: a segment (0,0)-(10,0) becomes (0,0), (5,0), (10,0), and a
        ' click at (6,1) snaps to (5,0), about 1.41 away. For a circle, the added points include
        ' chord midpoints that lie inside it.
        ary = get_midpoints_and_centers(ary)    'Add the midpoints to ary.
        For i = 0 To UBound(ary, 2)
            Point1X = ary(0, i)
            Point1Y = ary(1, i)
            d = get_distance_between_points(Point1X, Point1Y, x, y)
            If d < d_min Then
                d_min = d
                min_pt = i
            End If
        Next i
        Point1X = ary(0, min_pt)
        Point1Y = ary(1, min_pt)

        draw_motiongraphics_circle_at_point(Point1X, Point1Y)

        pt.x = Point1X
        pt.y = Point1Y

        Return pt
    End Function


    Function get_midpoints_and_centers(ByVal ptary)  'Given a ptary array into this function, generate another ptary array with additional points at the midpoint between existing points.

        Dim i As Integer
        Dim ptary2 As New List(Of Double())
        Dim pt0(2) As Double
        Dim pt1(2) As Double
        Dim pt2(2) As Double
        Dim ptary3 As New List(Of Double())
        Dim p0 As Point2D
        Dim p1 As Point2D
        Dim p2 As Point2D

        ' Each column is copied into its own three-element array. The ReDim on each pass makes a
        ' fresh array, which matters because the list stores references; reusing one array would
        ' make every entry the same point.
        For i = 0 To UBound(ptary, 2)
            ReDim pt0(2)
            pt0(0) = ptary(0, i)
            pt0(1) = ptary(1, i)
            pt0(2) = ptary(2, i)
            ptary2.Add(pt0)
        Next i

        'Add midpoints
        For i = 0 To ptary2.Count - 2
            ' For n input points the output holds the n originals plus n-1 midpoints, 2n-1 in all.
            ' Originals keep their third row, while midpoints get 0.
            pt0 = ptary2(i)
            ptary3.Add(pt0)

            pt1 = ptary2(i)
            pt2 = ptary2(i + 1)

            p1 = New Point2D
            p1.x = pt1(0)
            p1.y = pt1(1)

            p2 = New Point2D
            p2.x = pt2(0)
            p2.y = pt2(1)

            p0 = get_midpoint(p1, p2)

            ReDim pt0(2)
            pt0(0) = p0.x
            pt0(1) = p0.y
            pt0(2) = 0
            ptary3.Add(pt0)
        Next i
        'End adding midpoints

        ptary3.Add(ptary2(ptary2.Count - 1))

        ' The loop above stops one short, so the last original point is appended just before this;
        ' the function therefore needs at least one input point. ReDim builds a new 3-by-count
        ' array in the parameter and leaves the caller's array untouched.
        ReDim ptary(2, ptary3.Count - 1)

        For i = 0 To ptary3.Count - 1
            pt0 = ptary3(i)
            ptary(0, i) = pt0(0)
            ptary(1, i) = pt0(1)
            ptary(2, i) = pt0(2)
        Next i

        Return ptary
    End Function


    ''' <summary>
    ''' Component-wise average: (0,0) and (4,2) give (2,1).
    ''' </summary>
    Function get_midpoint(ByVal pt1 As Point2D, ByVal pt2 As Point2D) As Point2D

        Dim mid_pt As Point2D
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim x_mid As Double
        Dim y_mid As Double

        mid_pt = New Point2D
        x1 = pt1.x
        y1 = pt1.y
        x2 = pt2.x
        y2 = pt2.y
        x_mid = (x1 + x2) / 2
        y_mid = (y1 + y2) / 2
        mid_pt.x = x_mid
        mid_pt.y = y_mid

        Return mid_pt
    End Function


    ''' <summary>
    ''' Writes each column as x, y and the third value, separated by tabs, to the debug output; it
    ''' returns no value.
    ''' </summary>
    Function print_ptary(ByVal ptary)
        Dim i As Integer

        Debug.Print(vbCrLf & vbCrLf)
        For i = 0 To UBound(ptary, 2)
            Debug.Print(ptary(0, i) & vbTab & ptary(1, i) & vbTab & ptary(2, i))
        Next i
    End Function


    Function get_angle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        'Normally, the atan function returns values between -90 and +90 degrees.
        'By using atan2 instead you get values between -180 and +180 degrees instead.
        'These coordinates have to be translated from the mathematical way
        'x2 & y2 must be the location of the pin being tested to determine if it's a left, right, top, or bottom pin.
        Dim pi As Double    'pi
        Dim ang As Double
        Dim dx As Double
        Dim dy As Double

        pi = 3.1415926535897931   'pi

        dx = x2 - x1
        dy = y2 - y1

        ' Atan2 takes dy first: from (0,0) to (0,-1) gives -90, and to (-1,0) gives 180.
        ang = Atan2(dy, dx)

        ang = ang * (180.0 / pi)
        Return ang
    End Function


    ''' <summary>
    ''' Same direction as get_angle but in the range 0 up to 360. Axis cases are returned directly,
    ''' and the others by quadrant, using Atan of a positive ratio. Identical points match no
    ''' branch, so the function returns its default of 0.
    ''' </summary>
    Function get_angle_in_degrees(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim d0 As Double    'difference in y
        Dim d1 As Double    'difference in x

        d1 = x2 - x1
        d0 = y2 - y1
        If d1 = 0 And d0 > 0 Then 'point is directly above center
            Return 90
        ElseIf d1 = 0 And d0 < 0 Then 'point is directly below center
            Return 270
        ElseIf d1 > 0 And d0 = 0 Then 'point is directly right of center
            Return 0
        ElseIf d1 < 0 And d0 = 0 Then 'point is directly left of center
            Return 180
        Else
            Dim quadrant As Integer = 0
            If d1 > 0 And d0 > 0 Then   'point is upper right of center
                quadrant = 1
            ElseIf d1 < 0 And d0 > 0 Then   'point is upper left of center
                quadrant = 2
            ElseIf d1 < 0 And d0 < 0 Then   'point is lower left of center
                quadrant = 3
            ElseIf d1 > 0 And d0 < 0 Then   'point is lower right of center
                quadrant = 4
            End If

            Select Case quadrant
                Case 1
                    Return (Atan((y2 - y1) / (x2 - x1))) * (180 / Math.PI)
                Case 2
                    Return 180 - (Atan((y2 - y1) / (x1 - x2))) * (180 / Math.PI)
                Case 3
                    ' Example: from (0,0) to (-1,-1) is quadrant 3, giving 180 + 45 = 225.
                    Return 180 + (Atan((y1 - y2) / (x1 - x2))) * (180 / Math.PI)
                Case 4
                    Return 360 - (Atan((y1 - y2) / (x2 - x1))) * (180 / Math.PI)
            End Select
        End If
    End Function


    ''' <summary>
    ''' Rotation is counter-clockwise for positive r in degrees; (1,0) rotated by 90 gives about
    ''' (0,1), with a tiny floating-point residue in x.
    ''' </summary>
    Function get_rotated_coordinate(ByVal x As Double, ByVal y As Double, ByVal r As Double) As Double()
        'Rotate a set of coordinates x & y by angle r around 0.
        Dim xr As Double
        Dim yr As Double
        Dim rad As Double
        Dim t(1) As Double

        ' A zero angle returns the inputs exactly, avoiding that residue.
        If r = 0 Then   'nothing changes 
            ReDim t(1)
            t(0) = x
            t(1) = y
            Return t
        End If

        rad = r * Math.PI / 180
        xr = x * Cos(rad) - y * Sin(rad)
        yr = x * Sin(rad) + y * Cos(rad)

        ReDim t(1)
        t(0) = xr
        t(1) = yr

        Return t
    End Function


    ''' <summary>
    ''' 180 degrees converts to Math.PI, and the function below converts it back.
    ''' </summary>
    Function convert_degrees_to_radians(ByVal deg As Double) As Double
        Dim rad As Double
        rad = deg * Math.PI / 180
        Return rad
    End Function


    Function convert_radians_to_degrees(ByVal rad As Double) As Double
        Dim deg As Double
        deg = rad * 180 / Math.PI
        Return deg
    End Function


    Function line_intersection_with_line(ByVal l1 As Line2D, ByVal l2 As Line2D) As line_intersection
        'This function uses an equation provided by Dr Math at http://mathforum.org/library/drmath/view/62814.html
        'There is no guarantee that the point detected is actually on both segments.

        Dim li As New line_intersection
        Dim pt As Point2D = Nothing
        Dim x0 As Double
        Dim y0 As Double
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim x3 As Double
        Dim y3 As Double
        Dim a As Double
        Dim a1 As Double
        Dim b As Double
        Dim b1 As Double
        Dim c As Double
        Dim c1 As Double
        Dim d As Double
        Dim d1 As Double
        Dim denom As Double
        Dim tol = 0.0
        Dim x4 As Double
        Dim y4 As Double

        x0 = l1.x1
        y0 = l1.y1
        x1 = l1.x2
        y1 = l1.y2
        x2 = l2.x1
        y2 = l2.y1
        x3 = l2.x2
        y3 = l2.y2

        ' a, b and c define the line a*x + b*y + c = 0 through l1; d and d1 are its values at l2's
        ' endpoints, and their signs show which side each endpoint lies on.
        a = y1 - y0
        b = x0 - x1
        c = x1 * y0 - x0 * y1
        d = a * x2 + b * y2 + c
        d1 = a * x3 + b * y3 + c

        ' If both values are non-zero and share a sign, l2 lies wholly on one side of l1. An
        ' endpoint exactly on the line (value 0) lets the test pass.
        If d <> 0 And d1 <> 0 And same_sign(d, d1) = True Then
            li.status = "DON'T INTERSECT"
            Return li
        End If

        ' The same side test with the roles swapped: the line through l2 against l1's endpoints.
        a1 = y3 - y2
        b1 = x2 - x3
        c1 = x3 * y2 - x2 * y3
        d = a1 * x0 + b1 * y0 + c1
        d1 = a1 * x1 + b1 * y1 + c1

        If d <> 0 And d1 <> 0 And same_sign(d, d1) = True Then
            li.status = "DON'T INTERSECT"
            Return li
        End If

        ' denom is the determinant of the two line equations; zero means the lines are parallel,
        ' including when they overlap.
        denom = a * b1 - a1 * b

        If (denom = 0) Then
            '   /* parallel or collinear */
            li.status = "COLLINEAR"
            Return li
        End If

        ' tol is computed and then forced to 0, so both rounding branches below divide d by denom
        ' alone.
        If (denom < 0) Then
            tol = -denom / 2
        Else
            tol = denom / 2
        End If
        tol = 0.0   'force tolerancing off.

        ' Cramer's rule: for l1 (0,0)-(2,2) and l2 (0,2)-(2,0), a=2, b=-2, c=0, a1=-2, b1=-2, c1=4
        ' and denom=-8, so x = -8/-8 = 1 and y = -8/-8 = 1.
        d = b * c1 - b1 * c
        If (d < 0) Then
            x4 = (d - tol) / denom
        Else
            x4 = (d + tol) / denom
        End If

        d = a1 * c - a * c1
        If (d < 0) Then
            y4 = (d - tol) / denom
        Else
            y4 = (d + tol) / denom
        End If

        pt = New Point2D
        pt.x = x4
        pt.y = y4
        li.status = "INTERSECTION"
        li.pt = pt
        Return li

    End Function


    Function same_sign(ByVal a As Double, ByVal b As Double) As Boolean
        'If equal to zero (0) treat as positive.
        Dim b0 As Boolean = False

        ' Because the test is on the product, a zero in either argument returns True, even against
        ' a negative value.
        If a * b >= 0 Then
            b0 = True
        End If

        Return b0
    End Function


    ''' <summary>
    ''' Classifies which edge of its part a pin sits on, as 0, 90, 180 or 270 in the part's
    ''' unrotated frame, by comparing the pin with the bounding box of all the part's pins. Two-pin
    ''' parts go to get_2_pin_dir instead, which returns a board-frame angle.
    ''' </summary>
    Function get_dir(ByVal pin0 As MGCPCB.Pin) As Integer
        Dim comp As MGCPCB.Component
        Dim comp_rot As Double
        ' The local comp_n_rot and dir hide the module fields of the same names, so this function
        ' leaves those fields unchanged.
        Dim comp_n_rot As Double

        Dim dir As Integer

        Dim f(1) As Double
        Dim i As Integer

        Dim comp_x As Double
        Dim comp_y As Double

        Dim ht As New Dictionary(Of Integer, Double)

        Dim plist As New List(Of Point2D)
        Dim pt As Point2D
        Dim pins As MGCPCB.Pins

        Dim maxx As Double = -1000000000000.0
        Dim minx As Double = 1000000000000.0
        Dim maxy As Double = -1000000000000.0
        Dim miny As Double = 1000000000000.0
        Dim d As Double
        Dim pair As KeyValuePair(Of Integer, Double)

        comp = pin0.Component

        comp_rot = comp.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees)

        comp_n_rot = -comp_rot
        comp_x = comp.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
        comp_y = comp.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)

        plist.Clear()

        pins = comp.Pins("*")

        If pins.Count = 2 Then
            dir = get_2_pin_dir(pin0)
            Return dir
        End If

        For Each item As MGCPCB.Pin In pins
            pt = New Point2D
            ' Pin positions are taken relative to the part origin and then rotated by the negative
            ' orientation, undoing the part's rotation so the box edges line up with the axes.
            pt.x = item.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent) - comp_x
            pt.y = item.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent) - comp_y
            plist.Add(pt)
        Next item

        'rotate the points
        For i = 0 To plist.Count - 1
            pt = plist(i)
            f = get_rotated_coordinate(pt.x, pt.y, comp_n_rot)
            pt.x = f(0)
            pt.y = f(1)
            plist(i) = pt       'update the array
        Next i

        'find the extents of the rotated pins
        For i = 0 To plist.Count - 1
            pt = plist(i)
            If pt.x < minx Then minx = pt.x
            If pt.x > maxx Then maxx = pt.x
            If pt.y < miny Then miny = pt.y
            If pt.y > maxy Then maxy = pt.y
        Next i

        ' comp_x and comp_y are reused here for the chosen pin's offset, which is rotated the same
        ' way.
        comp_x = pin0.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent) - comp.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
        comp_y = pin0.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent) - comp.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)

        f = get_rotated_coordinate(comp_x, comp_y, comp_n_rot)
        comp_x = f(0)
        comp_y = f(1)

        ht.Clear()

        ' Each key is a direction and each value is the pin's distance to that edge of the pin
        ' box. Pins spanning x -5..5 and y -2..2, with the pin at (5,0), give 0, 2, 10 and 2, so 0
        ' is chosen.
        ht.Add(0, Math.Abs(maxx - comp_x))
        ht.Add(90, Math.Abs(maxy - comp_y))
        ht.Add(180, Math.Abs(minx - comp_x))
        ht.Add(270, Math.Abs(miny - comp_y))

        d = 1000000000000.0
        ' The comparison is strict, so on a tie the key met first in enumeration is kept.
        For Each pair In ht
            If pair.Value < d Then
                d = pair.Value
                dir = pair.Key
            End If
        Next pair

        Return dir

    End Function


    ''' <summary>
    ''' Returns the board-frame angle from the part origin to the pin, rounded to whole degrees, so
    ''' the result can be any value from 0 to 360 rather than one of four. Round here sends halves
    ''' to the even neighbour, and a value such as 359.6 becomes 360.
    ''' </summary>
    Function get_2_pin_dir(ByVal pin1 As MGCPCB.Pin) As Integer
        Dim ang0 As Double
        Dim dir As Integer
        Dim comp As MGCPCB.Component

        comp = pin1.Component
        ang0 = get_angle_in_degrees(comp.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent), comp.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent), pin1.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent), pin1.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent))
        dir = Round(ang0, 0)
        Return dir

    End Function


    ''' <summary>
    ''' Edge classifier that uses the placement outline on the part's layer instead of the pin box.
    ''' It returns 0, 90, 180 or 270, with bottom-side parts turned by 180 degrees.
    ''' </summary>
    Function get_dir_old(ByVal pin As MGCPCB.Pin) As Integer
        Dim dir As Integer

        Dim min_pt_d As Double

        Dim pin_d1 As Double
        Dim pin_d2 As Double
        Dim pin_d3 As Double
        Dim pin_d4 As Double

        Dim y_tol As Double
        Dim x_tol As Double

        Dim pin_pt1 As DoublePoint
        Dim comp_pt1 As DoublePoint

        Dim rot_pt() As Double

        Dim geom As MGCPCB.Geometry
        Dim ary

        Dim comp_rot As Double
        Dim comp_n_rot As Double

        Dim pos2 As Integer

        Dim x_max As Double
        Dim x_min As Double
        Dim y_max As Double
        Dim y_min As Double

        Dim comp As MGCPCB.Component
        Dim ppos As MGCPCB.PlacementOutlines
        Dim ppos0 As MGCPCB.PlacementOutline

        Dim i As Integer

        Dim d_pt_list As New ArrayList
        Dim geoms As MGCPCB.Geometries

        comp = pin.Component
        comp_rot = comp.Orientation(MGCPCB.EPcbAngleUnit.epcbAngleUnitDegrees)
        If comp_rot = 0 Then
            comp_n_rot = 0
        Else
            comp_n_rot = -comp_rot
        End If

        ppos = comp.PlacementOutlines
        ' The loop stops at the first outline on the part's own layer.
        For Each ppos0 In ppos
            If ppos0.Layer = comp.Layer Then
                Exit For
            End If
        Next ppos0

        geom = ppos0.Geometry
        ary = geom.Points(MGCPCB.EPcbUnit.epcbUnitCurrent)
        For i = 0 To UBound(ary, 2)
            ary(0, i) = ary(0, i) - comp.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
            ary(1, i) = ary(1, i) - comp.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)
        Next i

        For i = 0 To UBound(ary, 2)
            rot_pt = get_rotated_coordinate(ary(0, i), ary(1, i), comp_n_rot)
            ary(0, i) = rot_pt(0)
            ary(1, i) = rot_pt(1)
        Next i

        x_min = 10000000000.0
        y_min = 10000000000.0
        x_max = -1000000000000000.0
        y_max = -1000000000000000.0

        For i = 0 To UBound(ary, 2)
            If ary(0, i) < x_min Then x_min = ary(0, i)
            If ary(0, i) > x_max Then x_max = ary(0, i)
            If ary(1, i) < y_min Then y_min = ary(1, i)
            If ary(1, i) > y_max Then y_max = ary(1, i)
        Next i

        ' A tenth of the outline's extent is the tolerance for treating the pin as centred
        ' vertically or horizontally.
        y_tol = Abs((y_max - y_min) / 10) 'if pads within this distance of each other, then they are at the same y location
        x_tol = Abs((x_max - x_min) / 10) 'if pads within this distance of each other, then they are at the same x location

        pin_pt1 = New DoublePoint(pin.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent), pin.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent))    'x, y
        pin_pt1.x = pin_pt1.x - comp.PositionX(MGCPCB.EPcbUnit.epcbUnitCurrent)
        pin_pt1.y = pin_pt1.y - comp.PositionY(MGCPCB.EPcbUnit.epcbUnitCurrent)
        rot_pt = get_rotated_coordinate(pin_pt1.x, pin_pt1.y, comp_n_rot)
        pin_pt1.x = rot_pt(0)
        pin_pt1.y = rot_pt(1)

        pin_d1 = Abs(pin_pt1.y - y_max)
        pin_d2 = Abs(pin_pt1.y - y_min)
        pin_d4 = Abs(pin_pt1.x - x_max)
        pin_d3 = Abs(pin_pt1.x - x_min)

        ' A pin about as far from the top as from the bottom sits on the left or right edge,
        ' chosen by the nearer side; the x test chooses top or bottom the same way. Otherwise the
        ' smallest of the four distances decides, with index 0 right, 1 top, 2 left and 3 bottom.
        ' With an outline of x -10..10 and y -4..4, a pin at (9,0) gives index 0.
        If Abs(pin_d1 - pin_d2) < y_tol Then
            If pin_d4 < pin_d3 Then
                dir = 0 '0
            Else
                dir = 2 '180
            End If
        ElseIf Abs(pin_d3 - pin_d4) < x_tol Then
            If pin_d1 < pin_d2 Then
                dir = 1 '90
            Else
                dir = 3 '270
            End If
        Else
            d_pt_list.Clear()
            d_pt_list.Add(pin_d4)
            d_pt_list.Add(pin_d1)
            d_pt_list.Add(pin_d3)
            d_pt_list.Add(pin_d2)

            min_pt_d = 10000000000.0
            For i = 0 To 3
                If d_pt_list(i) < min_pt_d Then
                    dir = i
                    min_pt_d = d_pt_list(i)
                End If
            Next i

        End If

        ' Indexes become degrees; bottom-side parts get the opposite direction, so index 0 becomes
        ' 180.
        If comp.Side = MGCPCB.EPcbSide.epcbSideTop Then
            Select Case dir
                Case 0
                    dir = 0
                Case 1
                    dir = 90
                Case 2
                    dir = 180
                Case 3
                    dir = 270
            End Select
        Else
            Select Case dir
                Case 0
                    dir = 180
                Case 1
                    dir = 270
                Case 2
                    dir = 0
                Case 3
                    dir = 90
            End Select
        End If

        Return dir

    End Function


    ''' <summary>
    ''' Needs doc to be set; it deletes the group under tagMotion, marks the tag free with -1 and
    ''' returns no value.
    ''' </summary>
    Function ClearMotionGraphics()

        doc.ActiveView.MotionGfxDeleteByTag(tagMotion)
        tagMotion = -1

    End Function


    ''' <summary>
    ''' The same for tagmotion0, the tag used by the pick markers, but skipped when no document is
    ''' connected.
    ''' </summary>
    Sub ClearMotionGraphics0()
        If doc IsNot Nothing Then
            doc.ActiveView.MotionGfxDeleteByTag(tagmotion0)
            tagmotion0 = -1
        End If
    End Sub


    Function licenseDoc(ByRef docObj As MGCPCB.Document) As Short
        ' Procedure    : licenseDoc
        ' Description  : Obtain a license to work on the active document
        ' Inputs       : docObj -- Active document object
        ' Outputs      : 1 -- PCB document is licensed
        '               -1 -- Application error
        '               -2 -- Can't create license server object
        '               -3 -- PCB document is not licensed

        Dim licServer As Object
        Dim msg As String
        Dim dockey As Integer
        Dim token As Integer
        Dim dockeyInternal As Integer
        Dim flags As Integer

        On Error GoTo err_

        ' A Nothing document exits before any code is set, so the result is 0; callers treat that
        ' like any other value that is not 1.
        If docObj Is Nothing Then
            Exit Function
        End If

        ' Validate(0) gives the document key that the license server turns into a token;
        ' Validate(token) then licenses the document.
        dockeyInternal = docObj.Validate(0)
        ' Each On Error switch chooses which label, and so which return code and message, a
        ' failure in the next step reaches.
        On Error GoTo licServerErr_

        licServer = CreateObject("MGCPCBAutomationLicensing.Application")
        If licServer Is Nothing Then GoTo licServerErr_

        On Error GoTo err_
        token = licServer.GetToken(dockeyInternal)
        On Error GoTo docValidateErr_

        ' Unless the document is modified outside the application or the
        ' user made a mistake, the pcbDoc.Validate method will not fail.
        dockey = docObj.Validate(token)
        On Error GoTo err_
        licenseDoc = 1

' Every path, success or error, ends here and releases the server object.
err_exit_:
        licServer = Nothing
        Exit Function

' Error paths arrive here after setting msg and the return code, show one critical message box,
' and then exit.
err_msg_:
        flags = vbCritical
        MsgBox(msg, flags, "Retrieving license for document")
        GoTo err_exit_

err_:
        msg = "** Error ** " & ErrorToString()
        licenseDoc = -1
        GoTo err_msg_

licServerErr_:
        msg = "** Error ** Could not create license server object"
        licenseDoc = -2
        GoTo err_msg_

docValidateErr_:
        msg = "** Error ** Failed to validate document object"
        msg = msg & vbCrLf & "    License token : " & Trim(Str(token))
        msg = msg & vbCrLf & "    Document key  : " & Trim(Str(dockeyInternal))
        licenseDoc = -3
        GoTo err_msg_

    End Function


    ''' <summary>
    ''' Returns every line of the file in order, without line endings; a missing file makes
    ''' StreamReader throw.
    ''' </summary>
    Function read_file(ByVal file As String) As ArrayList
        Dim strary As ArrayList

        strary = New ArrayList
        strary.Clear()

        Using sr As New StreamReader(file)
            While sr.Peek() <> -1
                strary.Add(sr.ReadLine())
            End While
        End Using

        Return strary

    End Function


    Function read_user_select_file(ByVal title As String, ByVal file As String) As ArrayList
        Dim strary As New ArrayList

        ' With an empty path, the main form's open dialog asks for one; cancelling returns an
        ' empty list.
        If file = "" Then
            Main_Form.dlg_open.Title = title
            file = ""
            If Main_Form.dlg_open.ShowDialog = Windows.Forms.DialogResult.OK Then file = Main_Form.dlg_open.FileName
        End If
        If file <> "" Then
            strary.Clear()
            ' An empty first entry shifts the file's lines so the first line is at index 1.
            strary.Add("")

            Using sr As New StreamReader(file)
                While sr.Peek() <> -1
                    strary.Add(sr.ReadLine())
                End While
            End Using
        End If

        Return strary

    End Function


    Function save_file(ByVal tmp As String, ByVal title As String, ByVal filename As String) As Boolean

        ' With an empty filename, the save dialog asks for a .txt path; cancelling returns False
        ' before anything is written.
        If filename = "" Then
            With Main_Form.dlg_save
                .Title = title
                .FileName = ""
                .DefaultExt = ".txt"
                .Filter = "Text Files (*.txt)|*.txt"
                If .ShowDialog = Windows.Forms.DialogResult.OK Then filename = .FileName
            End With
            If filename = "" Then Return False
        End If

        ' Any existing file is removed first, and the text is written exactly as given, with no
        ' line ending added.
        If File.Exists(filename) Then File.Delete(filename)

        Using sw As New StreamWriter(filename, False)
            sw.Write(tmp)
            sw.Close()
        End Using

        ' set_filename is reset to 0 after every write, and the function reports True.
        set_filename = 0

        Return True

    End Function


    ''' <summary>
    ''' Shows a modal warning owned by the main form that combines the engine's error text with
    ''' likely launch and version causes.
    ''' </summary>
    Sub mask_engine_error(ByVal msg As String)
        Dim s As String

        s = "Failure to invoke the Mask Engine with the following error: " & vbCrLf & vbCrLf
        s = s & msg & vbCrLf & vbCrLf
        s = s & "This could mean one of several possible things:" & vbCrLf & vbCrLf
        s = s & "1. You did not start this program's executable file with a vbscript that runs the executable via mglaunch.  This program will not work if it's not started with mglaunch." & vbCrLf & vbCrLf
        s = s & "2. This software is compiled for the 64 bit version of Xpedition. It will not work with the 32 bit version." & vbCrLf & vbCrLf
        s = s & "3. You are using a version of Mentor Xpedition earlier than VX.2.x.  This software is compiled using dlls from VX.2.x, and is not backwards compatible." & vbCrLf & vbCrLf
        s = s & "Please take steps to correct the problem then try again."

        MessageBox.Show(Main_Form, s, "Mask Engine Load Error:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

    End Sub

End Module
End Namespace
