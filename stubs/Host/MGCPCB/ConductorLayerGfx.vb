' Stands in for the PCB host's ConductorLayerGfx (MGCPCB): what conductor-layer graphics share
' (traces, conductive areas, obstructs, contours): layer, net, geometry (pts, width, cut).
Namespace MGCPCB
    Partial Public Class ConductorLayerGfx
        Inherits PcbObject

        Public Sub New(item As StandIn.Item)
            MyBase.New(item)
        End Sub

        ''' <summary>Object type number read late-bound as item.type2 (7 = contour).</summary>
        Public Overridable ReadOnly Property Type2 As Integer
            Get
                Return CInt(Data.Num("type2", 0))
            End Get
        End Property
    End Class
End Namespace
