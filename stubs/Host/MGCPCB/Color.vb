' Stands in for the PCB host's Color (MGCPCB): red, green, blue values.
Namespace MGCPCB
    Partial Public Class Color
        Public Property Red As Short
        Public Property Green As Short
        Public Property Blue As Short
    End Class
End Namespace
