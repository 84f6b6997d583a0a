' Stands in for the mask engine's Shape (MASKENGINEAUTOMATIONCONTROLLERLib): one polygon of a mask
' (a circle while it still is one).

Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Shape
        Friend ReadOnly Owner As Mask
        Friend ReadOnly Path As Path64

        Public Sub New(owner As Mask, path As Path64)
            Me.Owner = owner
            Me.Path = path
        End Sub

        ''' <summary>The closed outline (first point repeated at the end), rows x, y, 0; a shape that is
        ''' still a circle gives one full arc as Utility.CreateCircleXYR does (start, centre with its
        ''' radius in row 2, negative for a solid's counterclockwise run, end = start).</summary>
        Public ReadOnly Property PointsArray(Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Object
            Get
                Dim s = Owner.Engine.Scale(eUnit)
                Dim c = Circle()
                If c IsNot Nothing Then Return New Object(,) {{(c(0) + c(2)) / s, c(0) / s, (c(0) + c(2)) / s}, {c(1) / s, c(1) / s, c(1) / s}, {0.0, If(Solid, -c(2), c(2)) / s, 0.0}}
                Dim n = Path.Count
                Dim a(2, n) As Object
                For i = 0 To n
                    Dim p = Path(i Mod n)
                    a(0, i) = p.X / s : a(1, i) = p.Y / s : a(2, i) = 0.0
                Next
                Return a
            End Get
        End Property

        Default Public ReadOnly Property Item(eUnit As EMaskEngineUnit) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property

        ''' <summary>Centre and radius (nm) when the shape is still a circle: every vertex within 1% of one
        ''' radius from the middle of its extents, every edge shorter than a quarter of it; else Nothing.</summary>
        Private Function Circle() As Double()
            If Path.Count < 3 Then Return Nothing
            Dim cx = (Path.Min(Function(p) p.X) + Path.Max(Function(p) p.X)) / 2, cy = (Path.Min(Function(p) p.Y) + Path.Max(Function(p) p.Y)) / 2
            Dim d = Path.Select(Function(p) Math.Sqrt((p.X - cx) ^ 2 + (p.Y - cy) ^ 2)).ToList()
            Dim r = d.Average()
            For i = 0 To Path.Count - 1
                Dim q = Path((i + 1) Mod Path.Count)
                If Math.Abs(d(i) - r) > r / 100 OrElse Math.Sqrt((q.X - Path(i).X) ^ 2 + (q.Y - Path(i).Y) ^ 2) > r / 4 Then Return Nothing
            Next
            Return {cx, cy, r}
        End Function

        Public ReadOnly Property Area(Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Double
            Get
                Dim s = Owner.Engine.Scale(eUnit)
                Return Math.Abs(Clipper.Area(Path)) / (s * s)
            End Get
        End Property
    End Class
End Namespace
