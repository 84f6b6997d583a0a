' Stands in for the PCB host's Padstack (MGCPCB): a padstack of the design (a "padstack" line:
' name, type via/pin/mount, hole diameter (0 = SMD), pad circle:D or rect:W,H) over a layer span,
' placed at a point (origin when not placed).
Namespace MGCPCB
    Partial Public Class Padstack
        Public ReadOnly Def As StandIn.Item
        Friend ReadOnly D As StandIn.Design
        Friend StartLayer, EndLayer As Integer
        Friend X, Y, Rot As Double

        Public Sub New(def As StandIn.Item, startLayer As Integer, endLayer As Integer, Optional x As Double = 0, Optional y As Double = 0, Optional rot As Double = 0)
            Me.Def = def : D = def.Owner
            Me.StartLayer = startLayer : Me.EndLayer = endLayer : Me.X = x : Me.Y = y : Me.Rot = rot
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Def.Name
            End Get
        End Property

        Public ReadOnly Property HoleDiameter As Double
            Get
                Return Def.Num("hole")
            End Get
        End Property

        ''' <summary>The pads on nLayer (0: every layer of the span).</summary>
        Default Public ReadOnly Property Pads(nLayer As Integer, Optional bIncludeNegativePads As Boolean = False) As Pads
            Get
                Dim res As New Pads
                For l = Math.Min(StartLayer, EndLayer) To Math.Max(StartLayer, EndLayer)
                    If nLayer = 0 OrElse nLayer = l Then res.Add(New Pad(Me, l))
                Next
                Return res
            End Get
        End Property

        Public ReadOnly Property Holes As Holes
            Get
                Dim res As New Holes
                If HoleDiameter > 0 Then res.Add(New Hole(Me))
                Return res
            End Get
        End Property

        ''' <summary>The pad shape at the placement, in the file unit.</summary>
        Friend Function PadGeometry() As Geometry
            Dim shape = Def.Str("pad", "circle:0")
            Dim parts = shape.Split(":"c)
            Dim v = parts(1).Split(","c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray()
            If parts(0) = "circle" Then
                Return New Geometry(D, StandIn.Geo.CirclePoints(X, Y, v(0) / 2), 0, Nothing, Nothing, {X, Y, v(0) / 2})
            End If
            Return New Geometry(D, StandIn.Geo.RectPoints(X, Y, v(0), If(v.Length > 1, v(1), v(0)), Rot))
        End Function
    End Class
End Namespace
