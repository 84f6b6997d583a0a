' Stands in for the PCB host's enumerations (MGCPCB), continued: clearance rule objects and board
' contour settings, with the members the code uses.
Namespace MGCPCB
    Public Enum EPcbClearanceObject
        epcbClearanceTrace = 1
        epcbClearanceVia = 2
        epcbClearancePlane = 3
    End Enum
    Public Enum EPcbCompensationType
        epcbCompensationCenter = 0
    End Enum
    Public Enum EPcbContourType
        epcbContourBoard = 0
    End Enum
End Namespace
