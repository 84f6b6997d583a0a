' The enums, delegates and event argument classes that the Licensing files use but that stand
' nowhere in the project. Only the members the files call are written; the bit values follow what
' the callers assume (each FlagN is bit N, "Flag0" doubles as "not yet evaluated").
Namespace Licensing

''' <summary>Result bits of the licence evaluation (ActivationRecord.Options/Status).</summary>
<Flags()>
Friend Enum ExportOptions
    None = 0
    Flag0 = 1 << 0
    Flag1 = 1 << 1
    Flag2 = 1 << 2
    Flag3 = 1 << 3
    Flag4 = 1 << 4
    Flag5 = 1 << 5
    Flag6 = 1 << 6
    Flag7 = 1 << 7
    Flag8 = 1 << 8
    Flag9 = 1 << 9
    Flag10 = 1 << 10
    Flag11 = 1 << 11
    Flag12 = 1 << 12
    Flag13 = 1 << 13
    Flag14 = 1 << 14
    Flag15 = 1 << 15
    Flag16 = 1 << 16
    Flag17 = 1 << 17
    Flag18 = 1 << 18
    Flag19 = 1 << 19
    Flag20 = 1 << 20
    Flag21 = 1 << 21
    Flag22 = 1 << 22
    Flag23 = 1 << 23
    Flag24 = 1 << 24
    Flag25 = 1 << 25
    Flag26 = 1 << 26
    ''' <summary>The limits that end a record's use: expiry and the used-up usage limits.</summary>
    Combo = Flag4 Or Flag7 Or Flag8 Or Flag9 Or Flag14
End Enum

''' <summary>The record's own settings bits (ActivationRecord.StateFlags).</summary>
<Flags()>
Friend Enum ObjectFlags
    Flag0 = 1 << 0
    Flag1 = 1 << 1
    Flag2 = 1 << 2
    Flag3 = 1 << 3
    Flag4 = 1 << 4
    Flag5 = 1 << 5
    Flag6 = 1 << 6
    Flag7 = 1 << 7
    Flag8 = 1 << 8
    Flag9 = 1 << 9
    Flag10 = 1 << 10
    Flag11 = 1 << 11
    Flag12 = 1 << 12
    Flag13 = 1 << 13
    Flag14 = 1 << 14
    Flag15 = 1 << 15
    Flag16 = 1 << 16
    Flag17 = 1 << 17
    Flag18 = 1 << 18
    Flag19 = 1 << 19
    Flag20 = 1 << 20
    Flag21 = 1 << 21
    Flag22 = 1 << 22
    Flag23 = 1 << 23
    Flag24 = 1 << 24
    Flag25 = 1 << 25
    Flag26 = 1 << 26
    Flag27 = 1 << 27
    Flag28 = 1 << 28
    Flag29 = 1 << 29
    Flag30 = 1 << 30
    Flag31 = &H80000000
    ''' <summary>Design-time and run-time licence bits.</summary>
    Flags1And2 = Flag1 Or Flag2
    ''' <summary>The usage limits counted by Cell: absolute, cooldown, item and idle.</summary>
    Combo1 = Flag9 Or Flag10 Or Flag11 Or Flag15
    ''' <summary>The limits above plus the tamper check, all of which need Cell refreshed.</summary>
    Combo2 = Combo1 Or Flag18
End Enum

<Flags()>
Friend Enum ViewOptions
    Option0 = 1 << 0
    Option3 = 1 << 3
    Option4 = 1 << 4
End Enum

''' <summary>Which parts of the caller's assembly name MatchesAssemblyName compares.</summary>
<Flags()>
Friend Enum ControlFlags
    Flag0 = 1 << 0
    Flag1 = 1 << 1
    Flag2 = 1 << 2
    Flag3 = 1 << 3
    Flag4 = 1 << 4
    Flag6 = 1 << 6
End Enum

''' <summary>Where the licence text is kept (ActivationRecord.Kind/StorageType).</summary>
Friend Enum Phase
    None = 0
    Reading = 1
    Writing = 2
    Committing = 3
    Closed = 4
End Enum

''' <summary>Outcome of FetchDescription.</summary>
Friend Enum Mode
    Idle = 0
    Edit = 1
    Review = 2
End Enum

''' <summary>ActivationRecord.Edition: Paused once a licence is imported, Idle after a reset.</summary>
Friend Enum Status
    Idle = 0
    Paused = 1
End Enum

''' <summary>Which page LicenseForm opens on.</summary>
Friend Enum Direction
    Forward = 0
End Enum

''' <summary>ActivationRecord.Protection: 0 encrypts with the key blob, Removed sends text as it is.</summary>
Friend Enum ChangeKind
    Removed = 1
End Enum

''' <summary>Edition bits (KindCode); zero means no edition.</summary>
<Flags()>
Friend Enum LicenseType
    None = 0
End Enum

''' <summary>State of the poll thread: Off after a failed activation, On otherwise.</summary>
Friend Enum ToggleState
    Off = 0
    [On] = 1
End Enum

''' <summary>How UsageStore.FindOrCreateEntry appends: closed, open, or closing an open entry.</summary>
Friend Enum ResultCode
    Success = 0
    Warning = 1
    Failure = 2
End Enum

''' <summary>A code read from four bytes (TextUtilities.BytesToResultCode).</summary>
Friend Enum FilterMask
    None = 0
End Enum

''' <summary>TextUtilities.SplitOnce: which part holds the whole value when the separator is missing.</summary>
Friend Enum Visibility
    First = 0
    Second = 1
End Enum

Friend Delegate Sub StateEventHandler(ByVal sender As Object, ByVal e As RequestEventArgs)
Friend Delegate Sub ValueChangedHandler(ByVal sender As Object, ByVal e As SentEventArgs)
Friend Delegate Sub NotifyEventHandler(ByVal sender As Object, ByVal e As ReceivedEventArgs)
Friend Delegate Sub ActionEventHandler(ByVal sender As Object, ByVal e As ContentEventArgs)

''' <summary>Lets a handler supply the machine id bytes (ActivationRecord.GetMachineIdBytes).</summary>
Friend Class ContentEventArgs
    Inherits EventArgs
    Friend HandledFlag As Boolean
    Friend ContentBytes As Byte()
End Class

''' <summary>Carries the bytes of the value store; a handler that sets HandledFlag takes over.</summary>
Friend Class SentEventArgs
    Inherits EventArgs
    Friend HandledFlag As Boolean
    Friend PayloadBytes As Byte()
    Friend Sub New(ByVal data As Byte())
        PayloadBytes = data
    End Sub
End Class

''' <summary>Carries the bytes of the usage counters; a handler that sets HandledFlag takes over.</summary>
Friend Class ReceivedEventArgs
    Inherits EventArgs
    Friend HandledFlag As Boolean
    Friend PayloadBytes As Byte()
    Friend Sub New(ByVal data As Byte())
        PayloadBytes = data
    End Sub
End Class

''' <summary>The web request about to be sent (ActivationRecord.RequestPrepared).</summary>
Friend Class RequestEventArgs
    Inherits EventArgs
    Friend ReadOnly Request As System.Net.HttpWebRequest
    Friend Sub New(ByVal request As System.Net.HttpWebRequest)
        Me.Request = request
    End Sub
End Class

Friend Class UsageChangedEventArgs
    Inherits EventArgs
End Class

End Namespace
