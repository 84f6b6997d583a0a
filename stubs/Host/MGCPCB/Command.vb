' Stands in for the PCB host's Command (MGCPCB): a command registered with the Gui. The host's
' mouse events are raised by a call on the stand-in (Gui.MouseClick / MouseMove, Terminate).
Namespace MGCPCB
    Partial Public Class Command
        Public ReadOnly Property Name As String

        ''' <summary>VB events take no delegate with a return value, so the mouse events use this
        ''' one (same parameters as _IMGCPCBCommandEvents_OnMouseClkEventHandler); handlers that
        ''' return Boolean bind to it.</summary>
        Public Delegate Sub MouseEventHandler(eButton As EPcbMouseButton, eFlags As EPcbKeyboardFlags, dX As Double, dY As Double)

        Public Event OnMouseClk As MouseEventHandler
        Public Event OnMouseMove As MouseEventHandler
        ''' <summary>Same signature as _IMGCPCBCommandEvents_OnTerminateEventHandler: that delegate
        ''' carries TypeIdentifier, so another assembly cannot attach to an event of its type.</summary>
        Public Event OnTerminate()

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Sub RaiseMouseClk(button As EPcbMouseButton, flags As EPcbKeyboardFlags, x As Double, y As Double)
            RaiseEvent OnMouseClk(button, flags, x, y)
        End Sub

        Public Sub RaiseMouseMove(button As EPcbMouseButton, flags As EPcbKeyboardFlags, x As Double, y As Double)
            RaiseEvent OnMouseMove(button, flags, x, y)
        End Sub

        Public Sub RaiseTerminate()
            RaiseEvent OnTerminate()
        End Sub
    End Class
End Namespace
