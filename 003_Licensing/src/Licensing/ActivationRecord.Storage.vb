' Removes, locates and checks a stored license, and talks to an online service about it.
' ClearLicense picks one store from StorageType: a file beside the executable, a registry value,
' or an isolated-storage file. The paths for these stores are built lazily by the LicenseFilePath,
' ContactEmail and ProductCode getters. Setting ActivationCode decodes and installs the key blob,
' which Encrypt and Decrypt then use for the protected fields that the activation requests send.
' Failures are mostly recorded in _errors under ExportOptions.Flag0 rather than thrown, so callers
' read that slot after a False or Nothing result.
Option Strict Off
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

Namespace Licensing
Partial Friend Class ActivationRecord

#Region " Methods "

    '' <summary>
    '' Removes the stored license.
    '' </summary>
    '' <returns>True if succeeds, false if fails</returns>
    <PreserveSig()> _
    Public Overridable Function ClearLicense() As Boolean
        ' Stays False unless a branch actually removes or truncates the license, so every failure
        ' and unsupported store type returns False.
        Dim wasDeleted As Boolean = False

        Try
            Select Case Me.StorageType
                Case Phase.Reading
                    Try
                        ' Any I/O or permission failure in this branch is swallowed, so the result
                        ' is simply False with no error recorded.
                        If File.Exists(Me.LicenseFilePath) Then
                            File.Delete(Me.LicenseFilePath)
                            wasDeleted = True
                        End If
                    Catch
                        '/ We ignore the error, might because no rights.
                    End Try
                Case Phase.Committing
                    ' This store type is rejected and only an error is recorded; nothing is
                    ' removed.
                    _errors(ExportOptions.Flag0) = New InvalidOperationException(ResourceStrings.DecodeString(30546))
                Case Phase.Writing
                    Dim licenseKey As RegistryKey = Nothing
                    Dim licenseValue As String = Nothing

                    '/ Try to open the license value with successive candidate keys until it is deleted.
                    Dim key As String = Me.ContactEmail
                    Do
                        Try
                            ' Passing True makes OpenRegistryKey use CreateSubKey, so a missing
                            ' key is created rather than reported. Any failure moves the loop on
                            ' to the next candidate path.
                            If Me.OpenRegistryKey(licenseKey, licenseValue, key, True) Then
                                ' The Using disposes the subkey that OpenRegistryKey returned
                                ' through licenseKey.
                                Using licenseKey
                                    ' With throwOnMissingValue set to False, an absent value does
                                    ' not throw, so the first path that opens counts as deleted
                                    ' even if nothing was stored there.
                                    licenseKey.DeleteValue(licenseValue, False)
                                    wasDeleted = True
                                    ' A successful delete clears any error recorded by earlier
                                    ' candidates in this loop.
                                    _errors(ExportOptions.Flag0) = Nothing
                                End Using
                            End If
                        Catch ex As Exception
                            _errors(ExportOptions.Flag0) = ex
                        End Try

                        If wasDeleted Then
                            Exit Do
                        Else
                            ' The loop ends when a delete succeeds or when GetNextCandidate
                            ' returns Nothing; only the last candidate's exception remains in
                            ' _errors.
                            key = Me.GetNextCandidate(key)
                        End If
                    Loop Until key Is Nothing
                Case Phase.Closed
                    '/ Remove curly brackets from the store name.
                    Dim isoStoreKey As String = Me.ProductCode.Trim(New Char() {"{"c, "}"c})

                    '/ We catch security exceptions, may happen but we ignore it
                    Try
                        ' The store is scoped by user and assembly, so ProductCode picks the file
                        ' only within this user's store for this assembly.
                        Using isoStore As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Assembly, CType(Nothing, Type), CType(Nothing, Type))
                            ' FileMode.Create empties an existing file, or creates an empty one,
                            ' which counts as clearing the license even if none was stored.
                            Using isoStoreStream As New IsolatedStorageFileStream(isoStoreKey, FileMode.Create, isoStore)
                                '/ Creating the file again truncates the stored license.
                                wasDeleted = True
                            End Using
                        End Using
                    Catch
                        '/ We ignore the error, might because no rights.
                    End Try
                Case 0
                    ' A StorageType of zero means no store was chosen, so this is reported as an
                    ' invalid operation.
                    _errors(ExportOptions.Flag0) = New InvalidOperationException(ResourceStrings.DecodeString(30292))
            End Select
        Catch ex As Exception
            ' Catches anything outside the inner handlers, for example a failure while reading
            ' LicenseFilePath, ContactEmail or ProductCode.
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return wasDeleted
    End Function

