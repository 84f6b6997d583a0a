' Stands in for the PCB host's Pad (MGCPCB): one layer's pad of a padstack.
Namespace MGCPCB
    Partial Public Class Pad
        Public ReadOnly Padstack As Padstack
        Public ReadOnly Property Layer As Integer

        Public Sub New(ps As Padstack, layer As Integer)
            Padstack = ps
            Me.Layer = layer
        End Sub

        Public ReadOnly Property Geometries As Geometries
            Get
                Return New Geometries({Padstack.PadGeometry()})
            End Get
        End Property

        Public ReadOnly Property Extrema As Extrema
            Get
                Return Padstack.PadGeometry().Extrema
            End Get
        End Property
    End Class
End Namespace
