' Exposes an activation record's bit-flag state as Boolean and count properties, checks the
' record's prerequisites before verification, and tears down its background resources on dispose.
' Every flag property reads and writes the shared StateFlags word: getters call ValidateLicense2
' first, while setters require IsLoaded2 and throw otherwise. A setter sets one bit by ORing it
' in, or clears it by ANDing with a mask of every other flag. Option Strict Off lets a masked flag
' value stand directly as a condition, where any nonzero result counts as True.
Option Strict Off
Option Explicit On

Namespace Licensing
Partial Friend Class ActivationRecord

    ''' <summary>
    ''' Must be non-empty for TryValidate to reach the cryptographic check.
    ''' </summary>
    Friend ProductCode2 As String
    ''' <summary>
    ''' Key bytes passed to CryptoHelper.DecryptAndVerify; TryValidate fails early when this is
    ''' empty.
    ''' </summary>
    Friend PublicKeyBlob() As Byte

    ''' <summary>
    ''' Receives exceptions caught during Dispose2, stored under the ExportOptions.Flag18 key.
    ''' </summary>
    Friend _errors As Hashtable

    ''' <summary>
    ''' Must be non-empty along with PublicKeyBlob, or TryValidate fails with the second error
    ''' message.
    ''' </summary>
    Friend _location As String

    ''' <summary>
    ''' The stored count is only reachable while the Combo1 bits are set in StateFlags; otherwise
    ''' the setter silently discards the value and the getter reports 0.
    ''' </summary>
    Public Property Offset() As Short
        Set(ByVal Value As Short)
            ValidateLicense2()
            If (StateFlags And ObjectFlags.Combo1) Then
                Cell.LaunchCount = Value
            End If
        End Set
        Get
            ValidateLicense2()
            If (StateFlags And ObjectFlags.Combo1) Then
                Return Cell.LaunchCount
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Subtracts Offset from Limit and clamps at zero, so it is never negative: Limit 5 and Offset
    ''' 7 give -2, which is returned as 0.
    ''' </summary>
    Public ReadOnly Property Remaining() As Short
        Get
            Dim remainingCount As Short
            remainingCount = Limit - Offset
            If remainingCount < 0 Then remainingCount = 0
            Return remainingCount
        End Get
    End Property

    ''' <summary>
    ''' Backed by Flag2.
    ''' </summary>
    Public Property IsHidden() As Boolean
        Set(ByVal Value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If
            If (Value) Then
                StateFlags = StateFlags Or ObjectFlags.Flag2
            Else
                ' The mask lists every flag except Flag2, so ANDing clears only that bit and keeps
                ' all others as they were.
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If

        End Set


        Get
            ValidateLicense2()
            Return CBool(StateFlags And ObjectFlags.Flag2)
        End Get


    End Property

    ''' <summary>
    ''' Read-only view of Flag11; this file has no setter for it.
    ''' </summary>
    Public ReadOnly Property IsDeleted() As Boolean

        Get
            ValidateLicense2()
            Return CBool(StateFlags And ObjectFlags.Flag11)
        End Get

    End Property

    ''' <summary>
    ''' Backed by Flag1; clearing uses a mask that omits only Flag1.
    ''' </summary>
    Public Property Invalidated() As Boolean
        Set(ByVal Value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If

            If (Value) Then
                StateFlags = StateFlags Or ObjectFlags.Flag1
            Else
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If

        End Set


        Get
            ValidateLicense2()
            Return CBool(StateFlags And ObjectFlags.Flag1)
        End Get

    End Property

    ''' <summary>
    ''' Backed by Flag12; the clear mask omits only Flag12.
    ''' </summary>
    Public Property IsOffline() As Boolean

        Set(ByVal Value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If

            If (Value) Then
                StateFlags = StateFlags Or ObjectFlags.Flag12
            Else
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If

        End Set

        Get
            ValidateLicense2()
            Return CBool(StateFlags And ObjectFlags.Flag12)
        End Get

    End Property

    ''' <summary>
    ''' Backed by Flag17; the clear mask omits only Flag17.
    ''' </summary>
    Public Property IsNetworked() As Boolean
        Set(ByVal Value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If
            If (Value) Then
                StateFlags = StateFlags Or ObjectFlags.Flag17
            Else
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If
        End Set

        Get
            ValidateLicense2()
            Return CBool(StateFlags And ObjectFlags.Flag17)
        End Get

    End Property

    ''' <summary>
    ''' Backed by Flag18, which is a different bit from the one behind Compressed.
    ''' </summary>
    Public Property IsCompressed() As Boolean

        Set(ByVal Value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If

            If (Value) Then
                StateFlags = StateFlags Or ObjectFlags.Flag18
            Else
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If

        End Set


        Get
            ValidateLicense2()
            Return CBool(StateFlags And ObjectFlags.Flag18)
        End Get

    End Property

    ''' <summary>
    ''' Backed by Flag21, which is independent of IsCompressed's Flag18, so the two can hold
    ''' different values.
    ''' </summary>
    Public Property Compressed() As Boolean

        Set(ByVal Value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If

            If (Value) Then
                StateFlags = StateFlags Or ObjectFlags.Flag21
            Else
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If
        End Set


        Get
            ValidateLicense2()
            Return CBool(StateFlags And ObjectFlags.Flag21)
        End Get

    End Property

    ''' <summary>
    ''' Checks prerequisites in a fixed order, so the first missing piece decides the message.
    ''' errorMessage is only assigned on these early failures; when the checks pass, the result
    ''' comes from DecryptAndVerify and errorMessage is left as the caller passed it.
    ''' </summary>
    Friend Function TryValidate(ByRef errorMessage As String) As Boolean
        If TextUtilities.IsNullOrEmpty(ProductCode2) Then
            errorMessage = ResourceStrings.DecodeString(27112)
            Return False
        End If
        If TextUtilities.IsNullOrEmpty(_location) OrElse TextUtilities.IsNullOrEmpty(PublicKeyBlob) Then
            errorMessage = ResourceStrings.DecodeString(27408)
            Return False
        End If

        ' Reached only when ProductCode2, _location and PublicKeyBlob are all non-empty.
        Return CryptoHelper.DecryptAndVerify(Me, PublicKeyBlob)
    End Function

    ''' <summary>
    ''' Public entry for the dispose pattern: runs the managed cleanup, then tells the runtime that
    ''' no finalizer call is needed.
    ''' </summary>
    Public Sub Dispose3()
        Dispose2(True)
        System.GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Does nothing when called with disposing False, and also does nothing when Options equals
    ''' ExportOptions.Flag0.
    ''' </summary>
    Protected Overridable Sub Dispose2(ByVal disposing As Boolean)
        Try
            If Not disposing Then Return

            ' The steps run in order: the cache stream is closed and pending work, the worker and
            ' the timer are stopped before TrySaveState runs last. An exception in any step skips
            ' every step after it.
            If Options <> ExportOptions.Flag0 Then
                CloseCacheStream(True)
                ReleasePendingActivation()
                ReleasePendingRetry()
                StopWorker()
                StopTimer(True)
                TrySaveState()
            End If
        Catch ex As Exception
            ' The exception is recorded instead of rethrown, so disposal returns normally and the
            ' failure is left in _errors.
            _errors(ExportOptions.Flag18) = ex
        End Try
    End Sub

End Class
End Namespace
