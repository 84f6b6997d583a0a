' Stands in for the mask engine's Mask (MASKENGINEAUTOMATIONCONTROLLERLib): a set of polygon shapes
' with boolean operations, oversize and point tests done by Clipper2.

Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Mask
        Friend ReadOnly Engine As MaskEngine
        Public ReadOnly Property Shapes As Shapes

        Public Sub New(engine As MaskEngine)
            Me.Engine = engine
            Shapes = New Shapes(Me)
        End Sub

        Friend Function Paths() As Paths64
            Return New Paths64(Shapes.List.Select(Function(s) s.Path))
        End Function

        Friend Sub SetPaths(p As Paths64)
            Shapes.List.Clear()
            For Each path In p
                Shapes.List.Add(New Shape(Me, path))
            Next
        End Sub

        Public Sub Clear()
            Shapes.List.Clear()
        End Sub

        ''' <summary>This mask becomes this OP other (OR with itself merges its shapes).</summary>
        Public Sub BooleanOp(op As EMaskEngineBooleanOp, other As Mask)
            Dim clip = If(other Is Nothing OrElse other Is Me, New Paths64(), other.Paths())
            Dim ct As ClipType
            Select Case op
                Case EMaskEngineBooleanOp.emeBooleanOpAND : ct = ClipType.Intersection
                    If other Is Me Then clip = Paths()
                Case EMaskEngineBooleanOp.emeBooleanOpSubtract : ct = ClipType.Difference
                Case EMaskEngineBooleanOp.emeBooleanOpXOR : ct = ClipType.Xor
                Case Else : ct = ClipType.Union
            End Select
            SetPaths(Clipper.BooleanOp(ct, Paths(), clip, FillRule.NonZero))
        End Sub

        ''' <summary>Grows (or, negative, shrinks) every shape by amount.</summary>
        Public Sub Oversize(amount As Double, Optional type As EMaskEngineOversizeType = EMaskEngineOversizeType.emeOversizeTypeRound, Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent)
            Dim merged = Clipper.Union(Paths(), FillRule.NonZero)
            Dim jt = If(type = EMaskEngineOversizeType.emeOversizeTypeRound, JoinType.Round, If(type = EMaskEngineOversizeType.emeOversizeTypeSquare, JoinType.Square, JoinType.Miter))
            SetPaths(Clipper.InflatePaths(merged, amount * Engine.Scale(eUnit), jt, EndType.Polygon, 2, 1000))
        End Sub

        Public Function ContainsPoint(x As Double, y As Double, Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Boolean
            Dim s = Engine.Scale(eUnit)
            Dim pt As New Point64(CLng(x * s), CLng(y * s))
            Dim n = 0
            For Each p In Paths()
                If Clipper.PointInPolygon(pt, p) <> PointInPolygonResult.IsOutside Then n += If(Clipper.IsPositive(p), 1, -1)
            Next
            Return n > 0
        End Function
    End Class
End Namespace
