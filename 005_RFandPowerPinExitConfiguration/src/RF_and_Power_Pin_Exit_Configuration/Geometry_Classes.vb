Namespace RF_and_Power_Pin_Exit_Configuration
''' <summary>
''' A segment from (x1, y1) to (x2, y2). length is filled in by set_vector from the current
''' endpoints; changing an endpoint afterwards leaves it as it was until set_vector runs again.
''' </summary>
Public Class Line2D
    Public Property x1 As Double
    Public Property y1 As Double
    Public Property x2 As Double
    Public Property y2 As Double
    Public Property length As Double

    Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Me.x1 = x1
        Me.y1 = y1
        Me.x2 = x2
        Me.y2 = y2
    End Sub

    Public Sub set_vector()
        length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
    End Sub
End Class

''' <summary>
''' A point with Double coordinates, set by the constructor and changeable later.
''' </summary>
Public Class DoublePoint
    Public Property x As Double
    Public Property y As Double

    Public Sub New(ByVal x As Double, ByVal y As Double)
        Me.x = x
        Me.y = y
    End Sub
End Class

''' <summary>
''' A point whose coordinates start at 0 until they are assigned. 002's
''' Main_Form.HoverHelpAndGeometryClasses.vb holds Point2D and line_intersection, and 001's
''' MainForm.LoopOptionsAndGeometryClasses.vb line2, but those files also hold part of their own
''' main form, so they cannot be taken into this build.
''' </summary>
Public Class Point2D
    Public Property x As Double
    Public Property y As Double
End Class

''' <summary>
''' The result of line_intersection_with_line: status is "INTERSECTION", "DON'T INTERSECT" or
''' "COLLINEAR", and pt is set only for "INTERSECTION".
''' </summary>
Public Class line_intersection
    Public Property pt As Point2D
    Public Property status As String
End Class

''' <summary>
''' Only named as the type of an unused local in get_point; nothing reads a member of it.
''' </summary>
Public Class line2
End Class
End Namespace
