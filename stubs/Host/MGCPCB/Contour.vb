' Stands in for the PCB host's Contour (MGCPCB): a contour line (layer, pts, width); type2 is 7.
Namespace MGCPCB
    <StandIn.Kind("contour")>
    Partial Public Class Contour
        Inherits ConductorLayerGfx

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        Public Overrides ReadOnly Property Type2 As Integer
            Get
                Return 7
            End Get
        End Property
    End Class
End Namespace
