' Part of the host stand-in's design model (see Design.vb): plain geometry helpers (file unit).
Namespace StandIn
    Public Module Geo
        Public Function InPolygon(pts As List(Of Double()), x As Double, y As Double) As Boolean
            Dim inside = False
            Dim n = pts.Count
            For i = 0 To n - 1
                Dim a = pts(i), b = pts((i + 1) Mod n)
                If (a(1) > y) <> (b(1) > y) AndAlso x < (b(0) - a(0)) * (y - a(1)) / (b(1) - a(1)) + a(0) Then inside = Not inside
            Next
            Return inside
        End Function

        Public Function SegDistance(px As Double, py As Double, a As Double(), b As Double()) As Double
            Dim dx = b(0) - a(0), dy = b(1) - a(1)
            Dim l2 = dx * dx + dy * dy
            Dim t = If(l2 = 0, 0, Math.Max(0, Math.Min(1, ((px - a(0)) * dx + (py - a(1)) * dy) / l2)))
            Return Math.Sqrt((px - a(0) - t * dx) ^ 2 + (py - a(1) - t * dy) ^ 2)
        End Function

        ''' <summary>Distance from a point to a polyline (0 inside when closed).</summary>
        Public Function PathDistance(pts As List(Of Double()), x As Double, y As Double, closed As Boolean) As Double
            If pts.Count = 0 Then Return Double.MaxValue
            If closed AndAlso pts.Count > 2 AndAlso InPolygon(pts, x, y) Then Return 0
            If pts.Count = 1 Then Return Math.Sqrt((x - pts(0)(0)) ^ 2 + (y - pts(0)(1)) ^ 2)
            Dim best = Double.MaxValue
            For i = 0 To pts.Count - 2
                best = Math.Min(best, SegDistance(x, y, pts(i), pts(i + 1)))
            Next
            If closed Then best = Math.Min(best, SegDistance(x, y, pts(pts.Count - 1), pts(0)))
            Return best
        End Function

        ''' <summary>A closed polygon of a circle (first point repeated at the end).</summary>
        Public Function CirclePoints(cx As Double, cy As Double, r As Double, Optional n As Integer = 32) As List(Of Double())
            Dim res As New List(Of Double())
            For i = 0 To n
                Dim a = 2 * Math.PI * (i Mod n) / n
                res.Add({cx + r * Math.Cos(a), cy + r * Math.Sin(a), 0})
            Next
            Return res
        End Function

        ''' <summary>A closed rectangle w by h centred on cx, cy, turned by rot degrees.</summary>
        Public Function RectPoints(cx As Double, cy As Double, w As Double, h As Double, rot As Double) As List(Of Double())
            Dim res As New List(Of Double())
            Dim c = Math.Cos(rot * Math.PI / 180), s = Math.Sin(rot * Math.PI / 180)
            For Each p In New Double()() {New Double() {-w / 2, -h / 2}, New Double() {w / 2, -h / 2}, New Double() {w / 2, h / 2}, New Double() {-w / 2, h / 2}, New Double() {-w / 2, -h / 2}}
                res.Add({cx + p(0) * c - p(1) * s, cy + p(0) * s + p(1) * c, 0})
            Next
            Return res
        End Function

        ''' <summary>Start angle and sweep (radians) of the arc from start round centre (its radius in
        ''' the third value) to end: a negative radius runs counterclockwise, a positive one clockwise,
        ''' and the same start and end make a full circle.</summary>
        Public Function ArcSweep(start As Double(), centre As Double(), [end] As Double()) As Double()
            Dim a1 = Math.Atan2(start(1) - centre(1), start(0) - centre(0))
            Dim sweep = Math.Atan2([end](1) - centre(1), [end](0) - centre(0)) - a1
            If centre(2) < 0 AndAlso sweep <= 0 Then sweep += 2 * Math.PI
            If centre(2) > 0 AndAlso sweep >= 0 Then sweep -= 2 * Math.PI
            Return {a1, sweep}
        End Function

        ''' <summary>min x, min y, max x, max y of an outline. An arc (its centre, with the radius in its
        ''' third value, between its start and end) reaches its start, its end and the quarter points
        ''' of its circle within its sweep (ArcSweep), not its centre.</summary>
        Public Function Bounds(pts As IEnumerable(Of Double())) As Double()
            Dim l = pts.ToList(), xs As New List(Of Double), ys As New List(Of Double)
            For i = 0 To l.Count - 1
                Dim p = l(i), r = If(p.Length > 2, p(2), 0)
                If r = 0 OrElse i = 0 OrElse i = l.Count - 1 Then
                    xs.Add(p(0)) : ys.Add(p(1))
                    Continue For
                End If
                Dim arc = ArcSweep(l(i - 1), p, l(i + 1)), a1 = arc(0), sweep = arc(1)
                For q = 0 To 3
                    Dim t = ((q * Math.PI / 2 - a1) * Math.Sign(sweep)) Mod (2 * Math.PI)
                    If t < 0 Then t += 2 * Math.PI
                    If t <= Math.Abs(sweep) Then xs.Add(p(0) + Math.Abs(r) * Math.Cos(q * Math.PI / 2)) : ys.Add(p(1) + Math.Abs(r) * Math.Sin(q * Math.PI / 2))
                Next
            Next
            Return {xs.Min(), ys.Min(), xs.Max(), ys.Max()}
        End Function

        Public Function BoxesTouch(a As Double(), b As Double()) As Boolean
            Return a IsNot Nothing AndAlso b IsNot Nothing AndAlso a(0) <= b(2) AndAlso b(0) <= a(2) AndAlso a(1) <= b(3) AndAlso b(1) <= a(3)
        End Function
    End Module
End Namespace
