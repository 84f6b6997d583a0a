' Stands in for the PCB host's UserLayerGfx (MGCPCB), continued: the user layer the graphic is on.
Namespace MGCPCB
    Partial Public Class UserLayerGfx
        Public ReadOnly Property UserLayer As UserLayer
            Get
                Return CType(StandIn.Design.Wrap(Design.Find("userlayer", Data.Str("userlayer"))), UserLayer)
            End Get
        End Property
    End Class
End Namespace
