' Stands in for the enumerations of the PCB host's automation library (MGCPCB).
' Values follow what the project's code assumes: units share their numbers with
' MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineUnit (the code assigns one to the other), sides are
' 1 (top) and 512 (bottom), fabrication types 1 assembly and 2 silkscreen (003 uses its text types 1
' and 2 as these). Other numbers are the stand-in's own. Add members as callers need them.
Namespace MGCPCB
    Public Enum EPcbUnit
        epcbUnitCurrent = 0
        epcbUnitMils = 1
        epcbUnitInch = 2
        epcbUnitMM = 3
        epcbUnitUM = 4
        epcbUnitDatabase = 5
    End Enum
    Public Enum EPcbAngleUnit
        epcbAngleUnitCurrent = 0
        epcbAngleUnitDegrees = 1
        epcbAngleUnitRadians = 2
    End Enum
    Public Enum EPcbSelectionType
        epcbSelectAll = 0
        epcbSelectSelected = 1
        epcbSelectionSelected = 1
        epcbSelectUnselected = 2
    End Enum
    Public Enum EPcbDRCMode
        epcbDRCModeNone = 0
        epcbDRCModeDRC = 1
    End Enum
    Public Enum EPcbAnchorType
        epcbAnchorNone = 0
        epcbAnchorFixed = 1
        epcbAnchorLocked = 2
    End Enum
    Public Enum EPcbObjectClassType
        epcbObjectClassAll = 0
        ' 003 picks pins and vias (their soldermask pads) with class number 5.
        epcbObjectClassPadstackObject = 5
        epcbObjectClassPin = 2
        epcbObjectClassConductorLayerGfx = 3
        epcbObjectClassUserLayerGfx = 4
        epcbObjectClassFabricationLayerGfx = 1
        epcbObjectClassFabricationLayerText = 6
        epcbObjectClassComponent = 7
    End Enum
    Public Enum EPcbPadstackObjectType
        epcbPadstackObjectPin = 1
        epcbPadstackObjectVia = 2
        epcbPadstackObjectMountingHole = 3
        epcbPadstackObjectFiducial = 4
    End Enum
    Public Enum EPcbObstructType
        epcbObstructPlane = 1
        epcbObstructTraceVia = 2
        epcbObstructTrace = 3
        epcbObstructVia = 4
    End Enum
    Public Enum EPcbMouseButton
        epcbMouseButtonNone = 0
        epcbMouseButtonLeft = 1
        epcbMouseButtonRight = 2
        epcbMouseButtonMiddle = 4
    End Enum
    Public Enum EPcbKeyboardFlags
        epcbKeyboardFlagsNone = 0
        epcbKeyboardFlagsShift = 1
        epcbKeyboardFlagsCtrl = 2
        epcbKeyboardFlagsAlt = 4
    End Enum
    Public Enum EPcbSide
        epcbSideTop = 1
        epcbSideBottom = 512
        epcbSideTopOrBottom = 513
    End Enum
    Public Enum EPcbMotionGfxPointType
        epcbMotionGfxPointStatic = 0
        epcbMotionGfxPointNoMove = 1
        epcbMotionGfxPointMove = 2
    End Enum
    Public Enum EPcbStatusField
        epcbStatusFieldPrompt = 0
    End Enum
    Public Enum EPcbFabricationType
        epcbFabAll = 0
        epcbFabAssembly = 1
        epcbFabSilkscreen = 2
        epcbFabSoldermask = 3
        epcbFabSolderPaste = 4
        epcbFabDrillDrawing = 5
    End Enum
End Namespace
