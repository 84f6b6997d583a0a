' Stands in for the mask engine's Shapes collection (MASKENGINEAUTOMATIONCONTROLLERLib), continued:
' an arc in a points array (start, centre with its radius in row 2, end) becomes points along it;
' a negative radius runs counterclockwise, a positive one clockwise, and the same start and end
' make a full circle.

Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Shapes
        ''' <summary>Adds the points between start and end (both left out) of the arc, scaled by s.</summary>
        Private Shared Sub AddArc(p As Path64, a As Array, i As Integer, s As Double)
            Dim x1 = CDbl(a.GetValue(0, i - 1)), y1 = CDbl(a.GetValue(1, i - 1))
            Dim cx = CDbl(a.GetValue(0, i)), cy = CDbl(a.GetValue(1, i)), r = CDbl(a.GetValue(2, i))
            Dim x2 = CDbl(a.GetValue(0, i + 1)), y2 = CDbl(a.GetValue(1, i + 1))
            Dim arc = StandIn.Geo.ArcSweep({x1, y1}, {cx, cy, r}, {x2, y2}), a1 = arc(0), sweep = arc(1)
            Dim rad = Math.Sqrt((x1 - cx) ^ 2 + (y1 - cy) ^ 2)
            Dim n = Math.Max(2, CInt(Math.Ceiling(Math.Abs(sweep) / (2 * Math.PI) * 64)))
            For k = 1 To n - 1
                Dim t = a1 + sweep * k / n
                p.Add(New Point64(CLng((cx + rad * Math.Cos(t)) * s), CLng((cy + rad * Math.Sin(t)) * s)))
            Next
        End Sub
    End Class
End Namespace
