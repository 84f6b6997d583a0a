' Stands in for the PCB host's collections (MGCPCB.Vias, Traces, ...): Count, 0-based Item by
' index or by name, For Each, Remove, Delete and Selected over a list of stand-in objects.
Namespace MGCPCB
    Partial Public Class PcbCollection(Of T)
        Implements IEnumerable

        Protected ReadOnly list As New List(Of T)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            If items IsNot Nothing Then
                For Each o In items
                    list.Add(CType(o, T))
                Next
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>By 0-based position, or by name (Name property) when given a string.</summary>
        Default Public ReadOnly Property Item(index As Object) As T
            Get
                If TypeOf index Is String AndAlso Not IsNumeric(index) Then
                    Return list.FirstOrDefault(Function(o) CStr(CallByName(o, "Name", CallType.Get)) = CStr(index))
                End If
                Dim i = CInt(index)
                If i < 0 OrElse i >= list.Count Then Return Nothing
                Return list(i)
            End Get
        End Property

        ''' <summary>Takes the entry out of this collection only (the design keeps it).</summary>
        Public Sub Remove(index As Object)
            Dim o = Item(index)
            If o IsNot Nothing Then list.Remove(o)
        End Sub

        Public Sub Add(o As T)
            list.Add(o)
        End Sub

        ''' <summary>Deletes every entry from the design.</summary>
        Public Sub Delete()
            For Each o In list.ToList()
                CallByName(o, "Delete", CallType.Method)
            Next
            list.Clear()
        End Sub

        Public WriteOnly Property Selected As Boolean
            Set(value As Boolean)
                For Each o In list
                    Dim p = TryCast(o, PcbObject)
                    If p IsNot Nothing Then p.Selected = value
                Next
            End Set
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToList().GetEnumerator()
        End Function
    End Class
End Namespace
