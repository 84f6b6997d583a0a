' Copies the shapes of a mask-engine Mask onto the PCB document's top or bottom soldermask layer,
' with the side chosen by shield_side. Each solid shape becomes a fabrication graphic tagged
' SHIELDS=True, and each non-solid shape whose first point falls inside that graphic is cut out of
' it. All placement happens inside one document transaction, which is committed on success and
' rolled back if any call throws.
Imports System.Deployment
Imports System.Deployment.Application
Imports MASKENGINEAUTOMATIONCONTROLLERLib
Imports MGCPCB

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form


#Region " work methods "
#Region "methods to put shape on mask layer"
    ' HOW TO CREATE MASK SHAPES on MASK LAYER
    Public Sub place_sm_shapes_for_touch_shields(ByVal mask As MASKENGINEAUTOMATIONCONTROLLERLib.Mask, ByVal net As MGCPCB.Net)
        Dim pnp As MGCPCB.FabricationLayerGfx
        Dim count As Integer
        ' Polygon points as a 2-D array, with row 0 holding x, row 1 holding y, and one column per
        ' vertex.
        Dim pout As Object
        Dim s As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim h As MASKENGINEAUTOMATIONCONTROLLERLib.Shape
        Dim pkey As String = "SHIELDS"
        Dim pval As String = "True"
        ' When the transaction cannot be started, nothing is placed.
        If doc.TransactionStart(EPcbDRCMode.epcbDRCModeNone) Then
            Try
            ' A value other than 0 or 1 places nothing, but the empty transaction is still
            ' committed.
            Select Case shield_side
                Case 0 ' top layer
                    For Each s In mask.Shapes
                        pout = s.Polygons(EMaskEngineUnit.emeUnitCurrent)
                        ' The vertex count is the column count. For example, a 2×5 array gives
                        ' UBound 4, so count is 5.
                        count = UBound(pout, 2) + 1
                        If s.Solid Then
                            pnp = doc.PutFabricationLayerGfx(EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideTop, 0, count, pout, True, Nothing, EPcbUnit.epcbUnitCurrent)
                            pnp.PutProperty(pkey, pval)
                            ' A hole is cut only into the graphic whose outline holds it.
                            For Each h In mask.Shapes
                                pout = h.Polygons(EMaskEngineUnit.emeUnitCurrent)
                                ' Enclosure is tested on the hole's first vertex only.
                                If h.Solid = False AndAlso pnp.Geometry.IsPointEnclosed(pout(0, 0), pout(1, 0)) Then pnp.Geometry.PutCutout(pout, EPcbUnit.epcbUnitCurrent)
                            Next
                        End If
                    Next
                ' Same steps as the top case, but placed on the bottom side.
                Case 1 'bottom
                    For Each s In mask.Shapes
                        pout = s.Polygons(EMaskEngineUnit.emeUnitCurrent)
                        count = UBound(pout, 2) + 1
                        If s.Solid Then
                            pnp = doc.PutFabricationLayerGfx(EPcbFabricationType.epcbFabSoldermask, EPcbSide.epcbSideBottom, 0, count, pout, True, Nothing, EPcbUnit.epcbUnitCurrent)
                            pnp.PutProperty(pkey, pval)
                            ' A hole is cut only into the graphic whose outline holds it.
                            For Each h In mask.Shapes
                                pout = h.Polygons(EMaskEngineUnit.emeUnitCurrent)
                                If h.Solid = False AndAlso pnp.Geometry.IsPointEnclosed(pout(0, 0), pout(1, 0)) Then pnp.Geometry.PutCutout(pout, EPcbUnit.epcbUnitCurrent)
                            Next
                        End If
                    Next
            End Select
            doc.TransactionEnd(True)
            Catch
                ' Rolls back every graphic placed so far, then rethrows so the caller still sees
                ' the error.
                doc.TransactionEnd(False)
                Throw
            End Try
        End If
    End Sub

#End Region
#End Region

End Class
