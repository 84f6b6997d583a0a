Imports System.Reflection

Namespace Licensing
Partial Friend NotInheritable Class LicenseClient

    Friend Function IsExpectedAssembly() As Boolean
        Try

            CaptureCallerAssembly()

            If HostAssembly Is Nothing Then
                Throw New Exception(EmbeddedText.ReadString(&H246B))
            End If

            ' ### get name of assembly
            Dim name As AssemblyName = HostAssembly.GetName()

            ' ### check assembly name
            Return MatchesAssemblyName(name)
        Catch ex As Exception
            Errors(LicenseStatus.AssemblyNameCheck) = ex
        End Try

        Return False
    End Function

    Friend Function MatchesAssemblyName(ByVal name As AssemblyName) As Boolean
        If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.Name) <> 0 Then
            If name.Name <> AssemblyId.Name Then Return False
        End If

        If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.Major) <> 0 Then
            If name.Version.Major <> AssemblyId.Version.Major Then Return False
        End If

        If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.Minor) <> 0 Then
            If name.Version.Minor <> AssemblyId.Version.Minor Then Return False
        End If

        If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.Build) <> 0 Then
            If name.Version.Build <> AssemblyId.Version.Build Then Return False
        End If

        If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.Revision) <> 0 Then
            If name.Version.Revision <> AssemblyId.Version.Revision Then Return False
        End If

        If (AssemblyNameFlagsValue And AssemblyNameFlagsValue.PublicKeyToken) <> 0 Then
            If Not ArrayHelper.RangeEquals(name.GetPublicKeyToken(), 0, AssemblyId.GetPublicKeyToken(), 0, 8) Then Return False
        End If

        Return True
    End Function

    Friend Function IsAssemblyFileTrusted() As Boolean
        Try

            CaptureCallerAssembly()

            If HostAssembly Is Nothing Then
                Throw New Exception(EmbeddedText.ReadString(&H251F))
            End If

            ' ### get public key
            Dim publickey As Byte() = HostAssembly.GetName().GetPublicKey()
            If ArrayHelper.IsNullOrEmpty(publickey) Then
                Throw New Exception(EmbeddedText.ReadString(&H25ED))
            End If

            ' ### get location
            Dim location As String = HostAssembly.Location

            ' ### check file
            Return VerifyAssemblyFile(location)
        Catch ex As Exception
            Errors(LicenseStatus.AssemblyFileCheck) = ex
        End Try

        Return False
    End Function

    Private Shared Function IsRuntimeTypePresent() As Boolean
        Return (Not Type.[GetType](EmbeddedText.ReadString(&H2628)) Is Nothing)
    End Function

    Friend Shared Function VerifyAssemblyFile(ByVal [file] As String) As Boolean
        Try
            If [file] Is Nothing OrElse [file].Length = 0 Then Return True

            If Environment.Version.Major >= 4 AndAlso Not IsRuntimeTypePresent() Then
                Return FallbackVerifier.Verify([file])
            Else
                Dim result As Boolean = False
                Dim value As Boolean = DisplayInfo.Check([file], True, result)

                If Not result Then
                    Return False
                Else
                    Return value
                End If
            End If
        Catch ex As DllNotFoundException
            Return True
        End Try
    End Function

    Friend Function IsSelfVerified() As Boolean
        Try
            ' ### this assembly
            Dim reference As Assembly = GetType(LicenseClient).Assembly
            Dim name As AssemblyName = reference.GetName()

            ' ### check name
            If name.Name <> EmbeddedText.ReadString(&H2641) Then Return True

            ' ### get public key token
            Dim publicKeyToken As Byte() = name.GetPublicKeyToken()
            If ArrayHelper.IsNullOrEmpty(publicKeyToken) Then Return False
            If Not ArrayHelper.RangeEquals(publicKeyToken, 0, _secretBytes, 0, _secretBytes.Length) Then Return False

            ' ### check file
            Dim [file] As String = reference.Location
            Return VerifyAssemblyFile([file])
        Catch ex As Exception
            Errors(LicenseStatus.SelfCheck) = ex
        End Try

        Return False
    End Function


#Region "Events"


    Friend Sub HandleRefreshTick(ByVal sender As Object, ByVal e As EventArgs)
        ReleaseRefreshTimer()
        Mode = Mode Or LicenseStatus.Refreshed

        RaiseEvent Refreshed(Me, EventArgs.Empty)
    End Sub

    Friend Sub HandleUsageTick(ByVal sender As Object, ByVal e As EventArgs)
        UsageCounter.Counter += ProtocolVersion

        If UsageCounter.Counter >= IdleTimeoutValue Then

            ' ### stop timer
            ReleaseUsageTimer()
            Mode = Mode Or LicenseStatus.LimitReached

            ' ### raise event
            RaiseEvent LimitReached(Me, EventArgs.Empty)
        End If
    End Sub


#Region "Message"


    Public Event Refreshed As EventHandler

    Private Sub ReleaseRefreshTimer()
        Try
            If _primaryHandle IsNot Nothing Then
                _primaryHandle.Stop()
                _primaryHandle = Nothing
            End If
        Catch
        End Try
    End Sub

