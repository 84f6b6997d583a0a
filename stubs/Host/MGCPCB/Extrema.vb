' Stands in for the PCB host's Extrema (MGCPCB): the bounding box of an object.
Namespace MGCPCB
    Partial Public Class Extrema
        Friend ReadOnly D As StandIn.Design
        ''' <summary>minx, miny, maxx, maxy in the file unit.</summary>
        Friend ReadOnly Box As Double()

        Public Sub New(d As StandIn.Design, minx As Double, miny As Double, maxx As Double, maxy As Double)
            Me.D = d
            Box = {minx, miny, maxx, maxy}
        End Sub

        Public ReadOnly Property MinX(Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return D.ToUser(Box(0), eUnit)
            End Get
        End Property
        Public ReadOnly Property MinY(Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return D.ToUser(Box(1), eUnit)
            End Get
        End Property
        Public ReadOnly Property MaxX(Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return D.ToUser(Box(2), eUnit)
            End Get
        End Property
        Public ReadOnly Property MaxY(Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return D.ToUser(Box(3), eUnit)
            End Get
        End Property
    End Class
End Namespace
