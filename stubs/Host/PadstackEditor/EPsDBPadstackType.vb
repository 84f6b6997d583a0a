' Stands in for the padstack editor's padstack types (PadstackEditorLib).
Namespace PadstackEditorLib
    Public Enum EPsDBPadstackType
        epsdbPadstackTypeAll = 0
        epsdbPadstackTypePinThrough = 1
        epsdbPadstackTypePinSMD = 2
        epsdbPadstackTypeVia = 3
        epsdbPadstackTypeMountingHole = 4
    End Enum
End Namespace
