' Stands in for the padstack editor's Padstacks collection (PadstackEditorLib).
Namespace PadstackEditorLib
    Partial Public Class Padstacks
        Implements IEnumerable
        Private ReadOnly list As New List(Of Padstack)

        Public Sub Add(p As Padstack)
            list.Add(p)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Padstack
            Get
                Return list(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class
End Namespace
