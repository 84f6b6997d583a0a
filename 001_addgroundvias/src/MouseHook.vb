''' <summary>
''' The form's mouse hook (MainForm.m_clsMouseHook). The form makes one in a field initializer and
''' calls none of its members, so it holds none.
''' </summary>
Public Class MouseHook
End Class
