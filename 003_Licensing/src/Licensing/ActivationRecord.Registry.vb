' Holds the part of ActivationRecord that talks to an activation server and stores byte payloads
' in the registry. CheckActivation and CheckClock post key/value pairs through SendRequest,
' decrypt the reply and record any exception in _errors rather than throwing. Two pairs of
' read/write hooks first let event handlers supply or consume the bytes, then fall back to a
' per-product registry key, trying ClassesRoot before CurrentUser. The license properties call
' ValidateLicense2 before reading and refuse to be set until IsLoaded2 is true, keeping their
' state as bits in StateFlags or Usage.
Option Strict On
Imports System
Imports System.Collections
Imports Microsoft.Win32

Namespace Licensing
Partial Friend Class ActivationRecord
    ''' <summary>
    ''' Bit set read and changed by HasFeature; only ViewOptions.Option3 is touched in this part of
    ''' the class.
    ''' </summary>
    Friend Usage As ViewOptions
    ''' <summary>
    ''' Backing value of LicenseKey; whether it is empty decides the Flag22 bit in StateFlags.
    ''' </summary>
    Friend _licenseKey2 As String
    Friend _licenseOwner As String

    ''' <summary>
    ''' Sends the encrypted ProductCode2, the Base64 machine id bytes and Host as three parallel
    ''' key/value arrays, so keys and values must stay the same length and order.
    ''' </summary>
    Public Function CheckActivation() As Boolean
        Try

            Dim keys As String() = {ResourceStrings.DecodeString(28990), ResourceStrings.DecodeString(29013), ResourceStrings.DecodeString(25934)}
            Dim values As String() = {Encrypt(ProductCode2), Convert.ToBase64String(GetMachineIdBytes()), Host}
            Dim response As String = SendRequest(ResourceStrings.DecodeString(32417), keys, values)
            ' An empty reply, or one that decrypts to empty, falls through to False without
            ' recording an error.
            If Not TextUtilities.IsNullOrEmpty(response) Then
                response = Decrypt(response)
                If Not TextUtilities.IsNullOrEmpty(response) Then
                    ' Boolean.Parse accepts only "True" or "False" (any case, surrounding spaces
                    ' allowed); any other text throws and ends up in the Catch below.
                    Return Boolean.Parse(response)
                End If
            End If

        Catch ex As Exception
            ' The failure is stored under ExportOptions.Flag0, overwriting any earlier one, and
            ' the method then returns False.
            _errors(ExportOptions.Flag0) = ex
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Asks the server for its time, sending only Host, and accepts the local clock if the two
    ''' differ by at most four hours either way.
    ''' </summary>
    Private Function CheckClock() As Boolean
        Try
            Dim keys As String() = {ResourceStrings.DecodeString(25934)}
            Dim values As String() = {Host}
            Dim response As String = SendRequest(ResourceStrings.DecodeString(32446), keys, values)
            If Not TextUtilities.IsNullOrEmpty(response) Then
                response = Decrypt(response)
                If Not TextUtilities.IsNullOrEmpty(response) Then
                    ' The decrypted reply must be a Windows file time (100 ns ticks since 1601,
                    ' UTC); non-numeric text makes Long.Parse throw.
                    Dim lTime = Long.Parse(response)
                    Dim currDate = DateTime.FromFileTimeUtc(lTime)
                    Dim now = DateTime.UtcNow
                    Dim diff = currDate - now
                    ' Example: a server 3.5 hours ahead gives diff.TotalHours = 3.5, which passes;
                    ' one 5 hours behind gives -5, Math.Abs gives 5, so the code throws.
                    If Math.Abs(diff.TotalHours) <= 4 Then
                        Return True
                    End If
                    ' The exception is caught by this method's own Catch, so callers see False
                    ' plus an entry in _errors, never the exception.
                    Throw New Exception(String.Format(ResourceStrings.DecodeString(32473), now, currDate))
                End If
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag22) = ex
        End Try
        Return False
    End Function

    Public Property MachineId2() As String
        Get
            Return Host
        End Get
        Set(ByVal value As String)
            ' A Nothing value is stored as String.Empty, so after this setter Host is never
            ' Nothing.
            Host = value
            If Host Is Nothing Then
                Host = String.Empty
            End If
        End Set
    End Property

    Public Event ValueRead As ValueChangedHandler

    ''' <summary>
    ''' ValueReadEvent is the hidden backing field of ValueRead; it is Nothing when no handler is
    ''' attached, and the registry is then read directly.
    ''' </summary>
    Protected Friend Overridable Function OnReadValue() As Byte()
        If ValueReadEvent Is Nothing Then
        Else
            Dim args As New SentEventArgs(Nothing)
            RaiseEvent ValueRead(Me, args)
            ' A handler that sets HandledFlag replaces the registry entirely, even when its
            ' PayloadBytes is Nothing; otherwise the registry is still read.
            If args.HandledFlag Then
                Return args.PayloadBytes
            End If
        End If
        Using key As RegistryKey = OpenRegistryKey(False)
            If key IsNot Nothing Then
                ' Reads the key's unnamed default value; TryCast yields Nothing when it is missing
                ' or is not a byte array.
                Dim value As Object = key.GetValue(Nothing)
                Return TryCast(value, Byte())
            End If
        End Using
        Return Nothing
    End Function

    Public Event ValueWritten As ValueChangedHandler

    ''' <summary>
    ''' Mirrors OnReadValue: handlers receive the data first, and setting HandledFlag stops the
    ''' registry write.
    ''' </summary>
    Protected Friend Overridable Sub OnWriteValue(ByVal data As Byte())
        If ValueWrittenEvent Is Nothing Then
        Else
            Dim args As New SentEventArgs(data)
            RaiseEvent ValueWritten(Me, args)
            If args.HandledFlag Then
                Return
            End If
        End If
        Using key As RegistryKey = OpenRegistryKey(True)
            If key IsNot Nothing Then
                ' Writes to the default value of the key, so the key holds one payload and each
                ' call replaces the last.
                key.SetValue(Nothing, data)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Builds the key name from ProductCode2 plus an extra decoded suffix, so this key stays apart
    ''' from the one OpenLicenseRegistryKey uses for the same product.
    ''' </summary>
    Private Function OpenRegistryKey(ByVal writable As Boolean) As RegistryKey
        Dim classFolder As String = TextUtilities.BytesToGuidString(ProductCode2 & ResourceStrings.DecodeString(32568))
        Dim value As RegistryKey = Nothing
        ' Any exception from ClassesRoot, for example missing permission, is swallowed so that the
        ' CurrentUser location is tried next.
        Try
            If writable Then
                value = Registry.ClassesRoot.CreateSubKey(ResourceStrings.DecodeString(32214) & classFolder & ResourceStrings.DecodeString(30703))
            Else
                value = Registry.ClassesRoot.OpenSubKey(ResourceStrings.DecodeString(32214) & classFolder & ResourceStrings.DecodeString(30703), False)
            End If
        Catch
        End Try

        If value Is Nothing Then
            Try
                If writable Then
                    value = Registry.CurrentUser.CreateSubKey(ResourceStrings.DecodeString(32227) & classFolder & ResourceStrings.DecodeString(30703))
                Else
                    value = Registry.CurrentUser.OpenSubKey(ResourceStrings.DecodeString(32227) & classFolder & ResourceStrings.DecodeString(30703), False)
                End If
            Catch
            End Try
        End If

        ' May return Nothing when both locations fail; callers check for that and dispose the key
        ' through Using.
        Return value
    End Function

    Public Event LicenseRead As NotifyEventHandler

    Protected Friend Overridable Function OnReadLicense() As Byte()
        If LicenseReadEvent Is Nothing Then
        Else
            Dim args As New ReceivedEventArgs(Nothing)
            RaiseEvent LicenseRead(Me, args)
            If args.HandledFlag Then
                Return args.PayloadBytes
            End If
        End If
        Using key As RegistryKey = OpenLicenseRegistryKey(False)
            If key IsNot Nothing Then
                Dim value As Object = key.GetValue(Nothing)
                Return TryCast(value, Byte())
            End If
        End Using
        Return Nothing
    End Function

    Public Event LicenseWritten As NotifyEventHandler

    Protected Friend Overridable Sub OnWriteLicense(ByVal data As Byte())
        If LicenseWrittenEvent Is Nothing Then
        Else
            Dim args As New ReceivedEventArgs(data)
            RaiseEvent LicenseWritten(Me, args)
            If args.HandledFlag Then
                Return
            End If
        End If
        Using key As RegistryKey = OpenLicenseRegistryKey(True)
            If key IsNot Nothing Then
                key.SetValue(Nothing, data)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Same two-location lookup as OpenRegistryKey but named from ProductCode2 alone.
    ''' </summary>
    Private Function OpenLicenseRegistryKey(ByVal writable As Boolean) As RegistryKey
        Dim classFolder As String = TextUtilities.BytesToGuidString(ProductCode2)
        Dim value As RegistryKey = Nothing
        Try
            If writable Then
                value = Registry.ClassesRoot.CreateSubKey(ResourceStrings.DecodeString(32214) & classFolder & ResourceStrings.DecodeString(30703))
            Else
                value = Registry.ClassesRoot.OpenSubKey(ResourceStrings.DecodeString(32214) & classFolder & ResourceStrings.DecodeString(30703), False)
            End If
        Catch
        End Try

        ' Unlike OpenRegistryKey, the CurrentUser attempt here is not wrapped in Try, so an
        ' exception from it reaches OnReadLicense or OnWriteLicense.
        If value Is Nothing Then
            If writable Then
                value = Registry.CurrentUser.CreateSubKey(ResourceStrings.DecodeString(32227) & classFolder & ResourceStrings.DecodeString(30703))
            Else
                value = Registry.CurrentUser.OpenSubKey(ResourceStrings.DecodeString(32227) & classFolder & ResourceStrings.DecodeString(30703), False)
            End If
        End If

        Return value
    End Function

    Public Property LicenseKey() As String
        Get
            ValidateLicense2()
            Return _licenseKey2
        End Get
        Set(ByVal value As String)
            ' A license key may only be assigned once IsLoaded2 is true; before that the setter
            ' throws InvalidOperationException.
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If
            _licenseKey2 = value
            ' Any non-empty key sets Flag22, so HasLicenseKey becomes True; Nothing or "" clears
            ' it.
            If _licenseKey2 IsNot Nothing AndAlso _licenseKey2.Length > 0 Then
                StateFlags = StateFlags Or ObjectFlags.Flag22
            Else
                ' The mask lists every ObjectFlags member from Flag0 to Flag31 except Flag22, so
                ' the And keeps all other bits and drops only Flag22.
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports the Flag22 bit that the LicenseKey setter keeps in step with whether the key is
    ''' empty.
    ''' </summary>
    Public ReadOnly Property HasLicenseKey() As Boolean
        Get
            ValidateLicense2()
            Return (StateFlags And ObjectFlags.Flag22) <> 0
        End Get
    End Property

    Public ReadOnly Property LicenseOwner() As String
        Get
            ValidateLicense2()
            Return _licenseOwner
        End Get
    End Property

    ''' <summary>
    ''' Stored in Usage rather than StateFlags; the getter runs ValidateLicense2 first, like the
    ''' other properties here.
    ''' </summary>
    Public Property HasFeature() As Boolean
        Get
            ValidateLicense2()
            Return (Usage And ViewOptions.Option3) <> 0
        End Get
        Set(ByVal value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If
            If value Then
                Usage = Usage Or ViewOptions.Option3
            Else
                Usage = Usage And Not ViewOptions.Option3
            End If
        End Set
    End Property

    Public Property Encrypted() As Boolean
        Get
            ValidateLicense2()
            Return (StateFlags And ObjectFlags.Flag24) <> 0
        End Get
        Set(ByVal value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If
            If value Then
                StateFlags = StateFlags Or ObjectFlags.Flag24
            Else
                ' The mask leaves out Flag24 only, so clearing Encrypted keeps every other state
                ' bit.
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If
        End Set
    End Property

    Public Property IsRegistered() As Boolean
        Get
            ValidateLicense2()
            Return (StateFlags And ObjectFlags.Flag25) <> 0
        End Get
        Set(ByVal value As Boolean)
            If Not IsLoaded2 Then
                Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
            End If
            If value Then
                StateFlags = StateFlags Or ObjectFlags.Flag25
            Else
                ' The mask leaves out Flag25 only, so clearing IsRegistered keeps every other
                ' state bit.
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            End If
        End Set
    End Property

End Class
End Namespace
