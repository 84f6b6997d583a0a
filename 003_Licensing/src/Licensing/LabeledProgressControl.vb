Namespace Licensing
Friend Class LabeledProgressControl
    Friend Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Friend Sub New(ByVal caption As String, ByVal currentValue As Integer, ByVal maximumValue As Integer)

        Me.New()

        ' Clamp into 0..maximumValue, e.g. 150 of 100 becomes 100.
        If (currentValue > maximumValue) Then
            currentValue = maximumValue
        End If
        If (currentValue < 0) Then
            currentValue = 0
        End If
        lblCaption.Text = caption
        pbProgress.Minimum = 0
        pbProgress.Maximum = maximumValue
        ' Set last, because ProgressBar rejects a Value outside Minimum..Maximum.
        pbProgress.Value = currentValue
    End Sub

End Class
End Namespace
