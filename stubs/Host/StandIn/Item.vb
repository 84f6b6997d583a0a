' Part of the host stand-in's design model (see Design.vb): one object of the design, one line of
' the design file.
Namespace StandIn
    ''' <summary>One object of the design: kind, layer, net, point arrays, properties, selection.</summary>
    Partial Public Class Item
        Public Kind As String = ""
        Public Layer As Integer
        Public Net As String = ""
        Public Selected As Boolean
        ''' <summary>Points in the design file's unit: x, y, r (r is 0 for a plain vertex).</summary>
        Public Points As New List(Of Double())
        Public Cutouts As New List(Of List(Of Double()))
        ''' <summary>User properties (PutProperty/FindProperty), written as prop.NAME=VALUE.</summary>
        Public Props As New Dictionary(Of String, String)
        ''' <summary>Every other key=value of the line (name, x, y, padstack, width, ...).</summary>
        Public Attrs As New Dictionary(Of String, String)
        Public Owner As Design
        Friend Wrapper As Object

        Public Sub New()
        End Sub

        Public Sub New(kind As String)
            Me.Kind = kind
        End Sub

        Public Function Str(key As String, Optional def As String = "") As String
            Dim v As String = Nothing
            If Attrs.TryGetValue(key, v) Then Return v
            Return def
        End Function

        Public Function Num(key As String, Optional def As Double = 0) As Double
            Dim v As String = Nothing
            If Attrs.TryGetValue(key, v) AndAlso v <> "" Then Return Double.Parse(v, Globalization.CultureInfo.InvariantCulture)
            Return def
        End Function

        Public Sub SetAttr(key As String, value As Object)
            If TypeOf value Is Double OrElse TypeOf value Is Single Then
                Attrs(key) = CDbl(value).ToString("R", Globalization.CultureInfo.InvariantCulture)
            Else
                Attrs(key) = CStr(value)
            End If
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Str("name")
            End Get
        End Property

        ''' <summary>A copy of the mutable state, used by transactions to roll back.</summary>
        Public Function Clone() As Item
            Dim c As New Item(Kind)
            c.CopyFrom(Me)
            Return c
        End Function

        Public Sub CopyFrom(o As Item)
            Kind = o.Kind : Layer = o.Layer : Net = o.Net : Selected = o.Selected
            Points = o.Points.Select(Function(p) CType(p.Clone(), Double())).ToList()
            Cutouts = o.Cutouts.Select(Function(c) c.Select(Function(p) CType(p.Clone(), Double())).ToList()).ToList()
            Props = New Dictionary(Of String, String)(o.Props)
            Attrs = New Dictionary(Of String, String)(o.Attrs)
        End Sub

        ''' <summary>Bounding box in the file unit: minx, miny, maxx, maxy (points, cutouts and x/y).</summary>
        Public Overridable Function Bounds() As Double()
            Dim pts As IEnumerable(Of Double()) = Points
            If Points.Count = 0 AndAlso Attrs.ContainsKey("x") Then pts = {New Double() {Num("x"), Num("y"), 0}}
            If Not pts.Any() Then Return Nothing
            Return Geo.Bounds(pts)
        End Function
    End Class
End Namespace
