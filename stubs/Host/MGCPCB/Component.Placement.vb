' Stands in for the PCB host's Component (MGCPCB), continued: orientation ("rot" in degrees),
' side (layer 1 top, else bottom) and placement outlines ("placementoutline" lines with
' comp=refdes, layer, pts).
Namespace MGCPCB
    Partial Public Class Component
        Public ReadOnly Property Orientation(Optional eUnit As EPcbAngleUnit = EPcbAngleUnit.epcbAngleUnitDegrees) As Double
            Get
                Dim deg = Data.Num("rot")
                Return If(eUnit = EPcbAngleUnit.epcbAngleUnitRadians, deg * Math.PI / 180, deg)
            End Get
        End Property

        Public ReadOnly Property Side As EPcbSide
            Get
                Return If(Layer = Design.LayerCount AndAlso Layer <> 1, EPcbSide.epcbSideBottom, EPcbSide.epcbSideTop)
            End Get
        End Property

        Public ReadOnly Property PlacementOutlines As PlacementOutlines
            Get
                Return New PlacementOutlines(Design.WrapAll(Of PlacementOutline)({"placementoutline"}, Function(i) i.Str("comp") = RefDes))
            End Get
        End Property
    End Class
End Namespace
