' Stands in for the mask engine's Shape (MASKENGINEAUTOMATIONCONTROLLERLib): one polygon of a mask.

Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Shape
        Friend ReadOnly Owner As Mask
        Friend ReadOnly Path As Path64

        Public Sub New(owner As Mask, path As Path64)
            Me.Owner = owner
            Me.Path = path
        End Sub

        ''' <summary>The closed outline (first point repeated at the end), rows x, y, 0.</summary>
        Public ReadOnly Property PointsArray(Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Object
            Get
                Dim s = Owner.Engine.Scale(eUnit)
                Dim n = Path.Count
                Dim a(2, n) As Object
                For i = 0 To n
                    Dim p = Path(i Mod n)
                    a(0, i) = p.X / s : a(1, i) = p.Y / s : a(2, i) = 0.0
                Next
                Return a
            End Get
        End Property

        Default Public ReadOnly Property Item(eUnit As EMaskEngineUnit) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property

        Public ReadOnly Property Area(Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Double
            Get
                Dim s = Owner.Engine.Scale(eUnit)
                Return Math.Abs(Clipper.Area(Path)) / (s * s)
            End Get
        End Property
    End Class
End Namespace
