' Stands in for the PCB host's Geometry (MGCPCB): a point array (with width, circle data and
' cutouts) of a design object, given in the unit asked for.
Namespace MGCPCB
    Partial Public Class Geometry
        Implements IMGCPCBGeometry

        Friend ReadOnly D As StandIn.Design
        Friend Pts As List(Of Double())
        Friend Width As Double
        Friend Cuts As List(Of List(Of Double()))
        Friend Owner As StandIn.Item
        ''' <summary>cx, cy, r in the file unit when the geometry is a circle.</summary>
        Friend Circle As Double()

        Public Sub New(d As StandIn.Design, pts As List(Of Double()), Optional width As Double = 0, Optional cuts As List(Of List(Of Double())) = Nothing, Optional owner As StandIn.Item = Nothing, Optional circle As Double() = Nothing)
            Me.D = d : Me.Pts = pts : Me.Width = width : Me.Cuts = If(cuts, New List(Of List(Of Double()))) : Me.Owner = owner : Me.Circle = If(circle, ArcCircle(pts))
        End Sub

        Public Property PointsArray(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Object Implements IMGCPCBGeometry.PointsArray
            Get
                Return D.ToArray(Pts, eUnit)
            End Get
            Set(value As Object)
                Pts = D.FromArray(value, -1, eUnit)
                If Owner IsNot Nothing Then Owner.Points = Pts
            End Set
        End Property

        Default Public ReadOnly Property Item(eUnit As EPcbUnit) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property

        Public Property LineWidth(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBGeometry.LineWidth
            Get
                Return D.ToUser(Width, eUnit)
            End Get
            Set(value As Double)
                Width = D.FromUser(value, eUnit)
                If Owner IsNot Nothing Then Owner.SetAttr("width", Width)
            End Set
        End Property

        Public Function IsCircle() As Boolean Implements IMGCPCBGeometry.IsCircle
            Return Circle IsNot Nothing
        End Function

        Public Function IsRect() As Boolean Implements IMGCPCBGeometry.IsRect
            Dim p = Pts.Select(Function(v) v(0) & "," & v(1)).Distinct().ToList()
            If p.Count <> 4 Then Return False
            Return Pts.Select(Function(v) v(0)).Distinct().Count() = 2 AndAlso Pts.Select(Function(v) v(1)).Distinct().Count() = 2
        End Function

        Public Function IsClosed() As Boolean Implements IMGCPCBGeometry.IsClosed
            Return Circle IsNot Nothing OrElse (Pts.Count > 2 AndAlso Pts(0)(0) = Pts(Pts.Count - 1)(0) AndAlso Pts(0)(1) = Pts(Pts.Count - 1)(1))
        End Function

        Public ReadOnly Property CircleX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBGeometry.CircleX
            Get
                Return If(Circle Is Nothing, 0, D.ToUser(Circle(0), eUnit))
            End Get
        End Property

        Public ReadOnly Property CircleY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBGeometry.CircleY
            Get
                Return If(Circle Is Nothing, 0, D.ToUser(Circle(1), eUnit))
            End Get
        End Property

        Public ReadOnly Property CircleR(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return If(Circle Is Nothing, 0, D.ToUser(Circle(2), eUnit))
            End Get
        End Property

        Public ReadOnly Property Filled() As Boolean Implements IMGCPCBGeometry.Filled
            Get
                Return IsClosed()
            End Get
        End Property

        Public Function PutCutout(ByRef pSafeArrayOfPoints As Object, Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Objects Implements IMGCPCBGeometry.PutCutout
            Cuts.Add(D.FromArray(pSafeArrayOfPoints, -1, eUnit))
            If Owner IsNot Nothing Then Owner.Cutouts = Cuts
            Return New Objects()
        End Function

        Public Function IsPointEnclosed(ByVal dX As Double, ByVal dY As Double, Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Boolean Implements IMGCPCBGeometry.IsPointEnclosed
            Dim x = D.FromUser(dX, eUnit), y = D.FromUser(dY, eUnit)
            If Circle IsNot Nothing Then Return (x - Circle(0)) ^ 2 + (y - Circle(1)) ^ 2 <= Circle(2) ^ 2
            Return StandIn.Geo.InPolygon(Pts, x, y)
        End Function

        Public ReadOnly Property Cutouts As Geometries
            Get
                Return New Geometries(Cuts.Select(Function(c) New Geometry(D, c)))
            End Get
        End Property

        Public ReadOnly Property Extrema As Extrema
            Get
                Dim pts = Me.Pts
                Dim grow = Width / 2
                If pts.Count = 0 Then Return New Extrema(D, 0, 0, 0, 0)
                Dim b = StandIn.Geo.Bounds(pts)
                Return New Extrema(D, b(0) - grow, b(1) - grow, b(2) + grow, b(3) + grow)
            End Get
        End Property
    End Class
End Namespace