#End Region

#Region "Update"


    Public Event LimitReached As EventHandler

    Private Sub ReleaseUsageTimer()
        Try
            If _requestChannel IsNot Nothing Then
                _requestChannel.Stop()
                _requestChannel = Nothing
            End If
        Catch
        End Try
    End Sub

#End Region


    Private Sub CloseStream(ByVal remove As Boolean)
        Try
            If _instanceGate IsNot Nothing Then
                If remove Then
                    Dim result As Integer = _instanceGate.Release(1)
                End If
                _instanceGate.Close()
                _instanceGate = Nothing
            End If
        Catch
        End Try
    End Sub

#End Region


    Public ReadOnly Property CurrentStatus() As LicenseStatus
        Get
            ResolveUnsetStatus()

            Return Mode
        End Get
    End Property

    Public Function GetErrorFor(ByVal id As LicenseStatus) As Exception
        If Errors.ContainsKey(id) Then Return TryCast(Errors(id), Exception)
        Return Nothing
    End Function

    Friend Sub ResolveUnsetStatus()
        If Mode = LicenseStatus.Unset Then
            Dim status As LicenseStatus = EvaluateLicense()
        End If
    End Sub

    Friend ReadOnly Property UsageCounter() As UsageTracker
        Get
            If Child Is Nothing Then
                Child = CreateUsageCounter()
            End If
            Return Child
        End Get
    End Property

    Friend Function CreateUsageCounter() As UsageTracker
        Return New UsageTracker(Me)
    End Function


    Friend ReadOnly Property TickWatcher() As SettingsStore
        Get
            If Sibling Is Nothing Then
                Sibling = CreateTickWatcher()
            End If
            Return Sibling
        End Get
    End Property

    Friend Function CreateTickWatcher() As SettingsStore
        Return New SettingsStore(Me)
    End Function


    Public Function ParseCount(ByVal beta As String) As Integer
        ' ### check
        If ArrayHelper.IsNullOrEmpty(beta) Then Return DefaultCount

        ' ### safe getting value
        Try
            Dim value As String = ExtractValue(beta, EmbeddedText.ReadString(&H21A2))
            If value IsNot Nothing Then Return Integer.Parse(value)
        Catch
        End Try

        Return 0
    End Function

    Public Property ErrorText() As String
        Get
            Return LastErrorMessage
        End Get
        Set(value As String)
            LastErrorMessage = value
        End Set
    End Property

    Public Property Product() As String
        Get
            Return ProductCode
        End Get

        Set(ByVal value As String)
            ProductCode = value
        End Set
    End Property

    Private Function BuildKeyString() As String
        Return Me.ActivationKey & EmbeddedText.ReadString(&H21A2) & Me.LastErrorMessage & EmbeddedText.ReadString(&H21A2) & Me.ProductCode
    End Function

    Private Sub RunRegistrationCheck()
        ' ### start license
        Mode = Mode Or LicenseStatus.Registration

        Try
            ' ### set parameters
            Dim args As String() = New String() {EmbeddedText.ReadString(&H2670), EmbeddedText.ReadString(&H2687), EmbeddedText.ReadString(&H1A7D)}
            Dim value As String() = New String() {EncryptText(BuildKeyString()), Convert.ToBase64String(GetMachineIdBytes()), AdminContact}

            ' ### receive answer
            Dim content As String = SendRequest(EmbeddedText.ReadString(&H26AA), args, value)

            ' ### check content
            If Not ArrayHelper.IsNullOrEmpty(content) Then
                ' ### decrypt content
                content = DecryptText(content)

                If Not ArrayHelper.IsNullOrEmpty(content) Then
                    ' ### check status
                    If content = LicenseStatus.Revoked.ToString() Then

                        ' ### check status
                        Mode = Mode Or LicenseStatus.Revoked
                    Else

                        ' ### init license data
                        Dim data As New LicenseClient(content, StoredLicenseKey)
                        If data IsNot Nothing Then

                            ' ### init license
                            If data.IsValidated() Then

                                ' ### passthru data
                                _isRenewalPending = True
                                CopyAll(data)
                                _isRenewalPending = False

                                ' ### check status
                                Mode = LicenseStatus.Registered

                                ' ### save required?
                                Dim saveRequired As Boolean = False
                                If IsTemporary Then
                                    If HasSerial Then
                                        saveRequired = True
                                    End If
                                Else
                                    saveRequired = True
                                End If

                                ' ### save license
                                If saveRequired Then
                                    If Not TrySave() Then Throw New Exception(EmbeddedText.ReadString(&H26BB), TryCast(Errors(LicenseStatus.Unset), Exception))
                                End If

                                Dim result As Boolean = CommitLicense()
                            End If

                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            Errors(LicenseStatus.Registration) = ex
        End Try
    End Sub

    Private Function ValidateRegistration() As Boolean
        ' ### set parameters
        Dim args As String() = New String() {EmbeddedText.ReadString(&H2670), EmbeddedText.ReadString(&H2687), EmbeddedText.ReadString(&H1A7D)}
        Dim value As String() = New String() {EncryptText(BuildKeyString()), Convert.ToBase64String(GetMachineIdBytes()), AdminContact}

        ' ### receive answer
        Dim content As String = SendRequest(EmbeddedText.ReadString(&H26AA), args, value)

        ' ### check content
        If ArrayHelper.IsNullOrEmpty(content) Then Return False

        ' ### decrypt content
        content = DecryptText(content)

        If ArrayHelper.IsNullOrEmpty(content) Then Return False


        ' ### init license data
        Dim data As New LicenseClient(content, StoredLicenseKey)
        If data Is Nothing Then Return False

        ' ### init license
        If data.IsValidated() Then Return True

        Return False
    End Function

    Private Sub ApplyRemoteOverride()
        ' ### start sequence
        Mode = Mode Or LicenseStatus.RemoteOverride

        Try
            ' ### set parameters
            Dim args As String() = New String() {EmbeddedText.ReadString(&H2670), EmbeddedText.ReadString(&H2687), EmbeddedText.ReadString(&H1A7D)}
            Dim value As String() = New String() {EncryptText(ActivationKey), Convert.ToBase64String(GetMachineIdBytes()), AdminContact}

            ' ### receive answer
            Dim content As String = SendRequest(EmbeddedText.ReadString(&H2769), args, value)

            ' ### check content
            If Not ArrayHelper.IsNullOrEmpty(content) Then
                ' ### decrypt content
                content = DecryptText(content)

                If Not ArrayHelper.IsNullOrEmpty(content) Then
                    ' ### convert content
                    If Boolean.Parse(content) Then

                        ' ### reset status
                        Mode = Mode And Not LicenseStatus.Restricted
                    End If
                End If
            End If
        Catch ex As Exception
            Errors(LicenseStatus.RemoteOverride) = ex
        End Try
    End Sub


    Public Property IsOffline() As Boolean
        Get
            Return _isOffline
        End Get
        Set(ByVal value As Boolean)
            _isOffline = value
        End Set
    End Property


