' The host stand-in's design model: the one "running" design that every MGCPCB.Application
' instance works on. Not a host type; the MGCPCB/, MaskEngine/, PadstackEditor/ classes read and
' change it.
'
' HOW THE MODEL WORKS (for whoever extends the stand-in)
' - A design is a list of StandIn.Item objects. An Item has a Kind ("via", "trace", ...), a Layer,
'   a Net name, Points (x, y, r in the file's unit), Cutouts, Props (user properties), Attrs
'   (every other key=value) and a Selected flag. New object kinds need no model code: write the
'   lines in the design file and add a wrapper class.
' - Wrapper classes (MGCPCB.Via, MGCPCB.Trace, ...) inherit MGCPCB.PcbObject, carry
'   <StandIn.Kind("via")> and have Sub New(item As StandIn.Item). Design.Wrap(item) makes (once)
'   the wrapper of an item; Design.WrapAll(Of T)(kind, filter) gives a collection.
' - Collections inherit MGCPCB.PcbCollection(Of T) (Count, 0-based Item(index or name), For Each,
'   Remove, Delete, Selected).
' - Lengths cross the API in the unit asked for (EPcbUnit; epcbUnitCurrent = doc.CurrentUnit):
'   Design.ToUser / FromUser / ToArray / FromArray convert to and from the file's unit.
' - Transactions: TransactionStart pushes a snapshot, TransactionEnd(False) restores it.
' - Classes are Partial; add members in new files named after the class (e.g. Document.Fab.vb).
'
' DESIGN FILE FORMAT (plain text, UTF-8, one object a line; blank lines and lines starting with #
' are skipped). A line is the kind, then TAB-separated key=value fields:
'   design<TAB>name=Sample<TAB>unit=mm<TAB>layers=4         (first line: file unit and layer count)
'   via<TAB>x=10<TAB>y=5<TAB>padstack=VIA_0.5_0.25<TAB>net=GND<TAB>start=1<TAB>end=4<TAB>prop.SHIELDS=True
'   trace<TAB>layer=1<TAB>net=SIG1<TAB>width=0.2<TAB>pts=0,0 10,0 10,5<TAB>sel=1
' Reserved keys: layer=N, net=NAME, sel=1 (selected), pts=x,y[,r] x,y[,r] ... (space-separated
' points, r 0 or left out for a plain vertex), cut=... (a cutout, repeatable), prop.NAME=VALUE
' (user property). Every other key lands in Attrs. Numbers use '.' as decimal point; all lengths
' are in the design line's unit (mils, inch, mm, um). Document.Save writes the same format back.

