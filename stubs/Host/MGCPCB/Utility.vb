' Stands in for the PCB host's Utility (MGCPCB): small factories (layer objects, colours, circle
' point arrays).
Namespace MGCPCB
    Partial Public Class Utility
        Implements IMGCPCBUtility

        Public Function NewLayerObject() As LayerObject
            Return New LayerObject()
        End Function

        Public Function NewColor(Optional ByVal nRed As Short = 255S, Optional ByVal nGreen As Short = 255S, Optional ByVal nBlue As Short = 255S) As Color Implements IMGCPCBUtility.NewColor
            Return New Color With {.Red = nRed, .Green = nGreen, .Blue = nBlue}
        End Function

        ''' <summary>A closed points array (3 rows) of a circle of radius r around x, y.</summary>
        Public Function CreateCircleXYR(x As Double, y As Double, r As Double) As Object(,)
            Dim pts = StandIn.Geo.CirclePoints(x, y, r)
            Dim a(2, pts.Count - 1) As Object
            For i = 0 To pts.Count - 1
                a(0, i) = pts(i)(0) : a(1, i) = pts(i)(1) : a(2, i) = 0.0
            Next
            Return a
        End Function
    End Class
End Namespace
