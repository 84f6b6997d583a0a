' Stands in for the host's mask engine (MASKENGINEAUTOMATIONCONTROLLERLib.MaskEngine), continued:
' BooleanOp gives a new mask, mask1 OP mask2, and leaves both masks as they are.
Namespace MASKENGINEAUTOMATIONCONTROLLERLib
    Partial Public Class MaskEngine
        Public Function BooleanOp(op As EMaskEngineBooleanOp, mask1 As Mask, mask2 As Mask) As Mask
            Dim res = Masks.Add()
            res.Shapes.AddByMask(mask1)
            res.BooleanOp(op, mask2)
            Return res
        End Function
    End Class
End Namespace