#End Region

#Region " Helpers "

    '''' <summary>
    '''' Returns the default path of the license file.
    '''' </summary>
    Private Function GetLicenseFilePath() As String
        Try
            ' Application.ExecutablePath gives the full path of the running program, for example
            ' C:\App\Tool.exe.
            Dim path As String = Application.ExecutablePath
            Dim fileName As String = IO.Path.GetFileNameWithoutExtension(path)
            path = IO.Path.GetDirectoryName(path)
            ' Continuing the example, the result is C:\App\Tool followed by the decoded suffix,
            ' placed in the executable's own folder.
            path = IO.Path.Combine(path, fileName & ResourceStrings.DecodeString(30663))
            Return path
        Catch
        End Try

        ' An empty result makes the LicenseFilePath getter try again on its next read.
        Return String.Empty
    End Function

    '''' <summary>
    '''' Returns the default registry path of the license.
    '''' </summary>
    Private Function BuildRegistryPath() As String
        Try
            ' _location is turned into a GUID-style string that sits between two decoded
            ' fragments, giving a per-license registry path.
            Dim path As String = TextUtilities.BytesToGuidString(_location)
            path = ResourceStrings.DecodeString(30680) & path & ResourceStrings.DecodeString(30703)
            Return path
        Catch
        End Try

        Return String.Empty
    End Function

    '''' <summary>
    '''' Returns the path of the license file.
    '''' </summary>
    Public Property LicenseFilePath() As String
        Get
            ' Both null and empty trigger the default, so assigning an empty string brings back
            ' the computed path.
            If String.IsNullOrEmpty(_licenseFilePath) Then
                _licenseFilePath = Me.GetLicenseFilePath()
            End If
            Return _licenseFilePath
        End Get
        Set(ByVal value As String)
            _licenseFilePath = value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return _companyName
        End Get
        Set(ByVal value As String)
            _companyName = value
        End Set
    End Property

    Private Function OpenRegistryKey(ByRef parentKey As RegistryKey, ByRef licenseValue As String, _
        ByVal keyPath As String, ByVal canWrite As Boolean) As Boolean

        ' A backslash must appear somewhere in the string; it is checked before the @ split, so
        ' one after the @ also passes.
        Dim lidx As Integer = keyPath.LastIndexOf("\"c)
        If lidx = -1 Then
            Throw New Exception(ResourceStrings.DecodeString(30734))
        End If

        ' The part after the last @ names the value. For example Root\Sub@Data gives the value
        ' Data and the key path Root\Sub. With no @, the empty name addresses the key's default
        ' value.
        Dim idx As Integer = keyPath.LastIndexOf("@"c)
        If idx = -1 Then
            licenseValue = String.Empty
        Else
            licenseValue = keyPath.Substring(idx + 1)
            keyPath = keyPath.Substring(0, idx)
        End If

        ' Each hive accepts two decoded prefixes. A fixed number of leading characters is then
        ' removed, five for the first three hives and four for Users, so both spellings of a
        ' prefix must have that length.
        If keyPath.StartsWith(ResourceStrings.DecodeString(30896)) OrElse _
            keyPath.StartsWith(ResourceStrings.DecodeString(30905)) Then
            parentKey = Registry.LocalMachine
            keyPath = keyPath.Substring(5)
        ElseIf keyPath.StartsWith(ResourceStrings.DecodeString(30942)) OrElse _
            keyPath.StartsWith(ResourceStrings.DecodeString(30951)) Then
            parentKey = Registry.ClassesRoot
            keyPath = keyPath.Substring(5)
        ElseIf keyPath.StartsWith(ResourceStrings.DecodeString(30986)) OrElse _
            keyPath.StartsWith(ResourceStrings.DecodeString(30995)) Then
            parentKey = Registry.CurrentUser
            keyPath = keyPath.Substring(5)
        ElseIf keyPath.StartsWith(ResourceStrings.DecodeString(31030)) OrElse _
            keyPath.StartsWith(ResourceStrings.DecodeString(31037)) Then
            parentKey = Registry.Users
            keyPath = keyPath.Substring(4)
        Else
            Throw New Exception(ResourceStrings.DecodeString(31058))
        End If

        If canWrite Then
            ' CreateSubKey opens the key for writing and creates it if it is missing. The
            ' read-only branch returns Nothing for a missing key, which the check below turns into
            ' an exception.
            parentKey = parentKey.CreateSubKey(keyPath)
        Else
            parentKey = parentKey.OpenSubKey(keyPath, False)
        End If

        If parentKey Is Nothing Then
            Throw New Exception(ResourceStrings.DecodeString(31234))
        End If

        ' Either returns True or throws, so a caller's False branch is never taken by a normal
        ' return.
        Return True
    End Function

    '''' <summary>
    '''' Returns the registry path of the license key.
    '''' </summary>
    Public Property ContactEmail() As String
        Get
            ' Lazily builds the default registry path, which ClearLicense then uses as its first
            ' candidate.
            If _contactEmail Is Nothing OrElse _contactEmail.Length = 0 Then
                _contactEmail = Me.BuildRegistryPath()
            End If
            Return _contactEmail
        End Get
        Set(ByVal value As String)
            _contactEmail = value
        End Set
    End Property

    Public Property ProductCode() As String
        Get
            If _productCode Is Nothing OrElse _productCode.Length = 0 Then
                ' The default name is the same GUID-style string built from _location;
                ' ClearLicense trims any braces before using it as an isolated-storage file name.
                _productCode = Me.GetDefaultStoreName()
            End If
            Return _productCode
        End Get
        Set(ByVal value As String)
            _productCode = value
        End Set
    End Property

    Private Function GetDefaultStoreName() As String
        Try
            Dim storeName As String = TextUtilities.BytesToGuidString(_location)
            Return storeName
        Catch
        End Try

        ' An empty name lets ProductCode retry the default on its next read.
        Return String.Empty
    End Function

    Public Property ActivationCode() As String
        Get
            Return _location
        End Get
        Set(ByVal value As String)
            ' Empty values are rejected before any state is reset, so a bad call leaves the
            ' current license untouched.
            If TextUtilities.IsNullOrEmpty(value) Then Throw New ArgumentException(ResourceStrings.DecodeString(31402))

            ' Resets options, status and cached data before decoding, so a failed decode below
            ' leaves the object reset rather than holding the old license.
            Me.Options = ExportOptions.Flag0
            Me.Edition = Licensing.Status.Idle
            Me.Dispose3()

            '/ Reset the cached errors
            _errors.Clear()

            Try
                '/ If nothing is given then use an empty string.
                If value Is Nothing Then value = String.Empty
                '/ Clear external formatting
                value = value.Trim()

                ' A string that is not valid Base64 throws here and is wrapped by the catch below.
                Dim confirmationEnc() As Byte = Convert.FromBase64String(value)
                If Not TextUtilities.IsNullOrEmpty(confirmationEnc) Then
                    ' Full licenses keep the bytes as decoded; evaluation keys are byte-inverted
                    ' and limited keys are reversed before use.
                    If Not Me.IsFullLicense Then
                        If Me.IsEvaluationLicense Then
                            TextUtilities.InvertBytes(confirmationEnc)
                        ElseIf Me.IsLimitedLicense Then
                            Array.Reverse(confirmationEnc)
                        End If
                    End If

                    Me.PublicKeyBlob = confirmationEnc

                    ' The trimmed string, not the decoded bytes, is what the ActivationCode getter
                    ' later returns.
                    _location = value
                End If

                ' If validation fails, the object is reset, but the new blob and string stay
                ' assigned.
                If Not Me.ValidateLicense2() Then
                    Me.ResetState()
                End If

            Catch ex As Exception
                ' Clears the blob so Encrypt and Decrypt cannot go on with a half-installed key.
                Me.PublicKeyBlob = Nothing
                Throw New Exception(ResourceStrings.DecodeString(31479), ex)
            End Try
        End Set
    End Property

