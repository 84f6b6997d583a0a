''' <summary>
''' Windows form whose Load handler runs no code of its own.
''' </summary>
Public Class frm_set_trace_clearances

    Private Sub frm_set_trace_clearances_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
