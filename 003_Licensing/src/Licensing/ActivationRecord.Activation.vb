' Handles a license's online activation and related server calls, plus a self-check of the
' containing assembly's strong-name signature. Most server operations build parallel name and
' value arrays, encrypt the payload, post it through SendRequest and decrypt the reply.
' SendRequest unwraps the XML root's text and turns a reply with a stored prefix into a
' PlacementException. Outcomes are ORed into Options as ExportOptions bits, and caught exceptions
' are kept in _errors keyed by an ExportOptions value, which GetStoredException reads back. Status
' evaluates license state on demand, and Cell and Tracker build their helpers on first use through
' overridable factories.
Imports System.IO
Imports System.Net
Imports System.Xml

Namespace Licensing
Partial Friend Class ActivationRecord

    Friend ServerUrl As String
    Friend Label As String
    ''' <summary>
    ''' Disposed and cleared by ReleasePendingRetry once the retry count reaches IdleValue.
    ''' </summary>
    Private _pendingRetry As CacheTimestamp
    ''' <summary>
    ''' Closed and set to Nothing by CloseCacheStream, so later calls find nothing to close.
    ''' </summary>
    Private _cacheStream As NamedSemaphore
    Private _counter As UsageTracker
    Private _tracker As ValueStore
    Friend _licenseKey As String
    Friend _machineId As String
    ''' <summary>
    ''' True only while ActivateLicense copies a validated record into this instance; TrySaveState
    ''' exits at once while it is set, so the copy does not trigger a server post.
    ''' </summary>
    Private _isSaving As Boolean
    ''' <summary>
    ''' Backs the IsRevoked property and is also one of the conditions TrySaveState checks.
    ''' </summary>
    Private _isOffline As Boolean
    ''' <summary>
    ''' When StateFlags has Flag26, TrySaveState goes ahead only if this is True.
    ''' </summary>
    Private _allowOverride As Boolean
    Friend Host As String
    ''' <summary>
    ''' IsAssemblySigned compares this with the first _expectedToken.Length bytes of the assembly's
    ''' public key token.
    ''' </summary>
    Private Shared _expectedToken As Byte()
    ''' <summary>
    ''' Added to Cell.TotalCount on each retry tick.
    ''' </summary>
    Friend Shared _attemptIncrement As Integer

    Public Event Activated As EventHandler
    Public Event Failed As EventHandler
    Public Event RequestPrepared As StateEventHandler

#Region "Revision"
    ''' <summary>
    ''' A null or empty path counts as valid. On runtime 4 or later, when IsTypeAvailable reports
    ''' False, LegacyVerifier decides instead. Otherwise the native check runs with forced
    ''' verification, and a missing native library also counts as valid.
    ''' </summary>
    Friend Shared Function ValidateFile(ByVal path As String) As Boolean
        Try
            If path Is Nothing OrElse path.Length = 0 Then Return True
            If Environment.Version.Major >= 4 AndAlso Not IsTypeAvailable() Then Return LegacyVerifier.Verify(path)

            Dim blnIsStrongName As Boolean = False
            Dim blnVerified As Boolean = StrongNameVerifier.StrongNameSignatureVerificationEx(path, True, blnIsStrongName)
            ' The third output argument must come back True; otherwise the result is False
            ' whatever the call returned.
            If Not blnIsStrongName Then Return False
            Return blnVerified
        Catch dllEx As DllNotFoundException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns True without checking when the assembly's simple name differs from a stored name.
    ''' Otherwise it needs a non-empty public key token whose leading bytes match _expectedToken,
    ''' and then the file on disk must pass ValidateFile. Any exception is stored under Flag23 and
    ''' gives False.
    ''' </summary>
    Friend Overridable Function IsAssemblySigned() As Boolean

        Try
            Dim assem = GetType(ActivationRecord).Assembly
            Dim name = assem.GetName()
            If name.Name <> ResourceStrings.DecodeString(28943) Then Return True
            Dim token() As Byte = name.GetPublicKeyToken()
            If TextUtilities.IsNullOrEmpty(token) Then Return False
            If TextUtilities.BytesEqualAt(token, 0, _expectedToken, 0, _expectedToken.Length) = False Then Return False
            Dim path As String = assem.Location
            Return ValidateFile(path)
        Catch ex As Exception
            _errors(ExportOptions.Flag23) = ex
        End Try
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Disposes the created stamp, adds Flag13 and raises Activated; the EventHandler signature
    ''' lets it be attached directly to a tick event.
    ''' </summary>
    Friend Sub HandleActivationTick(ByVal sender As Object, ByVal e As EventArgs)
        ReleasePendingActivation()
        Options = Options Or ExportOptions.Flag13
        RaiseEvent Activated(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Each tick adds _attemptIncrement to the count. With an increment of 1 and IdleValue 3, the
    ''' third tick raises Failed. The count is not reset here, so any later tick also meets the
    ''' comparison.
    ''' </summary>
    Friend Sub HandleRetryTick(ByVal sender As Object, ByVal e As EventArgs)
        Cell.TotalCount += _attemptIncrement
        If Cell.TotalCount >= IdleValue Then
            ReleasePendingRetry()
            Options = Options Or ExportOptions.Flag14
            RaiseEvent Failed(Me, EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Errors during disposal are swallowed so a tick handler never throws. Clearing the field
    ''' makes a repeat call do nothing.
    ''' </summary>
    Private Sub ReleasePendingActivation()
        Try
            If _createdStamp IsNot Nothing Then
                _createdStamp.Dispose()
                _createdStamp = Nothing
            End If
        Catch
        End Try
    End Sub
    Private Sub ReleasePendingRetry()
        Try
            If _pendingRetry IsNot Nothing Then
                _pendingRetry.Dispose()
                _pendingRetry = Nothing
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' With releaseFirst, one count is released before closing. If Release or Close throws, the
    ''' field keeps its value because the assignment is skipped.
    ''' </summary>
    Private Sub CloseCacheStream(ByVal releaseFirst As Boolean)
        Try
            If _cacheStream IsNot Nothing Then
                If releaseFirst = True Then
                    _cacheStream.Release(1)
                End If
                _cacheStream.Close()
                _cacheStream = Nothing
            End If
        Catch
        End Try
    End Sub

#Region "GUI Level"
    ''' <summary>
    ''' Reading the property runs CheckStatus first, so the first read can fill Options before it is
    ''' returned.
    ''' </summary>
    Public Overridable ReadOnly Property Status() As ExportOptions
        Get
            CheckStatus()
            Return Options
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no entry exists for kind or the stored value is not an Exception.
    ''' </summary>
    Public Function GetStoredException(ByVal kind As ExportOptions) As System.Exception
        If _errors.ContainsKey(kind) Then
            Return TryCast(_errors(kind), System.Exception)
        End If
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Evaluates only when Options equals Flag0 exactly; any other bit being set skips the
    ''' evaluation.
    ''' </summary>
    Friend Sub CheckStatus()
        If Options = ExportOptions.Flag0 Then
            EvaluateLicenseState()
        End If
    End Sub

#Region "Connection"
    Friend ReadOnly Property Cell() As UsageTracker
        Get
            If _counter Is Nothing Then
                _counter = CreateCounter()
            End If
            Return _counter
        End Get
    End Property

    ''' <summary>
    ''' Overridable so a subclass can supply its own tracker. If it returns Nothing, the next read
    ''' of Cell calls it again.
    ''' </summary>
    Friend Overridable Function CreateCounter() As UsageTracker
        Return New UsageTracker(Me)
    End Function
    Friend ReadOnly Property Tracker() As ValueStore
        Get
            If _tracker Is Nothing Then
                _tracker = CreateTracker()
            End If
            Return _tracker
        End Get
    End Property
    Friend Overridable Function CreateTracker() As ValueStore
        Return New ValueStore(Me)
    End Function

#End Region

#Region "License"

    ''' <summary>
    ''' An empty key yields MaxSeats. Otherwise a named field is read from the key and parsed as an
    ''' integer, and a missing field or a parse failure yields 0.
    ''' </summary>
    Public Overridable Function ParseRemoteCount(ByVal licenseKey As String) As Integer
        If TextUtilities.IsNullOrEmpty(licenseKey) Then Return MaxSeats
        Try
            Dim stLicData As String = ReadValue(licenseKey, ResourceStrings.DecodeString(27760))
            If stLicData IsNot Nothing Then Return Integer.Parse(stLicData)
        Catch
        End Try
        Return 0
    End Function
    Public Property Key() As String
        Set(ByVal value As String)
            _licenseKey = value
        End Set
        Get
            Return _licenseKey
        End Get
    End Property
    Public Property MachineId() As String
        Set(ByVal value As String)
            _machineId = value
        End Set
        Get
            Return _machineId
        End Get
    End Property
    ''' <summary>
    ''' Joins ProductCode2, the key and the machine id with the same separator. ActivateLicense,
    ''' IsLicenseValid and TrySaveState encrypt the result as their first parameter.
    ''' </summary>
    Private Function BuildSignaturePayload() As String
        Return ProductCode2 + ResourceStrings.DecodeString(27760) + _licenseKey + ResourceStrings.DecodeString(27760) + _machineId
    End Function

    ''' <summary>
    ''' Flag6 is set first and stays set unless a validated reply resets Options to None;
    ''' TrySaveState skips its post while Flag6 is set.
    ''' </summary>
    Private Sub ActivateLicense()
        Options = Options Or ExportOptions.Flag6
        Try
            Dim props() As String = New String() {ResourceStrings.DecodeString(28990), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(25934)}
            Dim parms() As String = New String() {Encrypt(BuildSignaturePayload()), Convert.ToBase64String(GetMachineIdBytes()), Host}
            Dim response As String = SendRequest(ResourceStrings.DecodeString(29048), props, parms)
            If TextUtilities.IsNullOrEmpty(response) = False Then
                response = Decrypt(response)
                If TextUtilities.IsNullOrEmpty(response) = False Then
                    ' A reply equal to Flag25's name is a status answer, not a record; it sets
                    ' Flag25 and nothing else changes.
                    If response = ExportOptions.Flag25.ToString() Then
                        Options = Options Or ExportOptions.Flag25
                    Else
                        Dim lic As New ActivationRecord(response, _location)
                        If lic IsNot Nothing Then
                            If lic.ValidateLicense2() Then
                                _isSaving = True
                                CopyFromCore(lic)
                                _isSaving = False
                                ' Resetting to None also clears Flag6 and any earlier outcome
                                ' bits.
                                Options = ExportOptions.None
                                Dim blnValid As Boolean = False
                                ' An offline record is saved only when HasConnection is True; any
                                ' other record is always saved.
                                If Me.IsOffline Then
                                    If Me.HasConnection Then blnValid = True
                                Else : blnValid = True
                                End If
                                If blnValid Then
                                    ' This exception is caught below and stored under Flag6, with
                                    ' the failed save's own error as its inner exception; Options
                                    ' stays None.
                                    If Not TrySave() Then Throw New System.Exception(ResourceStrings.DecodeString(29065), TryCast(_errors(ExportOptions.Flag0), System.Exception))
                                End If
                                Dim success As Boolean = DeleteRegistryKey()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag6) = ex
        End Try
    End Sub
    ''' <summary>
    ''' Sends the same request as ActivateLicense but changes no state. It returns True only when
    ''' the decrypted reply builds a record that passes ValidateLicense2. Exceptions from
    ''' SendRequest are not caught here.
    ''' </summary>
    Private Function IsLicenseValid() As Boolean
        Dim props() As String = New String() {ResourceStrings.DecodeString(28990), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(25934)}
        Dim parms() As String = New String() {Encrypt(BuildSignaturePayload()), Convert.ToBase64String(GetMachineIdBytes()), Host}
        Dim response As String = SendRequest(ResourceStrings.DecodeString(29048), props, parms)
        If TextUtilities.IsNullOrEmpty(response) = False Then
            response = Decrypt(response)
            If TextUtilities.IsNullOrEmpty(response) = False Then
                Dim lic As New ActivationRecord(response, _location)
                If lic IsNot Nothing Then
                    If lic.ValidateLicense2() Then Return True
                End If
            End If
        End If
        Return False
    End Function

#End Region

#Region "Control"

    ''' <summary>
    ''' Flag15 is set first and cleared only when the decrypted reply parses as True. A False reply,
    ''' an empty reply or any exception leaves it set. Text that is not a Boolean makes Parse throw,
    ''' and that exception is stored under Flag15.
    ''' </summary>
    Private Sub ApplyRevocationCheck()
        Options = Options Or ExportOptions.Flag15
        Try
            Dim props As String() = New String() {ResourceStrings.DecodeString(28990), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(25934)}
            Dim parms As String() = New String() {Encrypt(ProductCode2), Convert.ToBase64String(GetMachineIdBytes()), Host}
            Dim response As String = SendRequest(ResourceStrings.DecodeString(29239), props, parms)
            If TextUtilities.IsNullOrEmpty(response) = False Then
                response = Decrypt(response)
                If TextUtilities.IsNullOrEmpty(response) = False Then
                    If Boolean.Parse(response) Then Options = Options And Not ExportOptions.Flag15
                End If
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag15) = ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads and writes _isOffline, the same field TrySaveState checks.
    ''' </summary>
    Public Property IsRevoked() As Boolean
        Get
            Return _isOffline
        End Get
        Set(ByVal value As Boolean)
            _isOffline = value
        End Set
    End Property

    ''' <summary>
    ''' Posts only when StateFlags has both Flag8 and Flag12. With Flag26 it also needs
    ''' _allowOverride; without Flag26 but with Flag29 it needs _isOffline. It is skipped while
    ''' Options has Flag6. The reply is ignored and errors are stored under Flag18.
    ''' </summary>
    Friend Sub TrySaveState()
        If _isSaving Then Exit Sub
        Try
            ' Both bits must be present: StateFlags holding only Flag8 masks to Flag8 alone, which
            ' differs from the pair, so the method exits.
            If (StateFlags And (ObjectFlags.Flag8 Or ObjectFlags.Flag12)) <> (ObjectFlags.Flag8 Or ObjectFlags.Flag12) Then Exit Sub
            If (StateFlags And ObjectFlags.Flag26) <> 0 AndAlso _allowOverride = False Then Exit Sub
            If (StateFlags And ObjectFlags.Flag26) = 0 AndAlso (StateFlags And ObjectFlags.Flag29) <> 0 AndAlso _isOffline = False Then Exit Sub
            If (Options And ExportOptions.Flag6) <> 0 Then Exit Sub

            Dim props As String() = New String() {ResourceStrings.DecodeString(28990), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(25934)}
            Dim parms As String() = New String() {Encrypt(BuildSignaturePayload()), Convert.ToBase64String(GetMachineIdBytes()), Host}
            Dim response As String = SendRequest(ResourceStrings.DecodeString(29270), props, parms)
        Catch ex As Exception
            _errors(ExportOptions.Flag18) = ex
        End Try

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Same as the two-argument overload with an empty label.
    ''' </summary>
    Public Function FetchDescription(ByVal licenseKey As String) As Mode
        Return FetchDescription(licenseKey, String.Empty)
    End Function
    ''' <summary>
    ''' Returns Review when the key fails CheckKeyFormat. It returns Idle when a non-empty decrypted
    ''' reply is stored in LicensedTo, and Edit otherwise, including after an exception, which is
    ''' stored under Flag1.
    ''' </summary>
    Public Function FetchDescription(ByVal licenseKey As String, ByVal labelText As String) As Mode
        Try
            If Not CheckKeyFormat(licenseKey) Then Return Mode.Review
            Dim props As String() = New String() {ResourceStrings.DecodeString(29291), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(29304), ResourceStrings.DecodeString(25934)}
            Dim parms As String() = New String() {Encrypt(licenseKey), Convert.ToBase64String(GetMachineIdBytes()), Encrypt(labelText), Host}
            Dim response As String = SendRequest(ResourceStrings.DecodeString(29321), props, parms)
            response = Decrypt(response)
            If response IsNot Nothing AndAlso response.Length > 0 Then
                Me.LicensedTo = response : Return Mode.Idle
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag1) = ex
        End Try
        Return Mode.Edit
    End Function

    ''' <summary>
    ''' Returns True and sets LicensedTo only for a non-empty decrypted reply; exceptions are stored
    ''' under Flag0.
    ''' </summary>
    Public Function TrySetOwner(ByVal owner As String) As Boolean
        Try
            Dim props As String() = New String() {ResourceStrings.DecodeString(29350), ResourceStrings.DecodeString(25934)}
            Dim parms As String() = New String() {Encrypt(owner), Host}
            Dim response As String = SendRequest(ResourceStrings.DecodeString(29367), props, parms)
            response = Decrypt(response)
            If response IsNot Nothing AndAlso response.Length > 0 Then
                Me.LicensedTo = response : Return True
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try
        Return False
    End Function

