' Sets up the Windows Forms application object. The constructor fixes startup and shutdown
' behaviour, Main passes the command-line arguments to FormsHost.StartupRunner.Run, and
' OnCreateMainForm supplies the form whose closing ends the application.
Namespace Licensing
<System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
Friend Class MainApplication
    Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Sub New()
        MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        ' Each launch starts its own process.
        Me.IsSingleInstance = false
        Me.EnableVisualStyles = true
        Me.SaveMySettingsOnExit = true
        ' Closing the main form ends the application even if other forms remain open.
        Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub
    
    <Global.System.STAThread(),  _
     Global.System.Diagnostics.DebuggerHiddenAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Sub Main(ByVal args() As String)
        Try
            ' This has to run before any window is created.
            Global.System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase.UseCompatibleTextRendering)
        Finally
        End Try
        FormsHost.StartupRunner.Run(args)
    End Sub
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Protected Overrides Sub OnCreateMainForm()
        ' Whatever FormsHost.AddinForms.MainForm returns becomes the form whose closing triggers
        ' shutdown.
        Me.MainForm = FormsHost.AddinForms.MainForm
    End Sub
End Class
End Namespace
