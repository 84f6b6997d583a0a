' Stands in for the PCB host's text format (MGCPCB, FabricationLayerText.Format): height, pen
' width, orientation, font, mirroring, justification, aspect ratio and bold of a "fabtext" line
' (attrs height, width, orient (degrees), font, mirror, hjust, vjust, aspect, bold).
Namespace MGCPCB
    Partial Public Class TextFormat
        Friend ReadOnly Data As StandIn.Item

        Public Sub New(item As StandIn.Item)
            Data = item
        End Sub

        Private ReadOnly Property D As StandIn.Design
            Get
                Return If(Data.Owner, StandIn.Design.Current)
            End Get
        End Property

        Public Property Height(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return D.ToUser(Data.Num("height"), eUnit)
            End Get
            Set(value As Double)
                Data.SetAttr("height", D.FromUser(value, eUnit))
            End Set
        End Property

        ''' <summary>The pen (stroke) width.</summary>
        Public Property Width(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return D.ToUser(Data.Num("width"), eUnit)
            End Get
            Set(value As Double)
                Data.SetAttr("width", D.FromUser(value, eUnit))
            End Set
        End Property

        Public Property Orientation(Optional ByVal eAngleUnit As EPcbAngleUnit = EPcbAngleUnit.epcbAngleUnitDegrees) As Double
            Get
                Dim deg = Data.Num("orient")
                Return If(eAngleUnit = EPcbAngleUnit.epcbAngleUnitRadians, deg * Math.PI / 180, deg)
            End Get
            Set(value As Double)
                Dim deg = If(eAngleUnit = EPcbAngleUnit.epcbAngleUnitRadians, value * 180 / Math.PI, value)
                deg = deg Mod 360
                If deg < 0 Then deg += 360
                Data.SetAttr("orient", deg)
            End Set
        End Property

        Public Property Font As String
            Get
                Return Data.Str("font")
            End Get
            Set(value As String)
                Data.Attrs("font") = value
            End Set
        End Property

        Public Property Mirrored As Boolean
            Get
                Return Data.Num("mirror") <> 0
            End Get
            Set(value As Boolean)
                Data.SetAttr("mirror", If(value, 1, 0))
            End Set
        End Property

        Public Property Bold As Boolean
            Get
                Return Data.Num("bold") <> 0
            End Get
            Set(value As Boolean)
                Data.SetAttr("bold", If(value, 1, 0))
            End Set
        End Property

        Public Property HorizontalJust As EPcbHorizontalJustification
            Get
                Return CType(CInt(Data.Num("hjust", 1)), EPcbHorizontalJustification)
            End Get
            Set(value As EPcbHorizontalJustification)
                Data.SetAttr("hjust", CInt(value))
            End Set
        End Property

        Public Property VerticalJust As EPcbVerticalJustification
            Get
                Return CType(CInt(Data.Num("vjust", 1)), EPcbVerticalJustification)
            End Get
            Set(value As EPcbVerticalJustification)
                Data.SetAttr("vjust", CInt(value))
            End Set
        End Property

        ''' <summary>Character width over height (the stand-in's text box uses it; 0.8 when unset).</summary>
        Public Property AspectRatio As Double
            Get
                Return Data.Num("aspect", 0.8)
            End Get
            Set(value As Double)
                Data.SetAttr("aspect", value)
            End Set
        End Property
    End Class
End Namespace
