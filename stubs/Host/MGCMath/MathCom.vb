' Stands in for the math COM server (ProgId MGCMath.MathCom) that 003's document link
' (CadAutomation.ValidateDocument) creates: SquareRoot computes the square root.

Namespace MGCMath
    <ProgId("MGCMath.MathCom")>
    Public Class MathCom
        Public Function SquareRoot(ByVal value As Double) As Double
            Return Math.Sqrt(value)
        End Function
    End Class
End Namespace
