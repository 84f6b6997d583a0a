' Stands in for the PCB host's FabricationLayerGfx (MGCPCB): a "fabgfx" line (fab = the
' EPcbFabricationType number, side 1 or 512, width, filled, pts) and the kind of its outline.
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

        ''' <summary>The kind of outline its geometry is: "Circle", "Polygon" (closed) or "Line".</summary>
        Public Function DisplayStringType() As String
            Dim g = Geometry
            If g.IsCircle() Then Return "Circle"
            Return If(g.IsClosed(), "Polygon", "Line")
        End Function
    End Class
End Namespace
