' Stands in for the PCB host's Pin (MGCPCB): a "pin" line (comp refdes, name, x, y, rot,
' padstack, net). An SMD pin (padstack hole 0) lies on its component's layer only.
Namespace MGCPCB
    <StandIn.Kind("pin")>
    Partial Public Class Pin
        Inherits PadstackObject
        Implements IMGCPCBPin

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property IsSMD As Boolean
            Get
                Return PadstackDef().Num("hole") = 0
            End Get
        End Property

        Private ReadOnly Property CompLayer As Integer
            Get
                Dim c = Component
                Return If(c Is Nothing OrElse c.Layer = 0, 1, c.Layer)
            End Get
        End Property

        Public Overrides ReadOnly Property Layer As Integer
            Get
                Return CompLayer
            End Get
        End Property

        Protected Overrides ReadOnly Property SpanStart As Integer
            Get
                Return If(IsSMD, CompLayer, 1)
            End Get
        End Property

        Protected Overrides ReadOnly Property SpanEnd As Integer
            Get
                Return If(IsSMD, CompLayer, Design.LayerCount)
            End Get
        End Property

        Public ReadOnly Property Orientation(Optional eUnit As EPcbAngleUnit = EPcbAngleUnit.epcbAngleUnitDegrees) As Double
            Get
                Dim deg = Data.Num("rot")
                Return If(eUnit = EPcbAngleUnit.epcbAngleUnitRadians, deg * Math.PI / 180, deg)
            End Get
        End Property

        Private ReadOnly Property IPin_Name() As String Implements IMGCPCBPin.Name
            Get
                Return Name
            End Get
        End Property

        Private Property IPin_PositionX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBPin.PositionX
            Get
                Return PositionX(eUnit)
            End Get
            Set(value As Double)
                PositionX(eUnit) = value
            End Set
        End Property

        Private Property IPin_PositionY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBPin.PositionY
            Get
                Return PositionY(eUnit)
            End Get
            Set(value As Double)
                PositionY(eUnit) = value
            End Set
        End Property

        Private Property IPin_Net() As Net Implements IMGCPCBPin.Net
            Get
                Return Net
            End Get
            Set(value As Net)
                Net = value
            End Set
        End Property

        Private ReadOnly Property IPin_Component() As Component Implements IMGCPCBPin.Component
            Get
                Return Component
            End Get
        End Property

        Private ReadOnly Property IPin_Pads(Optional ByVal nLayer As Integer = 0, Optional ByVal bIncludeNegativePads As Boolean = False) As Pads Implements IMGCPCBPin.Pads
            Get
                Return Pads(nLayer, bIncludeNegativePads)
            End Get
        End Property
    End Class
End Namespace