#Region "Refresh"


    Friend Sub CheckActivationState()
        If _isRenewalPending Then Return

        Try
            If (Flags And (Permissions.Lock Or Permissions.Temp)) <> (Permissions.Lock Or Permissions.Temp) Then Return
            If (Flags And Permissions.Tag) <> 0 AndAlso Not _isStopRequested Then Return
            If (Flags And Permissions.Tag) = 0 AndAlso (Flags And Permissions.Split) <> 0 AndAlso Not _isOffline Then Return

            ' ### check license status
            If (Mode And LicenseStatus.Registration) <> 0 Then Return

            Dim args As String() = New String() {EmbeddedText.ReadString(&H2670), EmbeddedText.ReadString(&H2687), EmbeddedText.ReadString(&H1A7D)}
            Dim value As String() = New String() {EncryptText(Me.BuildKeyString()), Convert.ToBase64String(GetMachineIdBytes()), AdminContact}
            Dim content As String = SendRequest(EmbeddedText.ReadString(&H2788), args, value)
        Catch ex As Exception
            Errors(LicenseStatus.ActivationCheck) = ex
        End Try
    End Sub

#End Region


#Region "Activation"


    Public Function Activate(ByVal content As String) As ActivationResult
        Return Activate2(content, String.Empty)
    End Function

    Public Function Activate2(ByVal content As String, ByVal subject As String) As ActivationResult
        Try
            ' ### check serial
            If Not ValidateSerial(content) Then Return ActivationResult.InvalidSerial

            ' ### set parameters
            Dim args As String() = New String() {EmbeddedText.ReadString(&H279D), EmbeddedText.ReadString(&H2687), EmbeddedText.ReadString(&H27AA), EmbeddedText.ReadString(&H1A7D)}
            Dim value As String() = New String() {EncryptText(content), Convert.ToBase64String(GetMachineIdBytes()), EncryptText(subject), AdminContact}

            ' ### receive answer
            Dim output As String = SendRequest(EmbeddedText.ReadString(&H27BB), args, value)

            ' ### decrypt content
            output = DecryptText(output)

            If output IsNot Nothing Then
                If output.Length > 0 Then Me.ResponseText = output : Return ActivationResult.Success
            End If
        Catch ex As Exception
            Errors(LicenseStatus.Activation) = ex
        End Try

        Return ActivationResult.Failed
    End Function

#End Region

    Public Event _requestCompleted As RequestCompletedHandler

    Public Function TryRefresh(ByVal Internet As String) As Boolean
        Try
            ' ### set parameters
            Dim args As String() = New String() {EmbeddedText.ReadString(&H27D8), EmbeddedText.ReadString(&H1A7D)}
            Dim value As String() = New String() {EncryptText(Internet), AdminContact}

            ' ### receive answer
            Dim output As String = SendRequest(EmbeddedText.ReadString(&H27E9), args, value)

            ' ### decrypt content
            output = DecryptText(output)

            If output IsNot Nothing Then
                If output.Length > 0 Then
                    Me.ResponseText = output : Return True
                End If
            End If
        Catch ex As Exception
            Errors(LicenseStatus.Unset) = ex
        End Try

        Return False
    End Function


End Class
End Namespace
