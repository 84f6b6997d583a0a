' Stands in for the mask engine's Mask (MASKENGINEAUTOMATIONCONTROLLERLib), continued: AbsorbHoles
' fills every hole of the mask (drops the shapes that are not solid).
Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class Mask
        Public Sub AbsorbHoles()
            Shapes.List.RemoveAll(Function(s) Not s.Solid)
        End Sub
    End Class
End Namespace
