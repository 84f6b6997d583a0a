Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace Licensing
Partial Friend Class ActivationRecord

    Friend Edition As Status
    Private _clock As ActionEventHandler
    Private _salt As Byte()
    Friend RegistryKeyName As String

    ''' <summary>
    ''' Asks the server for the licensee name and stores it when it differs from the product code.
    ''' </summary>
    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function RefreshLicensee(labelText As String) As Boolean
        If labelText Is Nothing Then labelText = String.Empty
        Dim result As Boolean = False
        Try
            Dim names As String() = New String(3) {}
            names(0) = ResourceStrings.DecodeString(28990)
            names(1) = ResourceStrings.DecodeString(29304)
            names(2) = ResourceStrings.DecodeString(29013)
            names(3) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(3) {}
            values(0) = Encrypt(ProductCode2)
            values(1) = Encrypt(labelText)
            values(2) = GetMachineId()
            values(3) = Host

            Dim answerString As String = SendRequest(ResourceStrings.DecodeString(31827), names, values)
            answerString = Decrypt(answerString)

            If answerString IsNot Nothing AndAlso answerString.Length > 0 AndAlso ProductCode2 <> answerString Then
                LicensedTo = answerString
                Return True
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return result
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function EncodeBase64(data As Byte()) As String
        Return Convert.ToBase64String(data)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function DecodeBase64(text As String) As Byte()
        Return Convert.FromBase64String(text)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function BytesToText(data As Byte()) As String
        Return TextUtilities.EncodeBase32(data)
    End Function

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Function TextToBytes(text As String) As Byte()
        Return TextUtilities.DecodeBase32(text)
    End Function

    ''' <summary>
    ''' Converts a base64 encoded string to its base32 form.
    ''' </summary>
    Public Function DecodeBase64Text(encoded As String) As String
        Dim r As String = Nothing
        Try
            Dim bPlain As Byte() = Convert.FromBase64String(encoded)

            If bPlain IsNot Nothing Then
                r = TextUtilities.EncodeBase32(bPlain)
            End If
        Catch
        End Try

        Return r
    End Function

    ''' <summary>
    ''' Converts a base32 encoded string to its base64 form.
    ''' </summary>
    Public Function EncodeTextToBase64(encoded As String) As String
        Dim r As String = Nothing
        Try
            Dim bPlain As Byte() = TextUtilities.DecodeBase32(encoded)

            If bPlain IsNot Nothing Then
                r = Convert.ToBase64String(bPlain)
            End If
        Catch
        End Try

        Return r
    End Function

    <ComVisible(False)>
    Public Function ParseSettings(split As String) As Hashtable
        Dim valid As Boolean = ValidateLicense2()
        Return ParsePairs(Label, split)
    End Function

    Public Shared Function ExtractValue(text As String, name As String, split As String) As String
        If text Is Nothing OrElse text = "" Then Return Nothing
        If split Is Nothing OrElse split = "" Then Return Nothing
        If name Is Nothing OrElse name = "" Then Return Nothing

        Dim splitName As String = split + name
        Dim value As String = split + text

        Dim index As Integer = 0
        While index < value.Length
            index = value.IndexOf(splitName, index)
            If index = -1 Then
                Return Nothing
            End If

            index += splitName.Length

            If index >= value.Length Then
                Return Nothing
            End If

            If value(index) <> "="c Then
                index += 1
            Else
                ' Skip =
                index += 1
                Dim pos_end As Integer = value.IndexOf(split, index)
                If pos_end = -1 Then
                    'last element
                    Return value.Substring(index)
                End If
                Return value.Substring(index, pos_end - index)
            End If
        End While

        Return Nothing
    End Function

    Public Function ReadValue(name As String, split As String) As String
        Return ExtractValue(Label, name, split)
    End Function

    Public Shared Function ParsePairs(text As String, split As String) As Hashtable
        Dim ht As Hashtable
        Dim cParamArr As String()
        Dim indexEquals As Integer
        Dim variable, value As String
        Try
            ht = New Hashtable()

            If TextUtilities.IsNullOrEmpty(text) Then
                Return ht
            End If

            Dim splitters As String() = New String(0) {}
            splitters(0) = split
            cParamArr = TextUtilities.SplitByDelimiters(text, splitters)

            For Each cParam As String In cParamArr
                indexEquals = cParam.IndexOf("="c)

                If indexEquals >= 0 Then
                    variable = cParam.Substring(0, indexEquals)
                    value = cParam.Substring(indexEquals + 1)

                    ht(variable) = value
                End If
            Next

            Return ht
        Catch
            Return Nothing
        End Try
    End Function

    Public Sub RefreshEvaluation()
        ValidateLicense2()
        If (StateFlags And ObjectFlags.Combo1) <> 0 Then Cell.Reset()
    End Sub

    <Obsolete("Instead, validate the license using the CryptoLicense.Status property and check for a status code of LicenseStatus.EvaluationTampered")>
    Public Function IsEvaluationTampered() As Boolean
        ValidateLicense2()
        If (StateFlags And ObjectFlags.Combo1) <> 0 Then Return Cell.IsClockTampered
        Return False
    End Function

    Public Function IsLicensed() As Boolean
        Dim expired As Boolean = True
        Try
            Dim variables As String() = New String(1) {}
            variables(0) = ResourceStrings.DecodeString(28990)
            variables(1) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(1) {}
            values(0) = Encrypt(ProductCode2)
            values(1) = Host

            Dim answerString As String = SendRequest(ResourceStrings.DecodeString(31854), variables, values)
            If Not TextUtilities.IsNullOrEmpty(answerString) Then
                answerString = Decrypt(answerString)
                If Not TextUtilities.IsNullOrEmpty(answerString) Then expired = Boolean.Parse(answerString)
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return expired
    End Function

    Public Function GetInstanceLimit() As Integer
        Dim maxValue As Integer = Integer.MaxValue

        Try
            Dim variables As String() = New String(2) {}
            variables(0) = ResourceStrings.DecodeString(28990)
            variables(1) = ResourceStrings.DecodeString(29013)
            variables(2) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(2) {}
            values(0) = Encrypt(BuildSignaturePayload())
            values(1) = Convert.ToBase64String(GetMachineIdBytes())
            values(2) = Host

            Dim answerString As String = SendRequest(ResourceStrings.DecodeString(31889), variables, values)

            If Not TextUtilities.IsNullOrEmpty(answerString) Then
                answerString = Decrypt(answerString)
                If Not TextUtilities.IsNullOrEmpty(answerString) Then maxValue = Integer.Parse(answerString)
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return maxValue
    End Function

    Public Function GetSeatLimit() As Integer
        Dim maxValue As Integer = Integer.MaxValue

        Try
            Dim variables As String() = New String(2) {}
            variables(0) = ResourceStrings.DecodeString(28990)
            variables(1) = ResourceStrings.DecodeString(29013)
            variables(2) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(2) {}
            values(0) = Encrypt(BuildSignaturePayload())
            values(1) = Convert.ToBase64String(GetMachineIdBytes())
            values(2) = Host

            Dim answerString As String = SendRequest(ResourceStrings.DecodeString(31940), variables, values)

            If Not TextUtilities.IsNullOrEmpty(answerString) Then
                answerString = Decrypt(answerString)
                If Not TextUtilities.IsNullOrEmpty(answerString) Then maxValue = Integer.Parse(answerString)
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return maxValue
    End Function

    Public Function IsEvaluationExpired() As Boolean
        Dim expired As Boolean = False
        Try
            Dim variables As String() = New String(2) {}
            variables(0) = ResourceStrings.DecodeString(28990)
            variables(1) = ResourceStrings.DecodeString(29013)
            variables(2) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(2) {}
            values(0) = Encrypt(BuildSignaturePayload())
            values(1) = Convert.ToBase64String(GetMachineIdBytes())
            values(2) = Host

            Dim answerString As String = SendRequest(ResourceStrings.DecodeString(31995), variables, values)

            If Not TextUtilities.IsNullOrEmpty(answerString) Then
                answerString = Decrypt(answerString)

                If Not TextUtilities.IsNullOrEmpty(answerString) Then
                    expired = Boolean.Parse(answerString)
                End If
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return expired
    End Function

    Public Function GetOnlineMessage() As String
        Try
            Dim valid As Boolean = ValidateLicense2()

            Dim variables As String() = New String(0) {}
            variables(0) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(0) {}
            values(0) = Host

            Dim answer As String = SendRequest(ResourceStrings.DecodeString(32032), variables, values)
            If Not TextUtilities.IsNullOrEmpty(answer) Then
                Return answer
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag18) = ex
        End Try

        Return Nothing
    End Function

    Public Function RetrieveKey() As String
        Dim confirmed As Boolean = False
        Try
            RequireValidState()

            If EnsureRegistryKey() Then
                Dim variables As String() = New String(2) {}
                variables(0) = ResourceStrings.DecodeString(28990)
                variables(1) = ResourceStrings.DecodeString(29013)
                variables(2) = ResourceStrings.DecodeString(25934)

                Dim values As String() = New String(2) {}
                values(0) = Encrypt(BuildSignaturePayload())
                values(1) = Convert.ToBase64String(GetMachineIdBytes())
                values(2) = Host

                Dim answerString As String = SendRequest(ResourceStrings.DecodeString(29270), variables, values)

                If Not TextUtilities.IsNullOrEmpty(answerString) Then
                    answerString = Decrypt(answerString)
                    If Not TextUtilities.IsNullOrEmpty(answerString) Then confirmed = Boolean.Parse(answerString)
                End If
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag18) = ex
        End Try

        If confirmed Then Return DeriveKey()
        Dim removed As Boolean = DeleteRegistryKey()
        Return Nothing
    End Function

    Private Sub RequireValidState()
        If Not ValidateLicense2() Then
            Dim exp As Exception = GetStoredException(ExportOptions.Flag2)

            If exp IsNot Nothing Then Throw exp

            Throw New Exception(ResourceStrings.DecodeString(32113))
        End If
    End Sub

    Public Function FetchKey() As String
        Try
            RequireValidState()

            If EnsureRegistryKey() Then
                Return DeriveKey()
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag18) = ex
        End Try

        Return Nothing
    End Function

    Friend Function DeriveKey() As String
        Dim authKey, combined As Byte()
        Dim tableString, result As String
        Try
            Dim blocks As Byte()() = New Byte(1)() {}
            blocks(0) = _salt
            blocks(1) = PublicKeyBlob
            authKey = CryptoHelper.ComputeHashFromBlocks(blocks, 32771UI)

            authKey = TextUtilities.TakeEverySecondByte(authKey)

            Dim parts As Byte()() = New Byte(1)() {}
            parts(0) = authKey
            parts(1) = _salt
            combined = TextUtilities.ConcatenateArrays(parts)

            tableString = TextUtilities.EncodeBase32(combined)

            tableString = TextUtilities.SplitIntoChunks(tableString, ResourceStrings.DecodeString(26476), 5, False)

            result = tableString
        Catch
            Return Nothing
        End Try

        Return result
    End Function

    Friend Function ImportLicense(cipher As String) As Boolean
        Dim cipherBytes, timeBytes, secretBytes, timeHash As Byte()
        Dim result As Boolean
        Try
            cipherBytes = TextUtilities.DecodeBase32(cipher)

            timeBytes = New Byte(7) {}
            Buffer.BlockCopy(cipherBytes, 0, timeBytes, 0, 8)

            secretBytes = New Byte(cipherBytes.Length - 8 - 1) {}
            Buffer.BlockCopy(cipherBytes, 8, secretBytes, 0, secretBytes.Length)

            Dim blocks As Byte()() = New Byte(1)() {}
            blocks(0) = secretBytes
            blocks(1) = PublicKeyBlob
            timeHash = CryptoHelper.ComputeHashFromBlocks(blocks, 32771UI)

            timeHash = TextUtilities.TakeEverySecondByte(timeHash)

            If Not TextUtilities.BytesEqualAt(timeBytes, 0, timeHash, 0, timeBytes.Length) Then
                Return False
            End If

            ApplySecret(secretBytes)
            ProductCode2 = String.Empty
            Options = ExportOptions.None
            Edition = Licensing.Status.Paused

            result = True
        Catch
            Return False
        End Try

        Return result
    End Function

    Public Function HashWithProductKey(publicKey As String) As String
        Return TextUtilities.BytesToGuidString(ProductCode2 + publicKey)
    End Function

    Private Sub EnsureRegistryPath()
        If RegistryKeyName Is Nothing Then RegistryKeyName = TextUtilities.BytesToGuidString(ProductCode2, True)
    End Sub

    Friend Function HasRegistryEntry() As Boolean
        Dim result As Boolean
        Try
            EnsureRegistryPath()

            result = RegistryKeyExists(RegistryKeyName)
        Catch
            Return False
        End Try

        Return result
    End Function

    Public Overridable Function RegistryKeyExists(keyName As String) As Boolean
        Try
            Dim classesKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(ResourceStrings.DecodeString(32214) + keyName)
            If classesKey IsNot Nothing Then
                classesKey.Close()
                Return True
            End If
        Catch
        End Try

        Try
            Dim userKey As RegistryKey = Registry.CurrentUser.OpenSubKey(ResourceStrings.DecodeString(32227) + keyName)
            If userKey IsNot Nothing Then
                userKey.Close()
                Return True
            End If
        Catch
        End Try

        Return False
    End Function

    Friend Function EnsureRegistryKey() As Boolean
        EnsureRegistryPath()
        Return CreateRegistryKey(RegistryKeyName)
    End Function

    Public Overridable Function CreateRegistryKey(keyName As String) As Boolean
        Try
            Dim classesKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(ResourceStrings.DecodeString(32214) + keyName)
            If classesKey IsNot Nothing Then
                classesKey.Close()
                Return True
            End If
        Catch
        End Try

        Try
            Dim userKey As RegistryKey = Registry.CurrentUser.CreateSubKey(ResourceStrings.DecodeString(32227) + keyName)
            If userKey IsNot Nothing Then
                userKey.Close()
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ResourceStrings.DecodeString(32274) + ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Removes the activation entry from the registry.
    ''' </summary>
    ''' <returns>true if the operation was successful, false otherwise</returns>
    Public Function DeleteRegistryKey() As Boolean
        Dim result As Boolean
        Try
            EnsureRegistryPath()

            result = DeleteRegistryKeyByName(RegistryKeyName)
        Catch
            Return False
        End Try

        Return result
    End Function

    Public Overridable Function DeleteRegistryKeyByName(keyName As String) As Boolean
        Dim fromClasses As Boolean = False
        Dim fromUser As Boolean = False

        Try
            Registry.ClassesRoot.DeleteSubKey(ResourceStrings.DecodeString(32214) + keyName, False)
            fromClasses = True
        Catch
        End Try

        Try
            Registry.CurrentUser.DeleteSubKey(ResourceStrings.DecodeString(32227) + keyName, False)
            fromUser = True
        Catch
        End Try

        If Not fromClasses Then Return fromUser
        Return True
    End Function

    Public Function ProbeError() As Exception
        Dim err As Exception = Nothing
        Try
            Dim variables As String() = New String(0) {}
            variables(0) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(0) {}
            values(0) = Host

            SendRequest(ResourceStrings.DecodeString(32353), variables, values)
        Catch ex As Exception
            err = ex
        End Try

        Return err
    End Function

    Public Function ValidateLicense() As Boolean
        Try
            Dim variables As String() = New String(2) {}
            variables(0) = ResourceStrings.DecodeString(28990)
            variables(1) = ResourceStrings.DecodeString(29013)
            variables(2) = ResourceStrings.DecodeString(25934)

            Dim values As String() = New String(2) {}
            values(0) = Encrypt(ProductCode2)
            values(1) = Convert.ToBase64String(GetMachineIdBytes())
            values(2) = Host

            Dim answerString As String = SendRequest(ResourceStrings.DecodeString(32390), variables, values)

            If Not TextUtilities.IsNullOrEmpty(answerString) Then
                answerString = Decrypt(answerString)
                If Not TextUtilities.IsNullOrEmpty(answerString) Then Return Boolean.Parse(answerString)
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return False
    End Function

End Class
End Namespace
