' Stands in for the PCB host's Extrema (MGCPCB), continued: extrema(unit) reads MinX, as the code
' uses it.
Namespace MGCPCB
    Partial Public Class Extrema
        Default Public ReadOnly Property Item(eUnit As EPcbUnit) As Double
            Get
                Return MinX(eUnit)
            End Get
        End Property
    End Class
End Namespace
