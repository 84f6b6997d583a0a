' Stands in for more enumerations of the PCB host's automation library (MGCPCB), those the
' place_designators program (003) uses. Numbers are the stand-in's own unless the code assumes one.
Namespace MGCPCB
    Public Enum EPcbGraphicsItemState
        epcbGraphicsItemStateOffEnabled = 0
        epcbGraphicsItemStateOnEnabled = 1
    End Enum
    Public Enum EPcbComponentType
        epcbCompAll = 0
        epcbCompGeneral = 1
        epcbCompTestPoint = 2
    End Enum
    Public Enum EPcbCelltype
        epcbCelltypeAll = 0
        epcbCelltypePackage = 1
    End Enum
    Public Enum EPcbMode
        epcbModeRoute = 0
        epcbModePlace = 1
    End Enum
    Public Enum EPcbFabricationPadType
        epcbFabPadSoldermask = 1
        epcbFabPadSolderPaste = 2
    End Enum
    Public Enum EPcbHorizontalJustification
        epcbJustifyLeft = 0
        epcbJustifyHCenter = 1
        epcbJustifyRight = 2
    End Enum
    Public Enum EPcbVerticalJustification
        epcbJustifyBottom = 0
        epcbJustifyVCenter = 1
        epcbJustifyTop = 2
    End Enum
    <Flags()>
    Public Enum EPcbTextAttr
        epcbTextAttrNone = 0
    End Enum
    Public Enum EPcbConductorLayerGfxType
        epcbGfxTrace = 1
        epcbGfxConductiveShape = 3
        epcbGfxPlaneShape = 2
    End Enum
End Namespace
