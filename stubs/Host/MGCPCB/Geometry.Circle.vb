' Stands in for the PCB host's Geometry (MGCPCB), continued: a points array that is one full arc
' (start, centre with its radius in row 2, end = start) is a circle.
Namespace MGCPCB
    Partial Public Class Geometry
        ''' <summary>cx, cy, r of a full-arc points list, else Nothing.</summary>
        Friend Shared Function ArcCircle(pts As List(Of Double())) As Double()
            If pts Is Nothing OrElse pts.Count <> 3 OrElse pts(1)(2) = 0 Then Return Nothing
            If pts(0)(0) <> pts(2)(0) OrElse pts(0)(1) <> pts(2)(1) Then Return Nothing
            Return {pts(1)(0), pts(1)(1), Math.Sqrt((pts(0)(0) - pts(1)(0)) ^ 2 + (pts(0)(1) - pts(1)(1)) ^ 2)}
        End Function
    End Class
End Namespace
