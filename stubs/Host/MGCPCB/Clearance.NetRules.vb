' Stands in for the PCB host's Clearance (MGCPCB), continued: the clearance rule between two kinds
' of objects of two net classes on two layers (the design's "clearance" lines are by object kind,
' so net classes, layers and scheme do not change the value).
Namespace MGCPCB
    Partial Public Class Clearance
        Public Function GetNetClearanceRuleByType(objA As EPcbClearanceObject, netClassA As Object, layerA As Integer, objB As EPcbClearanceObject, netClassB As Object, layerB As Integer, Optional scheme As String = "(Master)", Optional eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
            Return D.ToUser(D.ClearanceValue(KindOf(objA), KindOf(objB)), eUnit)
        End Function

        Private Shared Function KindOf(o As EPcbClearanceObject) As String
            Select Case o
                Case EPcbClearanceObject.epcbClearanceTrace : Return "trace"
                Case EPcbClearanceObject.epcbClearanceVia : Return "via"
                Case Else : Return "plane"
            End Select
        End Function
    End Class
End Namespace
