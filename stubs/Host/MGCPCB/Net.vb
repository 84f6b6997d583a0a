' Stands in for the PCB host's Net (MGCPCB): a "net" line (name, diffpair = partner net,
' netclass); its traces, pins, vias and areas are the lines with net=name.
Namespace MGCPCB
    <StandIn.Kind("net")>
    Partial Public Class Net
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Private Function Of_(Of T)(kind As String, sel As EPcbSelectionType) As List(Of T)
            Return Design.WrapAll(Of T)({kind}, Function(i) i.Net = Name AndAlso StandIn.Design.SelMatch(i, sel))
        End Function

        Public ReadOnly Property Traces(Optional sel As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Traces
            Get
                Return New Traces(Of_(Of Trace)("trace", sel))
            End Get
        End Property

        Public ReadOnly Property Pins(Optional sel As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Pins
            Get
                Return New Pins(Of_(Of Pin)("pin", sel))
            End Get
        End Property

        ''' <summary>net(selection) gives its pins, as the code uses it.</summary>
        Default Public ReadOnly Property Item(sel As EPcbSelectionType) As Pins
            Get
                Return Pins(sel)
            End Get
        End Property

        Public ReadOnly Property Vias(Optional sel As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As Vias
            Get
                Return New Vias(Of_(Of Via)("via", sel))
            End Get
        End Property

        Public ReadOnly Property ConductiveAreas(Optional sel As EPcbSelectionType = EPcbSelectionType.epcbSelectAll) As ConductiveAreas
            Get
                Return New ConductiveAreas(Of_(Of ConductiveArea)("area", sel))
            End Get
        End Property

        ''' <summary>The partner net of a differential pair, or Nothing.</summary>
        Public ReadOnly Property DiffPair As Net
            Get
                Dim p = Data.Str("diffpair")
                If p = "" Then Return Nothing
                Return CType(StandIn.Design.Wrap(Design.Find("net", p)), Net)
            End Get
        End Property

        Public ReadOnly Property NetClass As NetClass
            Get
                Return New NetClass(Design, Data.Str("netclass", "(Default)"))
            End Get
        End Property

        ''' <summary>Selecting a net selects its traces and vias too.</summary>
        Public Overrides Property Selected As Boolean
            Get
                Return Data.Selected
            End Get
            Set(value As Boolean)
                Data.Selected = value
                For Each i In Design.Items.Where(Function(o) o.Net = Name AndAlso (o.Kind = "trace" OrElse o.Kind = "via"))
                    i.Selected = value
                Next
            End Set
        End Property
    End Class
End Namespace
