' Stands in for the PCB host's Gui (MGCPCB): the active route layer, menu commands (kept in
' Commands; "Undo" undoes the last committed transaction), registered commands whose mouse events
' a caller raises with MouseClick/MouseMove.
Namespace MGCPCB
    Partial Public Class Gui
        Friend ReadOnly D As StandIn.Design
        Public Shared ReadOnly Commands As New List(Of String)
        Public Shared ActiveCommand As Command

        Public Sub New(d As StandIn.Design)
            Me.D = d
        End Sub

        Public Property ActiveRouteLayer As Integer
            Get
                Return CInt(D.Header.Num("routelayer", 1))
            End Get
            Set(value As Integer)
                D.Header.SetAttr("routelayer", value)
            End Set
        End Property

        Public Function ProcessCommand(cmd As String, Optional bWait As Boolean = False) As Boolean
            Commands.Add(cmd)
            If cmd = "Undo" OrElse cmd = "Edit->Undo" Then D.Undo()
            Return True
        End Function

        Public Function RegisterCommand(name As String, Optional bOverride As Boolean = False) As Command
            ActiveCommand = New Command(name)
            Return ActiveCommand
        End Function

        Public Sub TerminateCommand()
            Dim c = ActiveCommand
            ActiveCommand = Nothing
            If c IsNot Nothing Then c.RaiseTerminate()
        End Sub

        ''' <summary>Stand-in only: a click in the host's window, handed to the active command.</summary>
        Public Shared Sub MouseClick(x As Double, y As Double, Optional button As EPcbMouseButton = EPcbMouseButton.epcbMouseButtonLeft)
            If ActiveCommand IsNot Nothing Then ActiveCommand.RaiseMouseClk(button, EPcbKeyboardFlags.epcbKeyboardFlagsNone, x, y)
        End Sub

        ''' <summary>Stand-in only: a mouse move in the host's window, handed to the active command.</summary>
        Public Shared Sub MouseMove(x As Double, y As Double)
            If ActiveCommand IsNot Nothing Then ActiveCommand.RaiseMouseMove(EPcbMouseButton.epcbMouseButtonNone, EPcbKeyboardFlags.epcbKeyboardFlagsNone, x, y)
        End Sub
    End Class
End Namespace
