' Stands in for the PCB host's Hole (MGCPCB), continued: hole(unit) reads the drill size, as the
' code uses it.
Namespace MGCPCB
    Partial Public Class Hole
        Default Public ReadOnly Property Item(eUnit As EPcbUnit) As Double
            Get
                Return DrillSize(eUnit)
            End Get
        End Property
    End Class
End Namespace
