' Manages where the trial activation record lives (a file beside the executable, a registry value
' or isolated storage), holds the public key that drives text encryption, and runs the server
' exchanges for activation and updates. Storage locations are built lazily from the executable
' path or from StoredLicenseKey and cached in fields, so their value depends on the key present at
' the first read. EncryptText and DecryptText wrap the values sent to and received from
' SendRequest, tying every server call to CryptoKey and EncryptionMode. Most failures are recorded
' in Errors under LicenseStatus.Unknown rather than thrown.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Microsoft.Win32

Namespace Licensing
Partial Friend NotInheritable Class LicenseClient

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function DeleteActivation() As Boolean
        ' Stays False unless a file was really deleted, a registry value was removed or the
        ' isolated-storage file was opened; the outer catch returns whatever was reached before
        ' the failure.
        Dim result As Boolean = False
        Try
            ' The branches compare one ConfigKind value for equality, so at most one of them runs
            ' per call.
            If Me.ConfigKind = StorageKind.Disk Then
#If Not DEBUG OrElse POSTDEBUG Then
                ' In DEBUG builds without POSTDEBUG these inner Try blocks are compiled out, so
                ' exceptions fall through to the outer catch and land in Errors instead of being
                ' swallowed.
                Try
#End If
                    ' A missing file is not an error here; the method simply returns False.
                    If IO.File.Exists(Me.TrialFileName) Then
                        IO.File.Delete(Me.TrialFileName)
                        result = True
                    End If
#If Not DEBUG OrElse POSTDEBUG Then
                Catch
                End Try
#End If
            End If
            If Me.ConfigKind = StorageKind.Registry Then
                ' Registry mode does not delete anything; it only records an error and returns
                ' False.
                Me.Errors(LicenseStatus.Unknown) = New InvalidOperationException(EmbeddedText.ReadString(11396))
            End If
            If Me.ConfigKind = StorageKind.Any Then
                Dim rootKey As RegistryKey = Nothing
                Dim valueName As String = Nothing
                Dim keyName As String = Me.TrialRegistryKey
                ' Tries the configured key path, then each alternative from NextLocation until a
                ' deletion succeeds or NextLocation returns Nothing.
                Do
#If Not DEBUG OrElse POSTDEBUG Then
                    Try
#End If
                        ' Passing True creates the key if it is missing, so the open itself does
                        ' not fail for an absent key.
                        If Me.TryOpenRegistryKey(rootKey, valueName, keyName, True) Then
                            Using rootKey
                                ' The False argument makes DeleteValue silent when the value is
                                ' absent, so reaching this line counts as success and clears any
                                ' earlier error from a previous location.
                                rootKey.DeleteValue(valueName, False)
                                result = True
                                Me.Errors(LicenseStatus.Unknown) = Nothing
                            End Using
                        End If
#If Not DEBUG OrElse POSTDEBUG Then
                    Catch ex As Exception
                        ' Only the last failing location's exception survives, since each pass
                        ' overwrites the same Errors slot.
                        Me.Errors(LicenseStatus.Unknown) = ex
                    End Try
#End If
                    If result Then Exit Do
                    keyName = Me.NextLocation(keyName)
                Loop While keyName IsNot Nothing
            End If
            If Me.ConfigKind = StorageKind.Isolated_Storage Then
                Dim fileName As String = Me.TrialIsoFileName
                ' Braces are stripped from both ends, so a name such as "{abc}" becomes "abc"
                ' before it is used as a file name.
                fileName = fileName.Trim("{"c, "}"c)
#If Not DEBUG OrElse POSTDEBUG Then
                Try
#End If
                    ' The store is scoped to the current user and this assembly, so another user
                    ' or assembly sees a different file.
                    Using storage As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.Assembly Or IsolatedStorageScope.User, Nothing, Nothing)
                        ' FileMode.Create creates the file or truncates an existing one, leaving
                        ' it present with zero length.
                        Using isoStream = New IsolatedStorageFileStream(fileName, FileMode.Create, storage)
                            result = True
                        End Using
                    End Using
#If Not DEBUG OrElse POSTDEBUG Then
                Catch
                End Try