#Region " Validation "

    <PreserveSig()> _
    Public Overridable Function Validate(ByVal holderName As String, ByVal helpUrl As String) As Boolean
        ' Uses Direction.Forward as the default mode.
        Return Me.Validate(holderName, helpUrl, Direction.Forward)
    End Function
    <PreserveSig()> _
    Public Overridable Function Validate(ByVal holderName As String, ByVal helpUrl As String, ByVal mode As Direction) As Boolean
        ' Each call builds a new LicenseForm bound to this record and returns its check result.
        Dim request As New LicenseForm(Me)
        request.HolderName = holderName
        request.HelpUrl = helpUrl
        request.Mode = mode
        Return request.CheckLicense()
    End Function
    <PreserveSig()> _
    Public Overridable Function Validate(ByVal request As LicenseForm) As Boolean
        Return request.CheckLicense()
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub Refresh()
        Cell.Refresh()
    End Sub

    <PreserveSig()> _
    Public Function RequiresActivation() As Boolean
        ' Called for its side effects; its result is ignored and the decision rests on Edition and
        ' StateFlags.
        Me.ValidateLicense2()
        ' Any state other than Paused needs activation; a Paused license still does if any Combo1
        ' flag bit is set.
        If Me.Edition <> Licensing.Status.Paused Then Return True
        Return (Me.StateFlags And ObjectFlags.Combo1) <> 0
    End Function

    <PreserveSig()> _
    Public Function IsUnlocked() As Boolean
        Return (Me.Status And ExportOptions.Combo) <> 0
    End Function

    Public Property Protection() As ChangeKind
        Get
            Return _protection
        End Get
        Set(ByVal value As ChangeKind)
            _protection = value
            ' Records that the mode was set explicitly, which a zero or default value alone would
            ' not show.
            _protectionSet = True
        End Set
    End Property

    <PreserveSig()> _
    Public Function Encrypt(ByVal text As String) As String
        ' Removed means no protection at all, so the text passes through unchanged.
        If _protection = ChangeKind.Removed Then Return text
        If TextUtilities.IsNullOrEmpty(text) Then Return String.Empty

        Dim data() As Byte = Encoding.UTF8.GetBytes(text)
        ' Mode zero sends the hash followed by the ciphertext, both Base64-encoded together.
        ' Decrypt treats the first 16 bytes as the hash, so round trips depend on this hash being
        ' 16 bytes long.
        If CInt(_protection) = 0 Then
            Dim hash() As Byte = CryptoHelper.ComputeHashFromBytes(data, 32771UI)
            Dim encrypted() As Byte = CipherProvider.Encrypt(data, Me.PublicKeyBlob)
            Dim combined() As Byte
            Dim parts As Byte()() = New Byte(1)() {}
            parts(0) = hash
            parts(1) = encrypted
            combined = TextUtilities.ConcatenateArrays(parts)
            Return Convert.ToBase64String(combined)
        End If

        ' Any other mode only complements each byte, which Decrypt undoes by complementing again.
        TextUtilities.ComplementBytesInPlace(data)
        Return Convert.ToBase64String(data)
    End Function

    <PreserveSig()> _
    Public Function Decrypt(ByVal text As String) As String
        If _protection = ChangeKind.Removed Then Return text
        If TextUtilities.IsNullOrEmpty(text) Then Return String.Empty

        Dim result As String = Nothing
        Dim data() As Byte = Convert.FromBase64String(text)
        If CInt(_protection) = 0 Then
            Dim hash() As Byte = Nothing
            Dim payload() As Byte = Nothing
            ' Splits after 16 bytes: the front part is the stored hash and the rest is the
            ' ciphertext.
            TextUtilities.SplitBytesAt(data, hash, payload, 16)
            Dim plain() As Byte = CipherProvider.Decrypt(payload, Me.PublicKeyBlob)
            Dim check() As Byte = CryptoHelper.ComputeHashFromBytes(plain, 32771UI)
            ' The hash of the decrypted text must match the stored one, so a wrong key or changed
            ' data throws instead of returning garbage.
            If TextUtilities.BytesEqualAt(hash, 0, check, 0, 16) Then
                result = Encoding.UTF8.GetString(plain, 0, plain.Length)
            Else
                Throw New Exception(ResourceStrings.DecodeString(31621))
            End If
            Return result
        End If

        TextUtilities.ComplementBytesInPlace(data)
        Return Encoding.UTF8.GetString(data, 0, data.Length)
    End Function

    Friend Shared Function IsValidKeyFormat(ByVal key As String) As Boolean
        If key Is Nothing Then Return False
        ' Both decoded separators are removed first, so only the bare characters are measured
        ' against KeyLength.
        key = key.Replace(ResourceStrings.DecodeString(26476), String.Empty)
        key = key.Replace(ResourceStrings.DecodeString(31692), String.Empty)
        If key.Length <> KeyLength Then Return False
        ' The key must also decode as Base32; only the length and whether decoding succeeds are
        ' checked, not the decoded contents.
        Dim decoded() As Byte = TextUtilities.DecodeBase32(key)
        If decoded Is Nothing Then Return False
        Return True
    End Function

    Public Shared Function CheckKeyFormat(ByVal key As String) As Boolean
        Return IsValidKeyFormat(key)
    End Function

    <PreserveSig()> _
    Public Function CanUse(ByVal requested As LicenseType, ByVal orHigher As Boolean) As Boolean
        ' Loads on demand; if validation fails, no type is allowed.
        If Not Me.IsLoaded2 Then
            If Not Me.ValidateLicense2() Then Return False
        End If
        If CInt(Me.KindCode) = 0 Then Return False
        ' KindCode is a bit mask; any shared bit allows the request. Otherwise, with orHigher, a
        ' larger numeric value wins, for example KindCode 4 against a request of 2 gives True.
        If (Me.KindCode And requested) = 0 Then
            If orHigher Then Return CInt(Me.KindCode) > CInt(requested)
            Return False
        End If
        Return True
    End Function

    <PreserveSig()> _
    Public Function IsFeatureEnabled(ByVal feature As Integer) As Boolean
        Return Me.IsFeatureEnabled(feature, False)
    End Function
    <PreserveSig()> _
    Public Function IsFeatureEnabled(ByVal feature As Integer, ByVal orHigher As Boolean) As Boolean
        If Not Me.IsLoaded2 Then
            If Not Me.ValidateLicense2() Then Return False
        End If
        ' LicenseData is a bit field of features, bit 0 of byte 0 being feature 1.
        If Me.LicenseData Is Nothing Then Return False
        Try
            ' Feature numbers start at 1. For example, feature 10 becomes index 9, which is byte 1
            ' and bit 1.
            feature -= 1
            Dim byteIndex As Integer = feature \ 8
            Dim bitIndex As Integer = feature Mod 8
            If byteIndex >= Me.LicenseData.Length Then Return False
            Dim isSet As Boolean = (Me.LicenseData(byteIndex) And (1 << bitIndex)) > 0
            If isSet Then Return isSet
            If orHigher Then
                Dim mask As Integer = 1 << bitIndex
                ' The bit itself is clear, so a byte value above the mask means some higher bit in
                ' the same byte is set, which counts as a higher feature.
                If Me.LicenseData(byteIndex) > mask Then Return True
                ' Any non-zero later byte also means a higher-numbered feature is enabled.
                For i As Integer = byteIndex + 1 To Me.LicenseData.Length - 1
                    If Me.LicenseData(i) <> 0 Then Return True
                Next
            End If
        Catch
        End Try
        ' Reached when nothing matched or when an exception was swallowed above.
        Return False
    End Function

