' Stands in for the PCB host's PadstackObject (MGCPCB): what vias, pins and mounting holes share
' (position, padstack, pads, holes). Attrs: x, y, rot, padstack, comp (refdes).
Namespace MGCPCB
    Partial Public Class PadstackObject
        Inherits PcbObject
        Implements IMGCPCBPadstackObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public Overrides ReadOnly Property Name() As String Implements IMGCPCBPadstackObject.Name
            Get
                Return Data.Name
            End Get
        End Property

        Public Overridable ReadOnly Property Type As EPcbPadstackObjectType
            Get
                Select Case Data.Kind
                    Case "via" : Return EPcbPadstackObjectType.epcbPadstackObjectVia
                    Case "mountinghole" : Return EPcbPadstackObjectType.epcbPadstackObjectMountingHole
                    Case Else : Return EPcbPadstackObjectType.epcbPadstackObjectPin
                End Select
            End Get
        End Property

        Public Property PositionX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBPadstackObject.PositionX
            Get
                Return Design.ToUser(Data.Num("x"), eUnit)
            End Get
            Set(value As Double)
                Data.SetAttr("x", Design.FromUser(value, eUnit))
            End Set
        End Property

        Public Property PositionY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double Implements IMGCPCBPadstackObject.PositionY
            Get
                Return Design.ToUser(Data.Num("y"), eUnit)
            End Get
            Set(value As Double)
                Data.SetAttr("y", Design.FromUser(value, eUnit))
            End Set
        End Property

        ''' <summary>obj(unit) reads PositionX, as the code uses it.</summary>
        Default Public ReadOnly Property Item(eUnit As EPcbUnit) As Double
            Get
                Return PositionX(eUnit)
            End Get
        End Property

        Public ReadOnly Property Component() As Component Implements IMGCPCBPadstackObject.Component
            Get
                Dim r = Data.Str("comp")
                If r = "" Then Return Nothing
                Return CType(StandIn.Design.Wrap(Design.Items.FirstOrDefault(Function(i) i.Kind = "component" AndAlso i.Str("refdes") = r)), Component)
            End Get
        End Property

        Protected Overridable ReadOnly Property SpanStart As Integer
            Get
                Return CInt(Data.Num("start", 1))
            End Get
        End Property

        Protected Overridable ReadOnly Property SpanEnd As Integer
            Get
                Return CInt(Data.Num("end", Design.LayerCount))
            End Get
        End Property

        Protected Function PadstackDef() As StandIn.Item
            Return Design.Find("padstack", Data.Str("padstack"))
        End Function

        ''' <summary>The padstack placed at the object's position.</summary>
        Public ReadOnly Property CurrentPadstack As Padstack
            Get
                Return New Padstack(PadstackDef(), SpanStart, SpanEnd, Data.Num("x"), Data.Num("y"), Data.Num("rot"))
            End Get
        End Property

        ''' <summary>The library padstack, at the origin.</summary>
        Public ReadOnly Property OriginalPadstack As Padstack
            Get
                Return New Padstack(PadstackDef(), SpanStart, SpanEnd)
            End Get
        End Property

        Public ReadOnly Property Pads(Optional ByVal nLayer As Integer = 0, Optional ByVal bIncludeNegativePads As Boolean = False) As Pads
            Get
                Return CurrentPadstack.Pads(nLayer, bIncludeNegativePads)
            End Get
        End Property

        Public ReadOnly Property Holes As Holes
            Get
                Return CurrentPadstack.Holes
            End Get
        End Property

        Public Overrides ReadOnly Property Geometry As Geometry
            Get
                Return CurrentPadstack.PadGeometry()
            End Get
        End Property
    End Class
End Namespace
