' Stands in for the PCB host's Component (MGCPCB): a "component" line (refdes, layer 1 or the
' last layer, x, y, rot); its pins are the "pin" lines with comp=refdes.
Namespace MGCPCB
    <StandIn.Kind("component")>
    Partial Public Class Component
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property RefDes As String
            Get
                Return Data.Str("refdes")
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return RefDes
            End Get
        End Property

        Public ReadOnly Property Pins(Optional pinName As String = "*") As Pins
            Get
                Return New Pins(Design.WrapAll(Of Pin)({"pin"}, Function(i) i.Str("comp") = RefDes AndAlso (pinName = "*" OrElse i.Name = pinName)))
            End Get
        End Property

        Public Property PositionX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return Design.ToUser(Data.Num("x"), eUnit)
            End Get
            Set(value As Double)
                Data.SetAttr("x", Design.FromUser(value, eUnit))
            End Set
        End Property

        Public Property PositionY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return Design.ToUser(Data.Num("y"), eUnit)
            End Get
            Set(value As Double)
                Data.SetAttr("y", Design.FromUser(value, eUnit))
            End Set
        End Property
    End Class
End Namespace
