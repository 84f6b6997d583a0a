' Stands in for the PCB host's LayerObject (MGCPCB): names a layer (here a user layer).
Namespace MGCPCB
    Partial Public Class LayerObject
        Public Property UserLayer As UserLayer
        Public Property ConductorLayer As Integer
    End Class
End Namespace
