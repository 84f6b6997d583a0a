' Stands in for the mask engine's Masks collection (MASKENGINEAUTOMATIONCONTROLLERLib).
Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Masks
        Implements IEnumerable
        Friend ReadOnly Engine As MaskEngine
        Private ReadOnly list As New List(Of Mask)

        Public Sub New(engine As MaskEngine)
            Me.Engine = engine
        End Sub

        Public Function Add() As Mask
            Dim m As New Mask(Engine)
            list.Add(m)
            Return m
        End Function

        ''' <summary>Removes every mask.</summary>
        Public Sub Delete()
            list.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Mask
            Get
                Return list(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToList().GetEnumerator()
        End Function
    End Class
End Namespace
