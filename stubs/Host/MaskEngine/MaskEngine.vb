' Stands in for the host's mask engine (MASKENGINEAUTOMATIONCONTROLLERLib.MaskEngine): masks of
' polygon shapes whose polygon work (or, subtract, oversize, paths with a width, point in polygon)
' is handed to Clipper2 (NuGet). Coordinates are kept in nanometres.

Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    <ProgId("MGCPCBEngines.MaskEngine")>
    Partial Public Class MaskEngine
        Public Property Resolution As EMaskEngineResolutionUnit = EMaskEngineResolutionUnit.emeResolutionUnit1nm
        Public Property CurrentUnit As EMaskEngineUnit = EMaskEngineUnit.emeUnitMils
        Public ReadOnly Property Masks As Masks

        Public Sub New()
            Masks = New Masks(Me)
        End Sub

        ''' <summary>Nanometres per unit (emeUnitCurrent = CurrentUnit).</summary>
        Friend Function Scale(eUnit As EMaskEngineUnit) As Double
            Return StandIn.Units.NmPer(If(eUnit = EMaskEngineUnit.emeUnitCurrent, CurrentUnit, eUnit))
        End Function
    End Class
End Namespace
