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

        ''' <summary>The points array (3 rows) of a circle of radius r around x, y, as one full arc:
        ''' start, centre (radius in row 2), end = start (the form the code reads a circle's centre from).</summary>
        Public Function CreateCircleXYR(x As Double, y As Double, r As Double) As Object(,)
            Return New Object(,) {{x + r, x, x + r}, {y, y, y}, {0.0, -r, 0.0}}
        End Function
    End Class
End Namespace