#End Region

#Region " Online Activation "

    <PreserveSig()> _
    Public Function ActivateKey(ByVal licenseOwner As String, ByVal labelText As String) As Boolean
        If licenseOwner Is Nothing Then Throw New ArgumentNullException(ResourceStrings.DecodeString(31695))
        ' A missing label is sent as empty text, while a missing owner is an argument error.
        If labelText Is Nothing Then labelText = String.Empty

        Dim result As Boolean = False
        Try
            Dim options() As String = {ResourceStrings.DecodeString(31695), ResourceStrings.DecodeString(29304), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(25934)}
            ' Owner and label are protected with Encrypt; the machine id and Host go as they are,
            ' paired by position with the field names above.
            Dim props() As String = {Me.Encrypt(licenseOwner), Me.Encrypt(labelText), Me.GetMachineId(), Me.Host}
            Dim response As String = Me.SendRequest(ResourceStrings.DecodeString(31718), options, props)
            ' The reply must decrypt with the same protection mode; a hash mismatch throws and is
            ' recorded below.
            response = Me.Decrypt(response)

            If response IsNot Nothing AndAlso response.Length > 0 Then
                ' Only a non-empty decrypted reply counts as activation and becomes the licensee
                ' name.
                Me.LicensedTo = response
                Return True
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return result
    End Function

    <PreserveSig()> _
    Public Function RequestLicenseInfo(ByVal licenseOwner As String) As String
        If licenseOwner Is Nothing Then Throw New ArgumentNullException(ResourceStrings.DecodeString(31695))

        Dim result As String = Nothing
        Try
            Dim options() As String = {ResourceStrings.DecodeString(31695), ResourceStrings.DecodeString(25934)}
            Dim props() As String = {Me.Encrypt(licenseOwner), Me.Host}
            Dim response As String = Me.SendRequest(ResourceStrings.DecodeString(31761), options, props)
            ' Returns the decrypted reply; on any failure the error is recorded and Nothing is
            ' returned.
            Return Me.Decrypt(response)
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return result
    End Function

    <PreserveSig(), _
    EditorBrowsable(EditorBrowsableState.Never), _
    Obsolete("Use the UpdateLicense method instead.")> _
    Public Function ActivateLegacy(ByVal labelText As String) As Boolean
        If labelText Is Nothing Then labelText = String.Empty

        Dim result As Boolean = False
        Try
            Dim options() As String = {ResourceStrings.DecodeString(28990), ResourceStrings.DecodeString(29304), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(25934)}
            ' Like ActivateKey, but sends ProductCode2 in place of an owner name.
            Dim props() As String = {Me.Encrypt(Me.ProductCode2), Me.Encrypt(labelText), Me.GetMachineId(), Me.Host}
            Dim response As String = Me.SendRequest(ResourceStrings.DecodeString(31802), options, props)
            response = Me.Decrypt(response)

            If response IsNot Nothing Then
                If response.Length > 0 Then
                    Me.LicensedTo = response
                    Return True
                End If
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return result
    End Function

#End Region

#End Region

End Class
End Namespace
