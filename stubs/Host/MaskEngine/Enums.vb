' Stands in for the enumerations of the host's mask engine (MASKENGINEAUTOMATIONCONTROLLERLib).
' Unit numbers are shared with MGCPCB.EPcbUnit (the code assigns one to the other).
Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Public Enum EMaskEngineUnit
        emeUnitCurrent = 0
        emeUnitMils = 1
        emeUnitInch = 2
        emeUnitMM = 3
        emeUnitUM = 4
        emeUnitNM = 5
    End Enum
    Public Enum EMaskEngineBooleanOp
        emeBooleanOpOR = 0
        emeBooleanOpAND = 1
        emeBooleanOpSubtract = 2
        emeBooleanOpXOR = 3
    End Enum
    Public Enum EMaskEngineOversizeType
        emeOversizeTypeRound = 0
        emeOversizeTypeSquare = 1
        emeOversizeTypeMiter = 2
    End Enum
    Public Enum EMaskEngineResolutionUnit
        emeResolutionUnit1nm = 1
        emeResolutionUnit10nm = 10
    End Enum
End Namespace
