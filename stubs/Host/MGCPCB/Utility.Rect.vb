' Stands in for the PCB host's Utility (MGCPCB), continued: CreateRectXYR, the closed points array
' (3 rows) of the rectangle with corners x1, y1 and x2, y2.
Namespace MGCPCB
    Partial Public Class Utility
        Public Function CreateRectXYR(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Object(,)
            Dim xs = {x1, x2, x2, x1, x1}, ys = {y1, y1, y2, y2, y1}
            Dim a(2, 4) As Object
            For i = 0 To 4
                a(0, i) = xs(i) : a(1, i) = ys(i) : a(2, i) = 0.0
            Next
            Return a
        End Function
    End Class
End Namespace
