' Computes a machine identifier and runs the license checks that `EvaluateLicenseState` folds into
' one `ExportOptions` bit set. Each check runs only when its bit in `StateFlags`, `Usage` or
' `CheckModeSetting` is on. A failed check adds its own result bit and usually stores the caught
' exception in `_errors` under that same bit. The check may also start background expiry or poll
' threads and timers. The caller-identity and strong-name checks share `_callerAssembly`, which
' `FindCallerAssembly` finds once by walking the stack and then reuses.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text

Namespace Licensing
    Partial Friend Class ActivationRecord
        ''' <summary>
        ''' Handlers attached to `_changed` can supply the ID bytes by setting `HandledFlag`, which
        ''' skips the machine-name path. Otherwise the bytes come from the machine name, plus
        ''' `_sessionId` when `_readOnly` is set. They are hashed only when `_enabled` is set.
        ''' </summary>
        Public Overridable Function GetMachineIdBytes() As Byte()
            If _changed IsNot Nothing Then
                Dim args As New ContentEventArgs
                _changed.Invoke(Me, args)
                If args.HandledFlag Then
                    Return args.ContentBytes
                End If
            End If
            Dim machineName As String = String.Empty
            ' If reading the machine name throws, the ID is built from an empty name, so only the
            ' session suffix or nothing remains.
            Try
                machineName = Environment.MachineName
            Catch
            End Try
            Dim idBytes As Byte() = Encoding.UTF8.GetBytes(machineName & If(_readOnly, _sessionId.ToString(), ""))
            If _enabled Then
                idBytes = CryptoHelper.ComputeHashFromBytes(idBytes, &H8003)
            End If
            Return idBytes
        End Function

        ''' <summary>
        ''' Returns an empty string when the ID bytes are Nothing or empty, and the Base64 text of
        ''' those bytes otherwise.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)>
        Public Function GetMachineId() As String
            Dim result As String = String.Empty
            Dim idBytes As Byte() = GetMachineIdBytes()
            If TextUtilities.IsNullOrEmpty(idBytes) Then
                Return result
            End If
            result = Convert.ToBase64String(idBytes)
            Return result
        End Function

        ''' <summary>
        ''' Overridable hook: returning False stops `EvaluateLicenseState` from starting the poll
        ''' thread.
        ''' </summary>
        Friend Overridable Function AllowsBackgroundCheck() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Overridable hook: returning False prevents both expiry-thread paths, so activation
        ''' happens at once.
        ''' </summary>
        Friend Overridable Function AllowsWorkerThread() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Starts from `None` and ORs in one bit per failed check, in a fixed order. An exception
        ''' that escapes the inner handlers discards every bit gathered so far and returns `Flag11`
        ''' alone.
        ''' </summary>
        Friend Function EvaluateLicenseState() As ExportOptions
            Try
                Options = ExportOptions.None
                ' A failed base validation returns at once with only `Flag2`. All later checks,
                ' threads and the `Tracker` refresh are skipped.
                If Not ValidateLicense2() Then
                    Options = Options Or ExportOptions.Flag2
                    Return Options
                End If
                If (Usage And ViewOptions.Option4) <> 0 Then
                    ' Example: `CreatedAt` on day 0 throws from day 30 plus any time onward. The
                    ' outer catch then turns the result into `Flag11` only.
                    If Date.Now > CreatedAt.AddDays(30) Then
                        Throw New Exception(ResourceStrings.DecodeString(27846))
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag8) <> 0 Then
                    ' Activation is deferred to a background `WaitForExpiry` thread when it isn't
                    ' forced, threads are allowed, and an unexpired expiry exists. Otherwise
                    ' `ActivateLicense` runs now.
                    If Not _activateNow AndAlso AllowsWorkerThread() AndAlso HasExpiry AndAlso Not IsExpired() Then
                        _expiryEvent = New Threading.ManualResetEvent(False)
                        _expiryThread = New Threading.Thread(AddressOf WaitForExpiry)
                        _expiryThread.IsBackground = True
                        _expiryThread.Start()
                    Else
                        ActivateLicense()
                        ' After immediate activation, an expiry thread is still started unless
                        ' activation set `Flag6`, threads are disallowed, or the license has no
                        ' expiry or is already expired.
                        If (Options And ExportOptions.Flag6) = 0 AndAlso AllowsWorkerThread() Then
                            If HasExpiry Then
                                If Not IsExpired() Then
                                    _expiryEvent = New Threading.ManualResetEvent(False)
                                    _expiryThread = New Threading.Thread(AddressOf WaitForExpiry)
                                    _expiryThread.IsBackground = True
                                    _expiryThread.Start()
                                End If
                            End If
                        End If
                        ' The poll thread is started only when no expiry thread exists and the
                        ' record is offline with a positive `ProcessId`. Its start state is 0 if
                        ' activation set `Flag6`, else 1.
                        If _expiryThread Is Nothing Then
                            If AllowsBackgroundCheck() Then
                                If IsOffline AndAlso ProcessId > 0 Then
                                    _pollEvent = New Threading.ManualResetEvent(False)
                                    _pollThread = New Threading.Thread(AddressOf RunPollLoop)
                                    _pollThread.IsBackground = True
                                    _pollState = CType(If((Options And ExportOptions.Flag6) <> 0, 0, 1), ToggleState)
                                    _pollThread.Start()
                                End If
                            End If
                        End If
                    End If
                End If
                If HasRegistryEntry() Then
                    Options = Options Or ExportOptions.Flag18
                End If
                If (StateFlags And ObjectFlags.Flag17) <> 0 Then
                    ApplyRevocationCheck()
                End If
                If (StateFlags And ObjectFlags.Flag6) <> 0 Then
                    If Not TryValidate(Nothing) Then
                        Options = Options Or ExportOptions.Flag3
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag5) <> 0 Then
                    If Date.Now > ExpiresAt Then
                        Options = Options Or ExportOptions.Flag4
                    End If
                End If
                ' The current `LicenseManager` usage mode must have its own permit bit: `Flag1`
                ' for design time, `Flag2` for runtime. A missing permit adds `Flag5`.
                If (StateFlags And ObjectFlags.Flags1And2) <> 0 Then
                    If System.ComponentModel.LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
                        If (StateFlags And ObjectFlags.Flag1) = 0 Then
                            Options = Options Or ExportOptions.Flag5
                        End If
                    End If
                    If System.ComponentModel.LicenseManager.UsageMode = LicenseUsageMode.Runtime Then
                        If (StateFlags And ObjectFlags.Flag2) = 0 Then
                            Options = Options Or ExportOptions.Flag5
                        End If
                    End If
                End If
                ' The inner try keeps a `Cell.Refresh` failure from reaching the outer catch. The
                ' later `Cell` checks still run, and only `Flag26` records the failure.
                Try
                    If (StateFlags And ObjectFlags.Combo2) <> 0 Then
                        Cell.Refresh()
                    End If
                Catch ex As Exception
                    _errors(ExportOptions.Flag26) = ex
                    Options = Options Or ExportOptions.Flag26
                End Try
                If (StateFlags And ObjectFlags.Flag18) <> 0 Then
                    If Cell.IsInvalid Then
                        Options = Options Or ExportOptions.Flag10
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag9) <> 0 Then
                    ' Each limit is exceeded only when the count is strictly greater. With
                    ' `AbsoluteValue` 10, a count of 10 passes and 11 sets `Flag7`; the same holds
                    ' for days and items below.
                    If Cell.UsageCount > AbsoluteValue Then
                        Options = Options Or ExportOptions.Flag7
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag10) <> 0 Then
                    If Cell.DayCount > CooldownValue Then
                        Options = Options Or ExportOptions.Flag8
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag11) <> 0 Then
                    If Cell.ItemCount > MaxItemsValue Then
                        Options = Options Or ExportOptions.Flag9
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag13) <> 0 Then
                    Try
                        ' Uses `_remainingUses` as both the initial and the maximum count, under a
                        ' name built from a decoded prefix and `ProductCode2`. The zero-timeout
                        ' wait takes a slot without blocking. If none is free, the object is
                        ' closed and `Flag12` is set. On success the slot stays held in
                        ' `_cacheStream`.
                        _cacheStream = New NamedSemaphore(_remainingUses, _remainingUses, ResourceStrings.DecodeString(27097) & ProductCode2)
                        If Not _cacheStream.WaitOne(0, True) Then
                            CloseCacheStream(False)
                            Options = Options Or ExportOptions.Flag12
                        End If
                    Catch ex As Exception
                        CloseCacheStream(False)
                        _errors(ExportOptions.Flag12) = ex
                        Options = Options Or ExportOptions.Flag12
                    End Try
                End If
                If (StateFlags And ObjectFlags.Flag14) <> 0 Then
                    Try
                        ' `TimeoutValue` is in minutes and is turned into milliseconds with no
                        ' repeat period: 5 gives 300000. A conversion failure releases the pending
                        ' activation and sets `Flag13`.
                        _createdStamp = New ActivationTimer(CUInt(TimeoutValue * 1000 * 60), 0UI, AddressOf HandleActivationTick)
                    Catch ex As Exception
                        ReleasePendingActivation()
                        _errors(ExportOptions.Flag13) = ex
                        Options = Options Or ExportOptions.Flag13
                    End Try
                End If
                If (StateFlags And ObjectFlags.Flag15) <> 0 Then
                    Try
                        ' Example: `IdleValue` 10 with `IdleCount` 10 leaves 0, so `Flag14` is
                        ' set. With `IdleCount` 7, the retry timer fires first after
                        ' `_attemptIncrement` minutes and then every `_attemptIncrement` minutes:
                        ' 3 gives 180000 ms.
                        Dim remaining As Integer = IdleValue - Cell.IdleCount
                        If remaining <= 0 Then
                            Options = Options Or ExportOptions.Flag14
                        Else
                            Dim firstInterval As Integer = _attemptIncrement
                            _pendingRetry = New ActivationTimer(CUInt(firstInterval * 1000 * 60), CUInt(_attemptIncrement * 1000 * 60), AddressOf HandleRetryTick)
                        End If
                    Catch ex As Exception
                        ReleasePendingRetry()
                        _errors(ExportOptions.Flag14) = ex
                        Options = Options Or ExportOptions.Flag14
                    End Try
                End If
                If (StateFlags And ObjectFlags.Flag19) <> 0 Then
                    If Not VerifyCallerIdentity() Then
                        Options = Options Or ExportOptions.Flag16
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag20) <> 0 Then
                    If Not VerifyStrongName() Then
                        Options = Options Or ExportOptions.Flag17
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag28) <> 0 Then
                    If Not IsAssemblySigned() Then
                        Options = Options Or ExportOptions.Flag23
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag21) <> 0 Then
                    ' A failure of the monitoring probe is treated the same as being monitored:
                    ' `Flag19` is set either way.
                    Try
                        If ProcessInspector.IsMonitored() Then
                            Options = Options Or ExportOptions.Flag19
                        End If
                    Catch ex As Exception
                        _errors(ExportOptions.Flag19) = ex
                        Options = Options Or ExportOptions.Flag19
                    End Try
                End If
                If (StateFlags And ObjectFlags.Flag22) <> 0 Then
                    ' `Flag20` is set when the host text matches none of the configured patterns,
                    ' including when the host lookup fails.
                    If Not MatchesBlockedHost() Then
                        Options = Options Or ExportOptions.Flag20
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag24) <> 0 Then
                    ' Compares file times, so the check fires when `CreatedAt` lies more than four
                    ' hours after now. With `CreatedAt` at 10:00, a clock reading 05:00 sets
                    ' `Flag21`, while 07:00 does not.
                    If CreatedAt.AddHours(-4).ToFileTime() > Date.Now.ToFileTime() Then
                        Options = Options Or ExportOptions.Flag21
                    End If
                End If
                If (StateFlags And ObjectFlags.Flag25) <> 0 Then
                    If Not CheckClock() Then
                        Options = Options Or ExportOptions.Flag22
                    End If
                End If
                If (Usage And ViewOptions.Option0) <> 0 Then
                    If IsDebuggerAttached() Then
                        Options = Options Or ExportOptions.Flag24
                    End If
                End If
                ' Reached only when no check threw. The outer catch below stores the exception
                ' under `Flag11` and replaces `Options` wholesale.
                Tracker.Refresh()
            Catch ex As Exception
                _errors(ExportOptions.Flag11) = ex
                Options = ExportOptions.Flag11
            End Try
            Return Options
        End Function

        ''' <summary>
        ''' Reports True if the flag probe throws past its own handler, so uncertainty counts as an
        ''' attached debugger.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Private Function IsDebuggerAttached() As Boolean
            Try
                Return CheckDebuggerFlag()
            Catch
            End Try
            Return True
        End Function

        ''' <summary>
        ''' A set lowest bit in the metric result counts as attached. A failed call records the
        ''' error under `Flag24` and also returns True.
        ''' </summary>
        Private Function CheckDebuggerFlag() As Boolean
            Try
                Return (DisplayInfo.GetSystemMetrics(4096) And 1) <> 0
            Catch ex As Exception
                _errors(ExportOptions.Flag24) = ex
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Any exception escaping the pattern match yields False, which the caller treats as a
        ''' mismatch.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Private Function MatchesBlockedHost() As Boolean
            Try
                Return MatchesHostPattern()
            Catch
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Walks a reflection chain to get the current host value as text. The chain loads an
        ''' assembly by partial name, reads a public static property, then two public instance
        ''' properties. A missing assembly, type or property, or a Nothing value, throws inside the
        ''' try, which records the error under `Flag20` and returns False.
        ''' </summary>
        Private Function MatchesHostPattern() As Boolean
            Try
                Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadWithPartialName(ResourceStrings.DecodeString(28040))
                Dim hostType As [Type] = hostAssembly.[GetType](ResourceStrings.DecodeString(28061))
                Dim prop As Reflection.PropertyInfo = hostType.GetProperty(ResourceStrings.DecodeString(28106), Reflection.BindingFlags.[Static] Or Reflection.BindingFlags.[Public])
                Dim current As Object = prop.GetValue(Nothing, Nothing)
                prop = current.[GetType]().GetProperty(ResourceStrings.DecodeString(28121), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.[Public])
                Dim inner As Object = prop.GetValue(current, Nothing)
                prop = inner.[GetType]().GetProperty(ResourceStrings.DecodeString(28136), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.[Public])
                Dim hostValue As Object = prop.GetValue(inner, Nothing)
                Dim hostText As String = hostValue.ToString()
                ' `_licenseKey2` holds `#`-separated wildcard patterns: `a#b` gives `a` and `b`,
                ' and `a##b` also yields an empty pattern. Each gets a decoded suffix before
                ' conversion to a regex. The first pattern that matches returns True.
                Dim patterns As String() = _licenseKey2.Split(New Char() {"#"c})
                For Each pattern As String In patterns
                    Dim regexText As String = TextUtilities.WildcardToRegex(pattern & ResourceStrings.DecodeString(2685))
                    Dim matcher As New Text.RegularExpressions.Regex(regexText)
                    If matcher.IsMatch(hostText) Then
                        Return True
                    End If
                Next
            Catch ex As Exception
                _errors(ExportOptions.Flag20) = ex
                Return False
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Uppercases the full name first, then reports True if it ends with any of the ten decoded
        ''' suffixes. `FindCallerAssembly` uses this to skip frames whose assembly matches.
        ''' </summary>
        Private Function IsSystemAssemblyName(ByVal ca49ff01e9900ad12691a7b35942c2c53 As String) As Boolean
            ca49ff01e9900ad12691a7b35942c2c53 = ca49ff01e9900ad12691a7b35942c2c53.ToUpper()
            Dim suffixes As String() = New String() {ResourceStrings.DecodeString(28143), ResourceStrings.DecodeString(28176), ResourceStrings.DecodeString(28209), ResourceStrings.DecodeString(28242), ResourceStrings.DecodeString(28275), ResourceStrings.DecodeString(28308), ResourceStrings.DecodeString(28341), ResourceStrings.DecodeString(28374), ResourceStrings.DecodeString(28407), ResourceStrings.DecodeString(28440)}
            For Each suffix As String In suffixes
                If ca49ff01e9900ad12691a7b35942c2c53.EndsWith(suffix) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Runs only while `_callerAssembly` is Nothing, so the first result is cached for later
        ''' calls. Frames are scanned from the innermost outward. The first frame whose declaring
        ''' type's assembly isn't matched by `IsSystemAssemblyName` wins. Any exception leaves the
        ''' field unchanged.
        ''' </summary>
        Private Sub FindCallerAssembly()
            Try
                If _callerAssembly Is Nothing Then
                    Dim trace As New Diagnostics.StackTrace(False)
                    For frameIndex As Integer = 0 To trace.FrameCount - 1
                        Dim frame As Diagnostics.StackFrame = trace.GetFrame(frameIndex)
                        Dim method As System.Reflection.MethodBase = frame.GetMethod()
                        If method IsNot Nothing Then
                            Dim declaringType As System.Type = method.DeclaringType
                            If declaringType IsNot Nothing Then
                                Dim candidate As System.Reflection.Assembly = declaringType.Assembly
                                If Not IsSystemAssemblyName(candidate.GetName().FullName) Then
                                    _callerAssembly = candidate
                                    Return
                                End If
                            End If
                        End If
                    Next
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Returns False without setting a result bit itself. A missing caller assembly is raised
        ''' as an exception so the catch records it under `Flag16`.
        ''' </summary>
        Friend Overridable Function VerifyCallerIdentity() As Boolean
            Try
                FindCallerAssembly()
                If _callerAssembly Is Nothing Then
                    Throw New Exception(ResourceStrings.DecodeString(28473))
                End If
                Dim callerName As AssemblyName = _callerAssembly.GetName()
                Return MatchesAssemblyName(callerName)
            Catch ex As Exception
                _errors(ExportOptions.Flag16) = ex
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Each `CheckModeSetting` bit enables one comparison against `_expectedAssemblyName`:
        ''' name, major, minor, build, revision, or the first 8 bytes of the public key token. The
        ''' first mismatch returns False, and with no bits set any name passes. Example: with the
        ''' major and minor bits set, expected 2.3 and caller 2.4 fail on minor.
        ''' </summary>
        Friend Function MatchesAssemblyName(ByVal c2acc6cfafdeaa9fa40a4c64e19d4eefe As AssemblyName) As Boolean
            If (CheckModeSetting And ControlFlags.Flag0) <> 0 Then
                If c2acc6cfafdeaa9fa40a4c64e19d4eefe.Name <> _expectedAssemblyName.Name Then
                    Return False
                End If
            End If
            If (CheckModeSetting And ControlFlags.Flag1) <> 0 Then
                If c2acc6cfafdeaa9fa40a4c64e19d4eefe.Version.Major <> _expectedAssemblyName.Version.Major Then
                    Return False
                End If
            End If
            If (CheckModeSetting And ControlFlags.Flag2) <> 0 Then
                If c2acc6cfafdeaa9fa40a4c64e19d4eefe.Version.Minor <> _expectedAssemblyName.Version.Minor Then
                    Return False
                End If
            End If
            If (CheckModeSetting And ControlFlags.Flag3) <> 0 Then
                If c2acc6cfafdeaa9fa40a4c64e19d4eefe.Version.Build <> _expectedAssemblyName.Version.Build Then
                    Return False
                End If
            End If
            If (CheckModeSetting And ControlFlags.Flag4) <> 0 Then
                If c2acc6cfafdeaa9fa40a4c64e19d4eefe.Version.Revision <> _expectedAssemblyName.Version.Revision Then
                    Return False
                End If
            End If
            If (CheckModeSetting And ControlFlags.Flag6) <> 0 Then
                If Not TextUtilities.BytesEqualAt(c2acc6cfafdeaa9fa40a4c64e19d4eefe.GetPublicKeyToken(), 0, _expectedAssemblyName.GetPublicKeyToken(), 0, 8) Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Requires a cached caller assembly with a non-empty public key, then delegates to
        ''' `ValidateFile` on the assembly's on-disk `Location`. Each failure is raised so the catch
        ''' records it under `Flag17` and returns False.
        ''' </summary>
        Friend Overridable Function VerifyStrongName() As Boolean
            Try
                FindCallerAssembly()
                If _callerAssembly Is Nothing Then
                    Throw New Exception(ResourceStrings.DecodeString(28653))
                End If
                Dim publicKey As Byte() = _callerAssembly.GetName().GetPublicKey()
                If TextUtilities.IsNullOrEmpty(publicKey) Then
                    Throw New Exception(ResourceStrings.DecodeString(28859))
                End If
                Dim assemblyPath As String = _callerAssembly.Location
                Return ValidateFile(assemblyPath)
            Catch ex As Exception
                _errors(ExportOptions.Flag17) = ex
            End Try
            Return False
        End Function

        ''' <summary>
        ''' True when `Type.GetType` resolves the decoded type name. This `GetType` overload returns
        ''' Nothing rather than throwing when the type isn't found.
        ''' </summary>
        Private Shared Function IsTypeAvailable() As Boolean
            Return Type.[GetType](ResourceStrings.DecodeString(28918)) IsNot Nothing
        End Function

    End Class
End Namespace
