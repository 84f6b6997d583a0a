' Stands in for the PCB host's View (MGCPCB): keeps what it is given (motion graphics, display
' control) and draws nothing.
Namespace MGCPCB
    Partial Public Class View
        Implements IMGCPCBView

        Public Property Name As String = "View" Implements IMGCPCBView.Name
        Public ReadOnly Property DisplayControl As New DisplayControl
        ''' <summary>Motion graphics drawn and not deleted: tag, points array.</summary>
        Public ReadOnly MotionGfx As New List(Of KeyValuePair(Of Integer, Object))
        Private lastTag As Integer

        Public Sub MotionGfxDeleteByTag(ByVal nTagID As Integer) Implements IMGCPCBView.MotionGfxDeleteByTag
            MotionGfx.RemoveAll(Function(kv) kv.Key = nTagID)
        End Sub

        Public Sub MotionGfxDrawAnyUndrawn() Implements IMGCPCBView.MotionGfxDrawAnyUndrawn
        End Sub

        Public Function MotionGfxGetTag() As Integer Implements IMGCPCBView.MotionGfxGetTag
            lastTag += 1
            Return lastTag
        End Function

        Public Sub MotionGfxPutPointsArray(ByRef PointsArray As Object, ByVal eMouse As EPcbMotionGfxPointType, ByVal nTagID As Integer, Optional ByVal dWidth As Double = 0.0R, Optional ByVal pColor As Color = Nothing, Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) Implements IMGCPCBView.MotionGfxPutPointsArray
            MotionGfx.Add(New KeyValuePair(Of Integer, Object)(nTagID, PointsArray))
        End Sub
    End Class
End Namespace
