' Stands in for the PCB host's FabricationLayerText (MGCPCB): a "fabtext" line (fab = the
' EPcbFabricationType number, side 1 or 512, comp = owning refdes, text, x, y and the format
' attrs of TextFormat). Its extents are the text box: characters of height x aspect wide, turned
' with the orientation, around x, y for centre justification.
Namespace MGCPCB
    <StandIn.Kind("fabtext")>
    Partial Public Class FabricationLayerText
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public Property TextString As String
            Get
                Return Data.Str("text")
            End Get
            Set(value As String)
                Data.Attrs("text") = value
            End Set
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return TextString
            End Get
        End Property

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

        ''' <summary>Stays the same for the object while the design is open.</summary>
        Public ReadOnly Property UniqueId As String
            Get
                Return "fabtext:" & Runtime.CompilerServices.RuntimeHelpers.GetHashCode(Data)
            End Get
        End Property

        Public ReadOnly Property Format As TextFormat
            Get
                Return New TextFormat(Data)
            End Get
        End Property

        ''' <summary>The owning component (Nothing for a free text).</summary>
        Public ReadOnly Property Component As Component
            Get
                Dim c = Data.Str("comp")
                If c = "" Then Return Nothing
                Return CType(StandIn.Design.Wrap(Design.Items.FirstOrDefault(Function(i) i.Kind = "component" AndAlso i.Str("refdes") = c)), Component)
            End Get
        End Property

        Public ReadOnly Property Parent As Component
            Get
                Return Component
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

        Public ReadOnly Property X(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return PositionX(eUnit)
            End Get
        End Property

        Public ReadOnly Property Y(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Get
                Return PositionY(eUnit)
            End Get
        End Property

        Public Sub Move(ByVal x As Double, ByVal y As Double, Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent)
            PositionX(eUnit) = x
            PositionY(eUnit) = y
        End Sub

        Public Overrides ReadOnly Property Extrema As Extrema
            Get
                Dim h = Data.Num("height")
                Dim w = h * Data.Num("aspect", 0.8) * Math.Max(TextString.Length, 1)
                Dim o = CInt(Data.Num("orient")) Mod 180
                If o = 90 Then
                    Dim t = w : w = h : h = t
                End If
                Dim cx = Data.Num("x"), cy = Data.Num("y")
                Return New Extrema(Design, cx - w / 2, cy - h / 2, cx + w / 2, cy + h / 2)
            End Get
        End Property
    End Class
End Namespace
