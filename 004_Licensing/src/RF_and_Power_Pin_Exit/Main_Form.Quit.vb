' Responds to the quit command by handing this form to a shared exit routine.
Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form


    Sub Cmd_quitClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Licensing.FormExitHandler.CloseForm(Me)
    End Sub

End Class
End Namespace
