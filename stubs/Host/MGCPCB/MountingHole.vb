' Stands in for the PCB host's MountingHole (MGCPCB): a "mountinghole" line (x, y, padstack, net).
Namespace MGCPCB
    <StandIn.Kind("mountinghole")>
    Partial Public Class MountingHole
        Inherits PadstackObject
        Implements IMGCPCBMountingHole

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Private ReadOnly Property IMH_Name() As String Implements IMGCPCBMountingHole.Name
            Get
                Return Name
            End Get
        End Property

        Private Property IMH_PositionX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBMountingHole.PositionX
            Get
                Return PositionX(eUnit)
            End Get
            Set(value As Double)
                PositionX(eUnit) = value
            End Set
        End Property

        Private Property IMH_PositionY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBMountingHole.PositionY
            Get
                Return PositionY(eUnit)
            End Get
            Set(value As Double)
                PositionY(eUnit) = value
            End Set
        End Property

        Private ReadOnly Property IMH_Holes() As Holes Implements IMGCPCBMountingHole.Holes
            Get
                Return Holes
            End Get
        End Property
    End Class
End Namespace
