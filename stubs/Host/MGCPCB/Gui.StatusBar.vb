' Stands in for the PCB host's Gui (MGCPCB), continued: the status bar keeps the last text given
' for each field and shows nothing.
Namespace MGCPCB
    Partial Public Class Gui
        Public Shared ReadOnly StatusBar As New Dictionary(Of EPcbStatusField, String)

        Public Sub StatusBarText(text As String, Optional field As EPcbStatusField = EPcbStatusField.epcbStatusFieldPrompt)
            StatusBar(field) = text
        End Sub
    End Class
End Namespace
