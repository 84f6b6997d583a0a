' Stands in for what the PCB host's design objects (MGCPCB) have in common: selection, Delete,
' user properties, layer, net, geometry and extrema, over one StandIn.Item of the design model.
Namespace MGCPCB
    Partial Public Class PcbObject
        Public ReadOnly Data As StandIn.Item

        Public Sub New(item As StandIn.Item)
            Me.Data = item
        End Sub

        Protected ReadOnly Property Design As StandIn.Design
            Get
                Return If(Data.Owner, StandIn.Design.Current)
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String
            Get
                Return Data.Name
            End Get
        End Property

        Public Overridable Property Selected As Boolean
            Get
                Return Data.Selected
            End Get
            Set(value As Boolean)
                Data.Selected = value
            End Set
        End Property

        Public Overridable ReadOnly Property Layer As Integer
            Get
                Return Data.Layer
            End Get
        End Property

        Public Overridable Property Net As Net
            Get
                If Data.Net = "" Then Return Nothing
                Return CType(StandIn.Design.Wrap(Design.Find("net", Data.Net)), Net)
            End Get
            Set(value As Net)
                Data.Net = If(value Is Nothing, "", value.Name)
            End Set
        End Property

        ''' <summary>False once the object is deleted from the design.</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Design.Contains(Data)
            End Get
        End Property

        Public Overridable Sub Delete()
            Design.Remove(Data)
        End Sub

        Public Overridable ReadOnly Property Geometry As Geometry
            Get
                Return New Geometry(Design, Data.Points, Data.Num("width"), Data.Cutouts, Data)
            End Get
        End Property

        Public Overridable ReadOnly Property Extrema As Extrema
            Get
                Return Geometry.Extrema
            End Get
        End Property

        Public Function PutProperty(name As String, value As Object) As [property]
            Data.Props(name) = CStr(value)
            Return New [property](Data, name)
        End Function

        Public Function FindProperty(name As String) As [property]
            If Not Data.Props.ContainsKey(name) Then Return Nothing
            Return New [property](Data, name)
        End Function

        Public ReadOnly Property Properties As Properties
            Get
                Return New Properties(Data.Props.Keys.Select(Function(k) New [property](Data, k)))
            End Get
        End Property
    End Class
End Namespace
