' Stands in for the PCB host's LayerRange (MGCPCB): a via span, "layerrange" line (start, end,
' via = the span's via padstack name).
Namespace MGCPCB
    <StandIn.Kind("layerrange")>
    Partial Public Class LayerRange
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property StartLayer As Integer
            Get
                Return CInt(Data.Num("start"))
            End Get
        End Property

        Public ReadOnly Property EndLayer As Integer
            Get
                Return CInt(Data.Num("end"))
            End Get
        End Property

        Public ReadOnly Property ViaPadstackName As String
            Get
                Return Data.Str("via")
            End Get
        End Property
    End Class
End Namespace
