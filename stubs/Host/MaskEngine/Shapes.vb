' Stands in for the mask engine's Shapes collection (MASKENGINEAUTOMATIONCONTROLLERLib): adds
' polygons, paths with a width, other masks' or shapes' outlines to a mask.

Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Shapes
        Implements IEnumerable
        Friend ReadOnly Owner As Mask
        Friend ReadOnly List As New List(Of Shape)

        Public Sub New(owner As Mask)
            Me.Owner = owner
        End Sub

        Private Function ToPath(count As Integer, pts As Object, eUnit As EMaskEngineUnit) As Path64
            Dim a = CType(pts, Array)
            Dim n = a.GetUpperBound(1) + 1
            If count > 0 AndAlso count < n Then n = count
            Dim s = Owner.Engine.Scale(eUnit)
            Dim p As New Path64()
            For i = 0 To n - 1
                If i > 0 AndAlso i < n - 1 AndAlso a.GetUpperBound(0) >= 2 AndAlso CDbl(a.GetValue(2, i)) <> 0 Then
                    AddArc(p, a, i, s)
                    Continue For
                End If
                Dim pt As New Point64(CLng(CDbl(a.GetValue(0, i)) * s), CLng(CDbl(a.GetValue(1, i)) * s))
                If p.Count = 0 OrElse p(p.Count - 1).X <> pt.X OrElse p(p.Count - 1).Y <> pt.Y Then p.Add(pt)
            Next
            Return p
        End Function

        Public Function AddByPointsArray(count As Integer, pts As Object, Optional filled As Boolean = True, Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Shape
            Dim p = ToPath(count, pts, eUnit)
            If p.Count > 1 AndAlso p(0).X = p(p.Count - 1).X AndAlso p(0).Y = p(p.Count - 1).Y Then p.RemoveAt(p.Count - 1)
            If Not Clipper.IsPositive(p) Then p.Reverse()
            Dim shp As New Shape(Owner, p)
            List.Add(shp)
            Return shp
        End Function

        ''' <summary>The outline of a path drawn with a width (round ends).</summary>
        Public Sub AddByPath(count As Integer, pts As Object, width As Double, Optional roundEnds As Boolean = True, Optional type As EMaskEngineOversizeType = EMaskEngineOversizeType.emeOversizeTypeRound, Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent)
            Dim p = ToPath(count, pts, eUnit)
            Dim ends = If(roundEnds, EndType.Round, EndType.Square)
            Dim jt = If(type = EMaskEngineOversizeType.emeOversizeTypeRound, JoinType.Round, JoinType.Miter)
            If p.Count = 1 Then p.Add(p(0))
            For Each res In Clipper.InflatePaths(New Paths64({p}), width / 2 * Owner.Engine.Scale(eUnit), jt, ends, 2, 1000)
                List.Add(New Shape(Owner, res))
            Next
        End Sub

        Public Sub AddByMask(mask As Mask, Optional b As Boolean = True)
            For Each s In mask.Shapes.List
                List.Add(New Shape(Owner, New Path64(s.Path)))
            Next
        End Sub

        Public Sub AddByShape(shp As Shape, Optional b As Boolean = True)
            List.Add(New Shape(Owner, New Path64(shp.Path)))
        End Sub

        ''' <summary>Removes every shape.</summary>
        Public Sub Delete()
            List.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Shape
            Get
                Return List(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class
End Namespace
