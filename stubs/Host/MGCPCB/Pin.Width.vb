' Stands in for the PCB host's Pin (MGCPCB), continued: Width, the width (x extent) of the pin's
' pad shape in the given unit.
Namespace MGCPCB
    Partial Public Class Pin
        Public ReadOnly Property Width(Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Dim e = Geometry.Extrema
                Return e.MaxX(eUnit) - e.MinX(eUnit)
            End Get
        End Property
    End Class
End Namespace
