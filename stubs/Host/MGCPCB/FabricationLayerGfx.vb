' Stands in for the PCB host's FabricationLayerGfx (MGCPCB): a "fabgfx" line (fab = the
' EPcbFabricationType number, side 1 or 512, width, filled, pts).
Namespace MGCPCB
    <StandIn.Kind("fabgfx")>
    Partial Public Class FabricationLayerGfx
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property Type As EPcbFabricationType
            Get
                Return CType(CInt(Data.Num("fab")), EPcbFabricationType)
            End Get
        End Property

        Public ReadOnly Property Side As EPcbSide
            Get
                Return CType(CInt(Data.Num("side", 1)), EPcbSide)
            End Get
        End Property
    End Class
End Namespace
