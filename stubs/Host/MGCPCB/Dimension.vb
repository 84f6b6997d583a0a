' Stands in for the PCB host's Dimension (MGCPCB): a "dimension" line (userlayer = layer name, pts).
Namespace MGCPCB
    <StandIn.Kind("dimension")>
    Partial Public Class Dimension
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property UserLayerName As String
            Get
                Return Data.Str("userlayer")
            End Get
        End Property
    End Class

    ''' <summary>Stands in for the PCB host's Dimensions collection (MGCPCB).</summary>
    Partial Public Class Dimensions
        Inherits PcbCollection(Of Dimension)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class
End Namespace
