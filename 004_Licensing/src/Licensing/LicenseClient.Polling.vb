' Runs two background loops for the license client and keeps its settings as bits in Flags and
' Options. PollLoop re-runs ValidateRegistration on a jittered period and raises Changed2 through
' OnRefreshed when the outcome changes. ExpiryWatchLoop checks the expiry date at least once a
' minute and raises the expired event once. StopPolling and StopTimer end these loops by setting
' their wait handle. Every getter here that calls IsValidated does so before reading, and every
' setter that checks IsInitialized throws InvalidOperationException before it is set.
Imports System.Text
Imports System.Threading

Namespace Licensing
    Partial Friend NotInheritable Class LicenseClient

        ''' <summary>
        ''' Raised only through RaiseExpired, with EventArgs.Empty, which ExpiryWatchLoop calls
        ''' after it has released its own timer fields.
        ''' </summary>
        Public Event _expiredHandler As EventHandler

        ''' <summary>
        ''' PollLoop passes the same ProbeEventArgs instance on every call, so a handler that keeps
        ''' the reference will see it change on later polls.
        ''' </summary>
        Friend Sub OnRefreshed(ByVal e As ProbeEventArgs)
            RaiseEvent Changed2(Me, e)
        End Sub

        ''' <summary>
        ''' The value is in minutes, and PollLoop turns it into milliseconds.
        ''' </summary>
        Public Property Interval() As Integer
            Get
                IsValidated()
                Return IntervalMinutes
            End Get
            Set(ByVal value As Integer)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                If value <= 0 AndAlso value > 35790 Then Throw New ArgumentOutOfRangeException(EmbeddedText.ReadString(13438), EmbeddedText.ReadString(13449))
                IntervalMinutes = value
                ' A zero interval masks Flags with a list of permission bits that leaves out
                ' Split, so PollingEnabled then reads False.
                If IntervalMinutes = 0 Then
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or
                        Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or
                        Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or
                        Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or
                        Permissions.Pack Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or
                        Permissions.Merge Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                ' Any nonzero interval sets the Split bit that PollingEnabled reports.
                Flags = Flags Or Permissions.Split
            End Set
        End Property

        Public ReadOnly Property PollingEnabled() As Boolean
            Get
                IsValidated()
                Return (Flags And Permissions.Split) <> 0
            End Get
        End Property

        ''' <summary>
        ''' Setting the gate makes PollLoop's WaitOne return True so the loop exits. Join blocks
        ''' until it has, so this must not run on the polling thread itself.
        ''' </summary>
        Private Sub StopPolling()
            If _gate IsNot Nothing Then
                _gate.Set()
                _workerThread.Join()
                _gate = Nothing
                _workerThread = Nothing
            End If
        End Sub

        Private Sub PollLoop()
            Dim args As ProbeEventArgs = New ProbeEventArgs()
            ' Example: an Interval of 5 gives 5 * 1000 * 60 = 300000 ms. Because the product is an
            ' Integer, intervals above 35791 minutes overflow.
            Dim periodMs As Integer = IntervalMinutes * 1000
            periodMs *= 60
            ' The seed is the current millisecond, 0 to 999, so two clients started in the same
            ' millisecond get the same jitter sequence.
            Dim rnd As Random = New Random(DateTime.Now.Millisecond)
            ' With 300000 ms the jitter is 30000, and Random.Next's upper bound is exclusive, so
            ' each wait falls in 270000 to 299999 ms.
            Dim jitter As Integer = periodMs \ 10
            ' Both timestamps start at the loop's start time, so handlers never see unset dates.
            args.FailedAt = DateTime.Now
            args.SucceededAt = DateTime.Now
            ' Starting from _probeMode means the first poll only reports a change if its result
            ' differs from that mode.
            Dim lastResult As Priority = _probeMode
            Dim wait As Integer
            Do
                Try
                    wait = periodMs + rnd.Next(-jitter, 0)
                    ' True means StopPolling set the gate, and False is a plain timeout that leads
                    ' into the check.
                    If _gate.WaitOne(wait, False) Then
                        Exit Do
                    End If
                    ' A False result is turned into an exception so that it and any thrown error
                    ' take the same path: Low result, stored exception and FailedAt.
                    If Not ValidateRegistration() Then Throw New Exception(EmbeddedText.ReadString(13568))
                    args.LastException = Nothing
                    args.Result = Priority.High
                    args.SucceededAt = DateTime.Now
                Catch ex As Exception
                    args.LastException = ex
                    args.Result = Priority.Low
                    args.FailedAt = DateTime.Now
                End Try
                ' Exceptions from event handlers are swallowed so one bad subscriber cannot end
                ' the polling thread.
                Try
                    If lastResult <> args.Result OrElse args.Result = 0 Then
                        lastResult = args.Result
                        OnRefreshed(args)
                    End If
                Catch
                End Try
            Loop
        End Sub

        Public Property Enabled() As Boolean
            Get
                IsValidated()
                Return (Options And AssemblyNameFlags.Enabled) <> 0
            End Get
            Set(ByVal value As Boolean)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                If value Then
                    Options = Options Or AssemblyNameFlags.Enabled
                    Return
                End If
                Options = Options And Not AssemblyNameFlags.Enabled
            End Set
        End Property

        ''' <summary>
        ''' Only ExpiryWatchLoop passes False here: it calls this on its own thread, and joining
        ''' itself would never return. The handle is closed after Set, so a later call finds
        ''' _closeEvent as Nothing and does nothing.
        ''' </summary>
        Private Sub StopTimer(ByVal waitForExit As Boolean)
            If _closeEvent IsNot Nothing Then
                _closeEvent.Set()
                If waitForExit Then _monitorThread.Join()
                _closeEvent.Close()
                _closeEvent = Nothing
                _monitorThread = Nothing
            End If
        End Sub

        Friend Sub RaiseExpired()
            RaiseEvent _expiredHandler(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' _isFetching is True only while ClearState and the Status read run, and Finally resets it
        ''' even if either throws.
        ''' </summary>
        Public Function CheckStatus() As LicenseStatus
            _isFetching = True
            Try
                ClearState()
                Return Status
            Finally
                _isFetching = False
            End Try
        End Function

        ''' <summary>
        ''' An exception from Verify is stored in Errors under CheckFailed instead of being thrown,
        ''' and the method returns False. _isStopRequested is cleared in Finally on both paths.
        ''' </summary>
        Public Function TryCheck() As Boolean
            _isStopRequested = True
            Try
                Try
                    Verify()
                    Return True
                Catch ex As Exception
                    Errors(LicenseStatus.CheckFailed) = ex
                End Try
            Finally
                _isStopRequested = False
            End Try
            Return False
        End Function

        Private Sub ExpiryWatchLoop()
            Do
                Try
                    ' One minute is the longest sleep, so the expiry check runs at least once a
                    ' minute.
                    Dim wait As Integer = 1000
                    wait *= 60
                    ' When expired, the loop clears its own timer without joining, clears the
                    ' state, raises the event once and leaves.
                    If IsExpired() Then
                        StopTimer(False)
                        ClearState()
                        RaiseExpired()
                        Exit Do
                    End If
                    Dim remaining As TimeSpan = Timestamp - DateTime.Now
                    ' Example: with 15.4 s left, Fix gives a wait of 15400 ms, so the loop wakes
                    ' at the expiry time instead of up to a minute late.
                    If remaining.TotalMilliseconds < wait Then wait = CInt(Fix(remaining.TotalMilliseconds))
                    ' A True result means StopTimer set the close event, so the loop ends without
                    ' raising the event.
                    If _closeEvent.WaitOne(wait, False) Then
                        Exit Do
                    End If
                Catch ex As Exception
                End Try
            Loop
        End Sub

        Public Property ExpiryDate() As DateTime
            Get
                IsValidated()
                Return Timestamp
            End Get
            Set(ByVal value As DateTime)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                Timestamp = value
                ' DateTime.MaxValue means no expiry and clears ExpirySet. Any earlier date sets
                ' it, which TimeLimited reports.
                If Timestamp < DateTime.MaxValue Then
                    Options = Options Or AssemblyNameFlags.ExpirySet
                    Return
                End If
                Options = Options And Not AssemblyNameFlags.ExpirySet
            End Set
        End Property

        Public ReadOnly Property TimeLimited() As Boolean
            Get
                IsValidated()
                Return (Options And AssemblyNameFlags.ExpirySet) <> 0
            End Get
        End Property

        Friend Property Bound() As Boolean
            Get
                IsValidated()
                Return (Options And AssemblyNameFlags.Bound) <> 0
            End Get
            Set(ByVal value As Boolean)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                If value Then
                    Options = Options Or AssemblyNameFlags.Bound
                    Return
                End If
                Options = Options And Not AssemblyNameFlags.Bound
            End Set
        End Property

        Friend Function IsExpired() As Boolean
            ' Reads through ExpiryDate, so IsValidated runs on every check.
            Return ExpiryDate < DateTime.Now
        End Function

        Public Property KeyBytes() As Byte()
            Get
                IsValidated()
                Return Key
            End Get
            Set(ByVal value As Byte())
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                ' Nothing and an empty array both clear the key and the KeySet bit, so HasKey
                ' reads False.
                If value Is Nothing OrElse value.Length = 0 Then
                    Key = Nothing
                    Options = Options And Not AssemblyNameFlags.KeySet
                    Return
                End If
                ' The caller's array reference is stored, not a copy, so changes the caller makes
                ' later show through Key.
                Key = value
                Options = Options Or AssemblyNameFlags.KeySet
            End Set
        End Property

        Public Property KeyString() As String
            Get
                IsValidated()
                If HasKey Then Return Convert.ToBase64String(Key)
                Return String.Empty
            End Get
            Set(ByVal value As String)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                ' An empty or Nothing string leaves the current key in place, unlike KeyBytes,
                ' which clears it. Text that is not Base64 makes FromBase64String throw a
                ' FormatException.
                If value Is Nothing OrElse value.Length = 0 Then Return
                Dim bytes As Byte() = Convert.FromBase64String(value)
                KeyBytes = bytes
            End Set
        End Property

        Public ReadOnly Property HasKey() As Boolean
            Get
                IsValidated()
                Return (Options And AssemblyNameFlags.KeySet) <> 0
            End Get
        End Property

        ''' <summary>
        ''' Returns True only if Key matches GetMachineIdBytes byte for byte. Any exception,
        ''' including one from Key being Nothing, gives False.
        ''' </summary>
        Public Function ValidateKey() As Boolean
            Try
                Dim machineId As Byte() = GetMachineIdBytes()
                If Key.Length <> machineId.Length Then
                    Return False
                End If
                For i As Integer = 0 To Key.Length - 1
                    If machineId(i) <> Key(i) Then Return False
                Next
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Function DescribeStatus() As String
            Dim sb As New StringBuilder()
            Dim bit As Integer = 1
            ' Tests bits 1, 2, 4 and so on up to 67108864 (2^26), which is 27 flags. Doubling past
            ' the limit gives 134217728 and ends the loop.
            Do While bit <= 67108864
                ' Example: a Status holding bits 1 and 4 produces two entries, each with its flag
                ' name and either its stored error message or the fallback text, joined by the
                ' separator.
                If (bit And CInt(Status)) <> 0 Then
                    If sb.Length > 0 Then
                        sb.Append(EmbeddedText.ReadString(13641))
                    End If
                    sb.Append(CType(bit, LicenseStatus).ToString())
                    sb.Append(EmbeddedText.ReadString(13646))
                    Dim err As Exception = GetErrorFor(CType(bit, LicenseStatus))
                    If err IsNot Nothing AndAlso Not ArrayHelper.IsBlank(err.Message) Then
                        sb.Append(err.Message)
                    Else
                        sb.Append(EmbeddedText.ReadString(13651))
                    End If
                End If
                bit *= 2
            Loop
            Return sb.ToString()
        End Function

    End Class
End Namespace
