' FormsHost gives this program what the My namespace gives the others: the application object
' that runs the start (StartupRunner) and the one default main window (AddinForms.MainForm).
Namespace Licensing
Friend Module FormsHost
    Private _runner As MainApplication

    ''' <summary>The application object, made on first use.</summary>
    Friend ReadOnly Property StartupRunner As MainApplication
        Get
            If _runner Is Nothing Then _runner = New MainApplication()
            Return _runner
        End Get
    End Property

    Friend NotInheritable Class AddinForms
        Private Shared _mainForm As place_designators.Main_Form

        ''' <summary>The shared main window, made again when the last one was disposed.</summary>
        Friend Shared Property MainForm As place_designators.Main_Form
            Get
                If _mainForm Is Nothing OrElse _mainForm.IsDisposed Then _mainForm = New place_designators.Main_Form()
                Return _mainForm
            End Get
            Set(value As place_designators.Main_Form)
                _mainForm = value
            End Set
        End Property
    End Class
End Module
End Namespace