#End Region

#Region "Config Web Service"

    ''' <summary>
    ''' Raises the event only when a handler is attached. SendRequest sets Method and ContentType
    ''' after this call, so a subscriber's changes to those two are overwritten.
    ''' </summary>
    Public Overridable Sub OnRequestPrepared(ByVal request As HttpWebRequest)
        If RequestPreparedEvent IsNot Nothing Then
            Dim args As New RequestEventArgs(request)
            RaiseEvent RequestPrepared(Me, args)
        End If
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)> _
    Public Function SendRequest(ByVal method As String, ByVal names() As String, ByVal values() As String) As String
        ' A missing or empty ServerUrl throws before any request is created.
        If Me.ServerUrl Is Nothing OrElse ServerUrl.Length = 0 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(29474))
        Dim uri As String = TextUtilities.CombinePathSegments(ServerUrl, method)
        Dim request As HttpWebRequest = CType(HttpWebRequest.Create(uri), HttpWebRequest)
        OnRequestPrepared(request)

        request.Method = ResourceStrings.DecodeString(29676)
        request.ContentType = ResourceStrings.DecodeString(29685)
        ' Names and values are paired in order, escaped and encoded as ASCII. ContentLength is set
        ' before the body is written, and an empty body is not written at all.
        Dim postData As String = TextUtilities.JoinEscapedPairs(names, values)
        Dim byteArray As Byte() = System.Text.Encoding.ASCII.GetBytes(postData)
        request.ContentLength = byteArray.Length
        If byteArray.Length > 0 Then
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Close()
        End If
        Dim response As WebResponse = Nothing
        Dim responseFromServer As String = Nothing
        Dim reader As StreamReader = Nothing
        Try
            ' The reader and response are closed in the Finally block even when reading or parsing
            ' throws.
            response = request.GetResponse()
            reader = New StreamReader(response.GetResponseStream())
            responseFromServer = reader.ReadToEnd()
            ' A non-empty body must be XML, and only the root element's InnerText is kept. A parse
            ' failure becomes a generic Exception with a stored message.
            If responseFromServer.Length > 0 Then
                Try
                    Dim doc As New XmlDocument()
                    doc.LoadXml(responseFromServer)
                    responseFromServer = doc.DocumentElement.InnerText
                Catch
                    Throw New Exception(ResourceStrings.DecodeString(29752))
                End Try
            End If
        Finally
            If reader IsNot Nothing Then reader.Close()
            If response IsNot Nothing Then response.Close()
        End Try
        ' A reply starting with the stored prefix becomes a PlacementException carrying the rest
        ' of the text. An empty reply is returned unchanged.
        If responseFromServer.StartsWith(ResourceStrings.DecodeString(29785)) Then
            Throw New PlacementException(responseFromServer.Substring(ResourceStrings.DecodeString(29785).Length))
        Else
            Return responseFromServer
        End If

    End Function

#End Region

End Class
End Namespace