Namespace StandIn
    Partial Public Class Design
        Private Shared _current As Design

        ''' <summary>The running design. Loaded from the file PCB_DESIGN names when first asked for.</summary>
        Public Shared Property Current As Design
            Get
                If _current Is Nothing Then
                    Dim p As String = Environment.GetEnvironmentVariable("PCB_DESIGN")
                    If String.IsNullOrEmpty(p) Then Throw New Runtime.InteropServices.COMException("Operation unavailable (no PCB design is open).", &H800401E3)
                    _current = Load(p)
                End If
                Return _current
            End Get
            Set(value As Design)
                _current = value
            End Set
        End Property

        ''' <summary>True when PCB_DESIGN names a design (DESIGN.md): without it attaching fails, while
        ''' objects already got from a loaded design keep working on it.</summary>
        Public Shared ReadOnly Property IsRunning As Boolean
            Get
                Return Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("PCB_DESIGN"))
            End Get
        End Property

        Public FilePath As String
        Public ReadOnly Items As New List(Of Item)
        Public Header As Item
        Public CurrentUnit As Integer
        Private ReadOnly snapshots As New Stack(Of List(Of KeyValuePair(Of Item, Item)))
        Private ReadOnly drcModes As New Stack(Of Integer)

        Public ReadOnly Property Unit As Integer
            Get
                Return UnitFromName(Header.Str("unit", "mm"))
            End Get
        End Property

        Public ReadOnly Property LayerCount As Integer
            Get
                Return CInt(Header.Num("layers", 2))
            End Get
        End Property

        ''' <summary>DRC mode of the innermost open transaction (0 none / no transaction).</summary>
        Public ReadOnly Property DrcMode As Integer
            Get
                Return If(drcModes.Count > 0, drcModes.Peek(), 0)
            End Get
        End Property

        Public Shared Function Load(path As String) As Design
            Dim d As New Design
            d.FilePath = IO.Path.GetFullPath(path)
            For Each line In File.ReadAllLines(d.FilePath)
                If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") Then Continue For
                d.Add(ParseLine(line))
            Next
            d.Header = d.Items.FirstOrDefault(Function(i) i.Kind = "design")
            If d.Header Is Nothing Then
                d.Header = New Item("design")
                d.Items.Insert(0, d.Header)
                d.Header.Owner = d
            End If
            d.CurrentUnit = d.Unit
            Return d
        End Function

        Public Shared Function ParseLine(line As String) As Item
            Dim f = line.Split(ControlChars.Tab)
            Dim it As New Item(f(0).Trim())
            For k = 1 To f.Length - 1
                Dim eq = f(k).IndexOf("="c)
                If eq < 0 Then Continue For
                Dim key = f(k).Substring(0, eq).Trim(), v = f(k).Substring(eq + 1)
                Select Case key
                    Case "layer" : it.Layer = CInt(v)
                    Case "net" : it.Net = v
                    Case "sel" : it.Selected = (v = "1")
                    Case "pts" : it.Points = ParsePoints(v)
                    Case "cut" : it.Cutouts.Add(ParsePoints(v))
                    Case Else
                        If key.StartsWith("prop.") Then it.Props(key.Substring(5)) = v Else it.Attrs(key) = v
                End Select
            Next
            Return it
        End Function

        Public Shared Function ParsePoints(v As String) As List(Of Double())
            Dim res As New List(Of Double())
            For Each p In v.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim c = p.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToList()
                res.Add({c(0), c(1), If(c.Count > 2, c(2), 0)})
            Next
            Return res
        End Function

        Public Shared Function FormatLine(it As Item) As String
            Dim sb As New StringBuilder(it.Kind)
            For Each kv In it.Attrs
                sb.Append(ControlChars.Tab).Append(kv.Key).Append("=").Append(kv.Value)
            Next
            If it.Layer <> 0 Then sb.Append(ControlChars.Tab).Append("layer=").Append(it.Layer)
            If it.Net <> "" Then sb.Append(ControlChars.Tab).Append("net=").Append(it.Net)
            If it.Points.Count > 0 Then sb.Append(ControlChars.Tab).Append("pts=").Append(FormatPoints(it.Points))
            For Each c In it.Cutouts
                sb.Append(ControlChars.Tab).Append("cut=").Append(FormatPoints(c))
            Next
            For Each kv In it.Props
                sb.Append(ControlChars.Tab).Append("prop.").Append(kv.Key).Append("=").Append(kv.Value)
            Next
            If it.Selected Then sb.Append(ControlChars.Tab).Append("sel=1")
            Return sb.ToString()
        End Function

        Private Shared Function FormatPoints(pts As List(Of Double())) As String
            Return String.Join(" ", pts.Select(Function(p) N(p(0)) & "," & N(p(1)) & If(p(2) <> 0, "," & N(p(2)), "")))
        End Function

        Private Shared Function N(v As Double) As String
            Return Math.Round(v, 9).ToString("R", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Writes the whole design back to its file (or to path) in the same format.</summary>
        Public Sub Save(Optional path As String = Nothing)
            File.WriteAllLines(If(path, FilePath), Items.Select(AddressOf FormatLine))
        End Sub

        Public Function Add(it As Item) As Item
            it.Owner = Me
            Items.Add(it)
            Return it
        End Function

        Public Sub Remove(it As Item)
            Items.Remove(it)
        End Sub

        Public Function Contains(it As Item) As Boolean
            Return Items.Contains(it)
        End Function

        Public Function OfKind(ParamArray kinds As String()) As IEnumerable(Of Item)
            Return Items.Where(Function(i) kinds.Contains(i.Kind)).ToList()
        End Function

        Public Function Find(kind As String, name As String) As Item
            Return Items.FirstOrDefault(Function(i) i.Kind = kind AndAlso i.Name = name)
        End Function

        ' ---- transactions ----
        Public Sub BeginTransaction(drcMode As Integer)
            snapshots.Push(Items.Select(Function(i) New KeyValuePair(Of Item, Item)(i, i.Clone())).ToList())
            drcModes.Push(drcMode)
        End Sub

        Public Sub EndTransaction(commit As Boolean)
            If snapshots.Count = 0 Then Return
            Dim snap = snapshots.Pop()
            drcModes.Pop()
            If commit Then
                If snapshots.Count = 0 Then PushUndo(snap)
                Return
            End If
            Items.Clear()
            For Each kv In snap
                kv.Key.CopyFrom(kv.Value)
                Items.Add(kv.Key)
            Next
        End Sub

        ' ---- units ----
        Public Function Resolve(eUnit As Integer) As Integer
            Return If(eUnit = 0, CurrentUnit, eUnit)
        End Function

        ''' <summary>A length in the file unit given back in eUnit (0 = current unit).</summary>
        Public Function ToUser(v As Double, Optional eUnit As Integer = 0) As Double
            Return Convert(v, Unit, Resolve(eUnit))
        End Function

        ''' <summary>A length given in eUnit (0 = current unit) taken into the file unit.</summary>
        Public Function FromUser(v As Double, Optional eUnit As Integer = 0) As Double
            Return Convert(v, Resolve(eUnit), Unit)
        End Function

        ''' <summary>Points as the host gives them: Object(2, n-1), rows x, y, r.</summary>
        Public Function ToArray(pts As List(Of Double()), Optional eUnit As Integer = 0) As Object(,)
            Dim a(2, Math.Max(pts.Count, 1) - 1) As Object
            For i = 0 To pts.Count - 1
                a(0, i) = ToUser(pts(i)(0), eUnit) : a(1, i) = ToUser(pts(i)(1), eUnit) : a(2, i) = ToUser(pts(i)(2), eUnit)
            Next
            If pts.Count = 0 Then a(0, 0) = 0.0 : a(1, 0) = 0.0 : a(2, 0) = 0.0
            Return a
        End Function

        ''' <summary>A host points array (2 or 3 rows by n columns) taken into file-unit points.</summary>
        Public Function FromArray(arr As Object, Optional count As Integer = -1, Optional eUnit As Integer = 0) As List(Of Double())
            Dim a = CType(arr, Array)
            Dim rows = a.GetUpperBound(0) + 1, n = a.GetUpperBound(1) + 1
            If count >= 0 AndAlso count < n Then n = count
            Dim res As New List(Of Double())
            For i = 0 To n - 1
                Dim r As Double = If(rows > 2, CDbl(If(a.GetValue(2, i), 0.0)), 0.0)
                res.Add({FromUser(CDbl(a.GetValue(0, i)), eUnit), FromUser(CDbl(a.GetValue(1, i)), eUnit), FromUser(r, eUnit)})
            Next
            Return res
        End Function

        ' ---- wrappers ----
        Private Shared kindTypes As Dictionary(Of String, Type)

        ''' <summary>The stand-in object (MGCPCB.Via, ...) of an item, made once; Nothing for unknown kinds.</summary>
        Public Shared Function Wrap(it As Item) As Object
            If it Is Nothing Then Return Nothing
            If it.Wrapper IsNot Nothing Then Return it.Wrapper
            If kindTypes Is Nothing Then
                Dim m As New Dictionary(Of String, Type)
                For Each t In GetType(Design).Assembly.GetTypes()
                    For Each k As KindAttribute In t.GetCustomAttributes(GetType(KindAttribute), False)
                        m(k.Kind) = t
                    Next
                Next
                kindTypes = m
            End If
            Dim tp As Type = Nothing
            If Not kindTypes.TryGetValue(it.Kind, tp) Then Return Nothing
            it.Wrapper = Activator.CreateInstance(tp, it)
            Return it.Wrapper
        End Function

        Public Function WrapAll(Of T)(kinds As String(), Optional filter As Func(Of Item, Boolean) = Nothing) As List(Of T)
            Return OfKind(kinds).Where(Function(i) filter Is Nothing OrElse filter(i)).Select(Function(i) CType(Wrap(i), T)).ToList()
        End Function

        ''' <summary>Selection filter of the collection calls (EPcbSelectionType: 0 all, 1 selected, 2 unselected).</summary>
        Public Shared Function SelMatch(it As Item, sel As Integer) As Boolean
            Return sel = 0 OrElse (sel = 1 AndAlso it.Selected) OrElse (sel = 2 AndAlso Not it.Selected)
        End Function
    End Class
End Namespace
