' Stands in for the PCB host's Hole (MGCPCB): the drill hole of a padstack.
Namespace MGCPCB
    Partial Public Class Hole
        Implements IMGCPCBHole
        Public ReadOnly Padstack As Padstack

        Public Sub New(ps As Padstack)
            Padstack = ps
        End Sub

        Public ReadOnly Property Name() As String Implements IMGCPCBHole.Name
            Get
                Return Padstack.Name
            End Get
        End Property

        Public ReadOnly Property Diameter(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return Padstack.D.ToUser(Padstack.HoleDiameter, eUnit)
            End Get
        End Property

        Public ReadOnly Property DrillSize(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBHole.DrillSize
            Get
                Return Diameter(eUnit)
            End Get
        End Property

        Public ReadOnly Property Geometries() As Geometries Implements IMGCPCBHole.Geometries
            Get
                Dim r = Padstack.HoleDiameter / 2
                Return New Geometries({New Geometry(Padstack.D, StandIn.Geo.CirclePoints(Padstack.X, Padstack.Y, r), 0, Nothing, Nothing, {Padstack.X, Padstack.Y, r})})
            End Get
        End Property
    End Class
End Namespace
