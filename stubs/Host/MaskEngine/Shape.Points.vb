' Stands in for the mask engine's Shape (MASKENGINEAUTOMATIONCONTROLLERLib), continued: the point
' array under the other names the code reads it by (Points, XY, Polygons) and Solid (False for a
' hole of the mask, whose outline runs the other way round).

Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Shape
        Public ReadOnly Property Points(Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property

        Public ReadOnly Property XY(Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property

        Public ReadOnly Property Polygons(Optional eUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitCurrent) As Object
            Get
                Return PointsArray(eUnit)
            End Get
        End Property

        Public ReadOnly Property Solid As Boolean
            Get
                Return Clipper.IsPositive(Path)
            End Get
        End Property
    End Class
End Namespace
