' Stands in for the PCB host's Application (MGCPCB). Every instance works on the one running
' design (StandIn.Design.Current, loaded from the file PCB_DESIGN names); GetObject attaches to it
' through the ProgId (stubs/HostObjects.vb).

Namespace MGCPCB
    <ProgId("MGCPCB.ExpeditionPCBApplication")>
    Partial Public Class Application
        Private Shared ReadOnly view As New View
        Public Property Visible As Boolean = True
        ''' <summary>Times LockServer was called less times UnlockServer.</summary>
        Public Shared Locks As Integer

        Public ReadOnly Property ActiveDocument As Document
            Get
                Return New Document(StandIn.Design.Current, Me)
            End Get
        End Property

        Public ReadOnly Property Gui As Gui
            Get
                Return New Gui(StandIn.Design.Current)
            End Get
        End Property

        Public ReadOnly Property Utility As Utility
            Get
                Return New Utility()
            End Get
        End Property

        Public ReadOnly Property ActiveView As View
            Get
                Return view
            End Get
        End Property

        Public Function LockServer(Optional bLock As Boolean = True) As Boolean
            Locks += 1
            Return True
        End Function

        Public Function UnlockServer(Optional bUnlock As Boolean = True) As Boolean
            Locks -= 1
            Return True
        End Function
    End Class
End Namespace
