' Stands in for the host's padstack editor dialog (PadstackEditorLib / MGCPCBLibraries): its
' database is the running design's padstacks. Shows nothing.

Namespace PadstackEditorLib
    <ProgId("MGCPCBLibraries.PadstackEditorDlg")>
    Partial Public Class PadstackEditorDlg
        Private ReadOnly D As StandIn.Design
        Public Property Visible As Boolean

        Public Sub New()
        End Sub

        Public Sub New(d As StandIn.Design)
            Me.D = d
        End Sub

        Public ReadOnly Property ActiveDatabase As PadstackDB
            Get
                Return New PadstackDB(If(D, StandIn.Design.Current))
            End Get
        End Property

        Public Function LockServer(Optional b As Boolean = True) As Boolean
            Return True
        End Function

        Public Function UnlockServer(Optional b As Boolean = True) As Boolean
            Return True
        End Function

        Public Sub Quit()
        End Sub
    End Class
End Namespace
