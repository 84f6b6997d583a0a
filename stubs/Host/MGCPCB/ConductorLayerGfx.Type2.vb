' Stands in for the PCB host's Trace and ConductiveArea (MGCPCB), continued: their Type2 is their
' EPcbConductorLayerGfxType (trace 1, conductive shape 3) unless the line sets type2 itself.
' (005 excludes type 9 only; 002 takes type2 3, epcbObjectClassConductorLayerGfx, for a conductive
' area, so the conductive shape is 3.)
Namespace MGCPCB
    Partial Public Class Trace
        Public Overrides ReadOnly Property Type2 As Integer
            Get
                Return CInt(Data.Num("type2", EPcbConductorLayerGfxType.epcbGfxTrace))
            End Get
        End Property
    End Class

    Partial Public Class ConductiveArea
        Public Overrides ReadOnly Property Type2 As Integer
            Get
                Return CInt(Data.Num("type2", EPcbConductorLayerGfxType.epcbGfxConductiveShape))
            End Get
        End Property
    End Class
End Namespace
