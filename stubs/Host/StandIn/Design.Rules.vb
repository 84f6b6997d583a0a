' Part of the host stand-in's design model (see Design.vb): clearance rules, DRC of placed vias
' and the undo of committed transactions.
Namespace StandIn
    Partial Public Class Design
        Private ReadOnly undoStack As New Stack(Of List(Of KeyValuePair(Of Item, Item)))

        ''' <summary>Clearance class of a stand-in object: via, trace, pad, plane or *.</summary>
        Public Shared Function ClearanceClass(o As Object) As String
            If TypeOf o Is MGCPCB.Via Then Return "via"
            If TypeOf o Is MGCPCB.Trace Then Return "trace"
            If TypeOf o Is MGCPCB.PadstackObject OrElse TypeOf o Is MGCPCB.Pad Then Return "pad"
            If TypeOf o Is MGCPCB.ConductiveArea Then Return "plane"
            Return "*"
        End Function

        ''' <summary>The clearance (file unit) between two classes: the first matching "clearance" line.</summary>
        Public Function ClearanceValue(a As String, b As String) As Double
            Dim rules = OfKind("clearance")
            For Each pair In {({a, b}), ({b, a}), ({a, "*"}), ({"*", a}), ({b, "*"}), ({"*", b}), ({"*", "*"})}
                Dim r = rules.FirstOrDefault(Function(i) i.Str("a", "*") = pair(0) AndAlso i.Str("b", "*") = pair(1))
                If r IsNot Nothing Then Return r.Num("value")
            Next
            Return 0
        End Function

        ''' <summary>DRC of a via pad (radius r, file unit) at x, y on layers lo..hi against other nets' vias, traces and pads.</summary>
        Public Function ViaFits(x As Double, y As Double, r As Double, net As String, lo As Integer, hi As Integer) As Boolean
            For Each it In Items
                If it.Net = net AndAlso net <> "" Then Continue For
                Select Case it.Kind
                    Case "via"
                        Dim ps = Find("padstack", it.Str("padstack"))
                        Dim r2 = Pad(ps) / 2
                        If Math.Sqrt((it.Num("x") - x) ^ 2 + (it.Num("y") - y) ^ 2) < r + r2 + ClearanceValue("via", "via") Then Return False
                    Case "trace"
                        If it.Layer < lo OrElse it.Layer > hi Then Continue For
                        If Geo.PathDistance(it.Points, x, y, False) < r + it.Num("width") / 2 + ClearanceValue("via", "trace") Then Return False
                    Case "pin"
                        Dim p = CType(Wrap(it), MGCPCB.Pin)
                        If Not Overlaps(p, lo, hi) Then Continue For
                        If Geo.PathDistance(p.Geometry.Pts, x, y, True) < r + ClearanceValue("via", "pad") Then Return False
                End Select
            Next
            Return True
        End Function

        Private Function Overlaps(p As MGCPCB.Pin, lo As Integer, hi As Integer) As Boolean
            If Not p.IsSMD Then Return True
            Return p.Layer >= lo AndAlso p.Layer <= hi
        End Function

        ''' <summary>Pad size of a padstack line (circle diameter or the larger rectangle side).</summary>
        Public Shared Function Pad(ps As Item) As Double
            If ps Is Nothing Then Return 0
            Dim v = ps.Str("pad", "circle:0").Split(":"c)(1).Split(","c)
            Return v.Max(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture))
        End Function

        Private Sub PushUndo(snap As List(Of KeyValuePair(Of Item, Item)))
            undoStack.Push(snap)
        End Sub

        ''' <summary>Undoes the last committed outermost transaction.</summary>
        Public Sub Undo()
            If undoStack.Count = 0 Then Return
            Dim snap = undoStack.Pop()
            Items.Clear()
            For Each kv In snap
                kv.Key.CopyFrom(kv.Value)
                Items.Add(kv.Key)
            Next
        End Sub
    End Class
End Namespace
