' Stands in for the PCB host's Via (MGCPCB): a "via" line (x, y, padstack, start, end, net,
' user properties).
Namespace MGCPCB
    <StandIn.Kind("via")>
    Partial Public Class Via
        Inherits PadstackObject
        Implements IMGCPCBVia

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property StartLayer() As Integer Implements IMGCPCBVia.StartLayer
            Get
                Return SpanStart
            End Get
        End Property

        Public ReadOnly Property EndLayer() As Integer Implements IMGCPCBVia.EndLayer
            Get
                Return SpanEnd
            End Get
        End Property

        Private ReadOnly Property IVia_Name() As String Implements IMGCPCBVia.Name
            Get
                Return Name
            End Get
        End Property

        Private Property IVia_PositionX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBVia.PositionX
            Get
                Return PositionX(eUnit)
            End Get
            Set(value As Double)
                PositionX(eUnit) = value
            End Set
        End Property

        Private Property IVia_PositionY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBVia.PositionY
            Get
                Return PositionY(eUnit)
            End Get
            Set(value As Double)
                PositionY(eUnit) = value
            End Set
        End Property

        Private Property IVia_Net() As Net Implements IMGCPCBVia.Net
            Get
                Return Net
            End Get
            Set(value As Net)
                Net = value
            End Set
        End Property

        Private ReadOnly Property IVia_Pads(Optional ByVal nLayer As Integer = 0, Optional ByVal bIncludeNegativePads As Boolean = False) As Pads Implements IMGCPCBVia.Pads
            Get
                Return Pads(nLayer, bIncludeNegativePads)
            End Get
        End Property
    End Class
End Namespace