#End If
            End If
            If Me.ConfigKind = StorageKind.Memory Then
                Me.Errors(LicenseStatus.Unknown) = New InvalidOperationException(EmbeddedText.ReadString(11142))
            End If
            Return result
        Catch ex As Exception
            Me.Errors(LicenseStatus.Unknown) = ex
            Return result
        End Try
    End Function

    Private Function GetDefaultFilePath() As String
        Try
            ' Example: an executable at C:\App\tool.exe yields directory C:\App and name tool,
            ' giving C:\App\tool followed by a fixed suffix.
            Dim file As String = Application.ExecutablePath
            Dim filePart As String = Path.GetFileNameWithoutExtension(file)
            file = Path.GetDirectoryName(file)
            file = Path.Combine(file, filePart & EmbeddedText.ReadString(11513))
            Return file
        Catch ' ignore errors
        End Try
        ' An empty result makes the TrialFileName getter retry on its next read, because it treats
        ' empty like unset.
        Return String.Empty
    End Function

    Private Function BuildRegistryPath() As String
        Try
            ' The key name is derived from the stored license key, so each public key maps to its
            ' own registry path.
            Dim prefix As String = ArrayHelper.ToKeyName(Me.StoredLicenseKey)
            prefix = EmbeddedText.ReadString(11530) & prefix & EmbeddedText.ReadString(11553)
            Return prefix
        Catch ' ignore errors
        End Try
        Return String.Empty
    End Function

    Public Property TrialFileName() As String
        Get
            ' Lazy default: the path is computed once and cached; assigning an empty string
            ' through the setter restores the default on the next read.
            If Me.CachedFilePath Is Nothing OrElse Me.CachedFilePath.Length = 0 Then
                Me.CachedFilePath = Me.GetDefaultFilePath()
            End If
            Return Me.CachedFilePath
        End Get
        Set(ByVal value As String)
            Me.CachedFilePath = value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return Me.CustomerEmail
        End Get
        Set(ByVal value As String)
            Me.CustomerEmail = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True or throws; it never returns False, so callers only need the True branch plus
    ''' exception handling.
    ''' </summary>
    Private Function TryOpenRegistryKey(ByRef key As RegistryKey, ByRef valueName As String, ByVal keyPath As String, ByVal create As Boolean) As Boolean
        ' The backslash check runs on the full string before any value name is split off.
        Dim slashIndex As Integer = keyPath.LastIndexOf("\"c)
        If slashIndex = -1 Then Throw New Exception(EmbeddedText.ReadString(11584))
        ' Text after the last '@' becomes the value name; for "ROOT\Soft\App@Trial" the value name
        ' is "Trial" and the key path "ROOT\Soft\App". Without '@' the empty name addresses the
        ' key's default value.
        Dim atIndex As Integer = keyPath.LastIndexOf("@"c)
        If atIndex = -1 Then
            valueName = String.Empty
        Else
            valueName = keyPath.Substring(atIndex + 1)
            keyPath = keyPath.Substring(0, atIndex)
        End If
        ' Each hive accepts two prefix spellings; after a match a fixed number of leading
        ' characters is dropped (five here, four for Users) to leave the subkey path.
        If keyPath.StartsWith(EmbeddedText.ReadString(11746)) OrElse keyPath.StartsWith(EmbeddedText.ReadString(11755)) Then
            key = Registry.LocalMachine
            keyPath = keyPath.Substring(5)
        ElseIf keyPath.StartsWith(EmbeddedText.ReadString(11792)) OrElse keyPath.StartsWith(EmbeddedText.ReadString(11801)) Then
            key = Registry.ClassesRoot
            keyPath = keyPath.Substring(5)
        ElseIf keyPath.StartsWith(EmbeddedText.ReadString(11836)) OrElse keyPath.StartsWith(EmbeddedText.ReadString(11845)) Then
            key = Registry.CurrentUser
            keyPath = keyPath.Substring(5)
        ElseIf keyPath.StartsWith(EmbeddedText.ReadString(11880)) OrElse keyPath.StartsWith(EmbeddedText.ReadString(11887)) Then
            key = Registry.Users
            keyPath = keyPath.Substring(4)
        Else
            ' Any path not starting with one of the recognised prefixes is rejected, including the
            ' other registry hives.
            Throw New Exception(EmbeddedText.ReadString(11908))
        End If
        ' create opens the key writable, making it if needed; otherwise the key is opened
        ' read-only.
        If create Then
            key = key.CreateSubKey(keyPath)
        Else
            key = key.OpenSubKey(keyPath, False)
        End If
        If key Is Nothing Then Throw New Exception(EmbeddedText.ReadString(12084))
        Return True
    End Function

    Public Property TrialRegistryKey() As String
        Get
            ' The value is cached in CompanyName; an empty or Nothing value triggers a rebuild
            ' from the stored key.
            If Me.CompanyName Is Nothing OrElse Me.CompanyName.Length = 0 Then
                Me.CompanyName = Me.BuildRegistryPath()
            End If
            Return Me.CompanyName
        End Get
        Set(ByVal value As String)
            Me.CompanyName = value
        End Set
    End Property

    Public Property TrialIsoFileName() As String
        Get
            ' The value is cached in ProductVersion and rebuilt from the stored key name when
            ' empty.
            If Me.ProductVersion Is Nothing OrElse Me.ProductVersion.Length = 0 Then
                Me.ProductVersion = Me.GetStoredKeyText()
            End If
            Return Me.ProductVersion
        End Get
        Set(ByVal value As String)
            Me.ProductVersion = value
        End Set
    End Property

    Private Function GetStoredKeyText() As String
        Try
            Dim prefix As String = ArrayHelper.ToKeyName(Me.StoredLicenseKey)
            Return prefix
        Catch ' ignore errors
        End Try
        Return String.Empty
    End Function

    Public Property PublicKey() As String
        Get
            Return Me.StoredLicenseKey
        End Get
        Set(ByVal value As String)
            ' Null or empty keys are rejected before any state changes, so a bad argument leaves
            ' the current key intact.
            If ArrayHelper.IsNullOrEmpty(value) Then Throw New ArgumentException(EmbeddedText.ReadString(12252))
            ' All license and activation state is cleared first, so any key assignment starts from
            ' a clean slate even if decoding fails afterwards.
            Me.Mode = LicenseStatus.Unknown
            Me.ActivationState = ActivationState.Unknown
            Me.ClearState()
            Me.Errors.Clear()
            Try
                If value Is Nothing Then value = String.Empty
                value = value.Trim()
                ' A string that is not valid Base64 throws here and is wrapped by the catch below.
                Dim keyBytes As Byte() = Convert.FromBase64String(value)
                If Not ArrayHelper.IsNullOrEmpty(keyBytes) Then
                    ' Byte order is adjusted only when the key is not plain; SwapKeyBytes wins
                    ' over ReverseKeyBytes when both are set.
                    If Not Me.KeyIsPlain Then
                        If Me.SwapKeyBytes Then
                            ArrayHelper.SwapBytes(keyBytes)
                        ElseIf Me.ReverseKeyBytes Then
                            Array.Reverse(keyBytes)
                        End If
                    End If
                    Me.CryptoKey = keyBytes
                    ' The trimmed text is stored only when it decoded to at least one byte,
                    ' keeping StoredLicenseKey and CryptoKey in step.
                    Me.StoredLicenseKey = value
                End If
                If Not Me.IsValidated() Then Me.Reset()
            Catch ex As Exception
                ' On failure CryptoKey is cleared, but StoredLicenseKey keeps whatever it held
                ' before.
                Me.CryptoKey = Nothing
                Throw New Exception(EmbeddedText.ReadString(12329), ex)
            End Try
        End Set
    End Property

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function Activate(ByVal licenseKey As String, ByVal uniqueCode As String) As Boolean
        Return Me.Activate(licenseKey, uniqueCode, ValidationOptions.Default)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function Activate(ByVal licenseKey As String, ByVal uniqueCode As String, ByVal options As ValidationOptions) As Boolean
        Dim form As New ActivationForm(Me)
        form.LicenseKey = licenseKey
        form.UniqueCode = uniqueCode
        form.Options = options
        ' The result is whatever the dialog reports; the form is given this client and carries the
        ' key, code and options.
        Return form.ShowActivationDialog()
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function Activate(ByVal form As ActivationForm) As Boolean
        Return form.ShowActivationDialog()
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub Reset2()
        Me.UpdateOptions.Reset2()
    End Sub

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function CheckActivationState2() As Boolean
        Dim state As Boolean = Me.IsValidated()
        If Me.ActivationState <> ActivationState.Trial Then Return True
        ' Non-trial states always pass; a trial passes only when the Layout permission bit is set
        ' in Flags.
        Return Not ((Me.Flags And Permissions.Layout) = 0)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function HasPersistentFlag() As Boolean
        Return Not ((Me.Status And LicenseStatus.Persistent) = 0)
    End Function

    Public Property Encryption() As ToggleMode
        Get
            Return Me.EncryptionMode
        End Get
        Set(ByVal value As ToggleMode)
            Me.EncryptionMode = value
            ' Changing the mode also marks the client as activated.
            Me.IsActivated = True
        End Set
    End Property

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function EncryptText(ByVal text As String) As String
        ' Auto mode passes text through unchanged, so both ends must use the same mode for a round
        ' trip.
        If Me.EncryptionMode = ToggleMode.Auto Then Return text
        If ArrayHelper.IsNullOrEmpty(text) Then Return String.Empty
        Dim data As Byte() = Encoding.UTF8.GetBytes(text)
        If Me.EncryptionMode = ToggleMode.Strong Then
            ' Strong mode prepends a digest of the plain bytes to the ciphertext; DecryptText
            ' later reads the first 16 bytes of this output as that digest.
            Dim digest As Byte() = CryptoHelper.HashBytes(data, 32771UI)
            Dim cipher As Byte() = CipherProvider.Encrypt(data, Me.CryptoKey)
            Dim combined As Byte() = ArrayHelper.Concat(New Byte()() {digest, cipher})
            Return Convert.ToBase64String(combined)
        End If
        ' Scramble works in place; since DecryptText applies the same call, the round trip relies
        ' on Scramble undoing itself.
        ArrayHelper.Scramble(data)
        Return Convert.ToBase64String(data)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function DecryptText(ByVal text As String) As String
        If Me.EncryptionMode = ToggleMode.Auto Then Return text
        If ArrayHelper.IsNullOrEmpty(text) Then Return String.Empty
        Dim result As String = Nothing
        Dim data As Byte() = Convert.FromBase64String(text)
        If Me.EncryptionMode = ToggleMode.Strong Then
            Dim digest As Byte() = Nothing
            Dim cipher As Byte() = Nothing
            ' The first 16 bytes are taken as the digest and the rest as ciphertext, matching the
            ' layout built by EncryptText.
            ArrayHelper.Split(data, digest, cipher, 16)
            Dim plain As Byte() = CipherProvider.Decrypt(cipher, Me.CryptoKey)
            Dim check As Byte() = CryptoHelper.HashBytes(plain, 32771UI)
            ' Only the first 16 bytes are compared, so decryption succeeds only when the digest of
            ' the decrypted bytes matches the stored one; otherwise an exception is thrown.
            If ArrayHelper.AreEqual(digest, 0, check, 0, 16) Then
                result = Encoding.UTF8.GetString(plain, 0, plain.Length)
            Else
                Throw New Exception(EmbeddedText.ReadString(12471))
            End If
            Return result
        End If
        ArrayHelper.Scramble(data)
        Return Encoding.UTF8.GetString(data, 0, data.Length)
    End Function

    Friend Shared Function IsValidSerial(ByVal serial As String) As Boolean
        If serial Is Nothing Then Return False
        ' Two separator strings are removed first, so formatting characters do not count toward
        ' the length.
        serial = serial.Replace(EmbeddedText.ReadString(7326), String.Empty)
        serial = serial.Replace(EmbeddedText.ReadString(12542), String.Empty)
        ' Exactly 31 characters must remain, and TextToBytes must then produce a non-null array.
        If serial.Length <> 31 Then Return False
        Dim data As Byte() = ArrayHelper.TextToBytes(serial)
        If data Is Nothing Then Return False
        Return True
    End Function

    Public Shared Function ValidateSerial(ByVal serial As String) As Boolean
        Return IsValidSerial(serial)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function IsLevelAllowed(ByVal level As AlgorithmKind, ByVal over As Boolean) As Boolean
        ' An uninitialised client gets one validation attempt; if that fails nothing is allowed.
        If Not Me.IsInitialized Then If Not Me.IsValidated() Then Return False
        If Me.AlgorithmKind = AlgorithmKind.None Then Return False
        ' Flag overlap allows the level. Without overlap, over compares numerically: AlgorithmKind
        ' 4 against level 2 gives True, against level 8 False.
        If (Me.AlgorithmKind And level) = 0 Then
            If over Then Return (Me.AlgorithmKind > level)
            Return False
        End If
        Return True
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function IsFeatureEnabled(ByVal feature As Integer) As Boolean
        Return Me.IsFeatureEnabled(feature, False)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function IsFeatureEnabled(ByVal feature As Integer, ByVal flag As Boolean) As Boolean
        If Not Me.IsInitialized Then If Not Me.IsValidated() Then Return False
        If Me.Hash Is Nothing Then Return False
        ' Features are numbered from 1. Feature 10 becomes 9, so index 1 and sub_index 1, testing
        ' mask 2 in Hash(1).
        Try : feature -= 1
            Dim index As Integer = feature \ 8
            Dim sub_index As Integer = feature Mod 8
            ' Feature numbers beyond the hash length count as disabled rather than failing.
            If index >= Me.Hash.Length Then Return False
            Dim b As Boolean = (Me.Hash(index) And (1 << sub_index)) > 0
            If b Then Return b
            ' With flag set, a higher value anywhere counts: the byte exceeding the mask, e.g.
            ' Hash(1) = 4 against mask 2, or any nonzero later byte.
            If flag Then
                Dim m As Integer = 1 << sub_index
                If Me.Hash(index) > m Then Return True
                For i As Integer = index + 1 To Me.Hash.Length - 1
                    If Not Me.Hash(i) = 0 Then Return True
                Next
            End If
        Catch
        End Try
        Return False
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function RequestOnlineActivation(ByVal scriptName As String, ByVal parameters As String) As Boolean

        ' A missing script name throws outside the try, so it reaches the caller instead of
        ' Errors.
        If scriptName Is Nothing Then Throw New ArgumentNullException(EmbeddedText.ReadString(12545))
        If parameters Is Nothing Then parameters = String.Empty
        Dim value As Boolean = False
        Try

            Dim names As String()
            Dim values As String()
            Dim result As String
            names = {EmbeddedText.ReadString(12545), EmbeddedText.ReadString(10154), EmbeddedText.ReadString(9863), EmbeddedText.ReadString(6781)}
            ' Script name and parameters are encrypted; machine id and AdminContact go unchanged.
            values = {Me.EncryptText(scriptName),
                    Me.EncryptText(parameters),
                    Me.GetMachineId(),
                    Me.AdminContact
                   }
            result = Me.SendRequest(EmbeddedText.ReadString(12568), names, values)
            result = Me.DecryptText(result)
            If result IsNot Nothing Then
                If result.Length > 0 Then
                    ' Any non-empty decrypted reply counts as success and is kept in CurrentEmail.
                    Me.CurrentEmail = result
                    Return True
                End If
            End If

        Catch ex As Exception
            Me.Errors(LicenseStatus.Unknown) = ex
        End Try
        ' Only reached when the reply was empty, Nothing or the exchange failed.
        Return value
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function QueryLicenseInfo(ByVal scriptName As String) As String

        If scriptName Is Nothing Then Throw New ArgumentNullException(EmbeddedText.ReadString(12545))

        Dim result As String

        Try
            Dim names As String() = {EmbeddedText.ReadString(12545), EmbeddedText.ReadString(6781)}
            Dim values As String() = {Me.EncryptText(scriptName),
                                        Me.AdminContact
                                       }
            Dim encodedResult As String = Me.SendRequest(EmbeddedText.ReadString(12611), names, values)
            ' Unlike the other requests, an empty decrypted reply is returned as-is; only
            ' exceptions produce Nothing.
            result = Me.DecryptText(encodedResult)
        Catch ex As Exception
            Me.Errors(LicenseStatus.Unknown) = ex
            Return Nothing
        End Try

        Return result
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use the UpdateLicense method instead.")>
    Public Function UpdateLicenseLegacy(ByVal uniqueCode As String) As Boolean
        ' A missing unique code is sent as an encrypted empty string rather than rejected.
        If uniqueCode Is Nothing Then uniqueCode = String.Empty
        Dim value As Boolean = False
        Try
            Dim names As String() = {EmbeddedText.ReadString(9840), EmbeddedText.ReadString(10154), EmbeddedText.ReadString(9863), EmbeddedText.ReadString(6781)}
            Dim values As String() = {Me.EncryptText(Me.ActivationKey),
                                        Me.EncryptText(uniqueCode),
                                        Me.GetMachineId(),
                                        Me.AdminContact
                                       }
            Dim result As String = Me.SendRequest(EmbeddedText.ReadString(12652), names, values)
            result = Me.DecryptText(result)
            If result IsNot Nothing Then
                If result.Length > 0 Then
                    Me.CurrentEmail = result
                    Return True
                End If
            End If
        Catch ex As Exception
            Me.Errors(LicenseStatus.Unknown) = ex
        End Try
        Return value
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function UpdateLicense(ByVal uniqueCode As String) As Boolean
        If uniqueCode Is Nothing Then uniqueCode = String.Empty
        Dim value As Boolean = False
        Try
            Dim names As String() = {EmbeddedText.ReadString(9840), EmbeddedText.ReadString(10154), EmbeddedText.ReadString(9863), EmbeddedText.ReadString(6781)}
            Dim values As String() = {Me.EncryptText(Me.ActivationKey),
                                        Me.EncryptText(uniqueCode),
                                        Me.GetMachineId(),
                                        Me.AdminContact
                                       }
            Dim result As String = Me.SendRequest(EmbeddedText.ReadString(12677), names, values)
            result = Me.DecryptText(result)
            If result IsNot Nothing Then
                If result.Length > 0 Then
                    ' Unlike UpdateLicenseLegacy, a reply equal to the current ActivationKey
                    ' counts as no update and returns False.
                    If Me.ActivationKey <> result Then
                        Me.CurrentEmail = result
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Me.Errors(LicenseStatus.Unknown) = ex
        End Try
        Return value
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function ToBase64(ByVal data As Byte()) As String
        Return Convert.ToBase64String(data)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function FromBase64(ByVal text As String) As Byte()
        Return Convert.FromBase64String(text)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function BytesToHex(ByVal data As Byte()) As String
        ' Delegates to ArrayHelper.BytesToText, the counterpart of ParseSerial.
        Return ArrayHelper.BytesToText(data)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function ParseSerial(ByVal text As String) As Byte()
        Return ArrayHelper.TextToBytes(text)
    End Function

    ''' <summary>
    ''' Turns Base64 into the text form produced by BytesToHex, returning Nothing instead of
    ''' throwing on bad input.
    ''' </summary>
    Public Function Base64ToText(ByVal text As String) As String
        Dim result As String = Nothing
        Try
            Dim data As Byte() = Convert.FromBase64String(text)
            If data IsNot Nothing Then
                result = ArrayHelper.BytesToText(data)
            End If
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Inverse direction of Base64ToText: parses the text form and re-encodes it as Base64, with
    ''' Nothing for unparsable text.
    ''' </summary>
    Public Function SerialToBase64(ByVal text As String) As String
        Dim result As String = Nothing
        Try
            Dim data As Byte() = ArrayHelper.TextToBytes(text)
            If data IsNot Nothing Then
                result = Convert.ToBase64String(data)
            End If
        Catch
        End Try
        Return result
    End Function

End Class
End Namespace
