' Copies state from one LicenseClient into another, and loads or saves license text through a
' choice of storage backends. CopyFrom runs CopyAll and then copies ActivationState. CopyAll runs
' CopyScalars, re-parents the shared Child and Sibling, and finally moves the live handles out of
' the source. TryLoad and TrySave pick their branch from ConfigKind, which the StorageType setter
' assigns. They report failure through Errors(LicenseStatus.Storage) and a False return rather
' than by throwing. Identity and IsHidden keep their state as single bits inside Flags, and
' IsLoaded reads the bit that Identity maintains.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

Namespace Licensing

    Partial Friend NotInheritable Class LicenseClient

        <ComVisible(False)>
        Public Property Identity() As System.Reflection.AssemblyName
            Get
                ' IsValidated is called and its result discarded, so only the call itself matters
                ' before AssemblyId is returned.
                Dim validated As Boolean = IsValidated()
                Return AssemblyId
            End Get
            Set(ByVal value As System.Reflection.AssemblyName)
                ' Assigning before initialization is refused; the message text is fetched from
                ' EmbeddedText by index.
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                AssemblyId = value
                If value Is Nothing Then
                    ' The mask names many Permissions members but leaves out Pad, so the AND
                    ' clears Pad, keeps every named bit and also clears any bit the list does not
                    ' name.
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or
                        Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or
                        Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Trim Or
                        Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or
                        Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or
                        Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                ' A non-null identity sets Pad, which is exactly the bit IsLoaded tests, so
                ' IsLoaded reflects whether the last assignment was non-null.
                Flags = Flags Or Permissions.Pad
            End Set
        End Property

        <ComVisible(False)>
        Public ReadOnly Property IsLoaded() As Boolean
            Get
                Dim validated As Boolean = IsValidated()
                ' Any nonzero result of masking with Pad counts as loaded.
                Return Not ((Flags And Permissions.Pad) = 0)
            End Get
        End Property

        <ComVisible(False)>
        Public Property IsHidden() As Boolean
            Get
                Dim validated As Boolean = IsValidated()
                ' The hidden state lives in the Trim bit of Flags.
                Return Not ((Flags And Permissions.Trim) = 0)
            End Get
            Set(ByVal value As Boolean)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                If Not value Then
                    ' This mask includes Pad but omits Trim, so turning hidden off clears only
                    ' Trim among the named bits and leaves Identity's Pad bit untouched.
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or
                        Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or
                        Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or
                        Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or
                        Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or
                        Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                Flags = Flags Or Permissions.Trim
            End Set
        End Property

        ''' <summary>
        ''' TryLoad's Resource branch reads HostAssembly to find embedded resources, after first
        ''' calling CaptureCallerAssembly.
        ''' </summary>
        Public Property SourceAssembly() As System.Reflection.Assembly
            Get
                Return HostAssembly
            End Get
            Set(ByVal value As System.Reflection.Assembly)
                HostAssembly = value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)>
        <ComVisible(False)>
        Public Sub CopyFrom(ByVal source As LicenseClient)
            ' CopyAll does not touch ActivationState, so this is the only copy path that carries
            ' it over; it runs after everything else has been copied.
            CopyAll(source)
            ActivationState = source.ActivationState
        End Sub

        <MethodImpl(MethodImplOptions.PreserveSig)>
        Public Sub CopyAll(ByVal source As LicenseClient)
            ' Scalars go first. Child and Sibling are then shared by reference with the source and
            ' have their Store pointed at this instance, so the source's children now report this
            ' object as their owner.
            CopyScalars(source)
            ActivationKey = source.ActivationKey
            Child = source.Child
            If Child IsNot Nothing Then Child.Store = Me
            Sibling = source.Sibling
            If Sibling IsNot Nothing Then Sibling.Store = Me
            Mode = source.Mode
            ' Handles are transferred last, after the rest of the state is in place.
            CopyHandles(source)
        End Sub

        ''' <summary>
        ''' Ownership moves rather than being shared: each handle is taken and the source's field
        ''' set to Nothing, so only one instance holds the gate, primary handle, request channel and
        ''' worker thread. A second copy from the same source moves Nothing.
        ''' </summary>
        Private Sub CopyHandles(ByVal source As LicenseClient)
            _instanceGate = source._instanceGate
            source._instanceGate = Nothing
            _primaryHandle = source._primaryHandle
            source._primaryHandle = Nothing
            _requestChannel = source._requestChannel
            source._requestChannel = Nothing
            ' The gate and the worker thread are both read before either is cleared on the source.
            _gate = source._gate
            _workerThread = source._workerThread
            source._gate = Nothing
            source._workerThread = Nothing
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub CopyScalars(ByVal source As LicenseClient)
            Flags = source.Flags
            Attributes = source.Attributes
            Options = source.Options
            AlgorithmKind = source.AlgorithmKind
            ' Hash goes through ArrayHelper.CloneBytes, while Blob, PayloadBytes and the other
            ' fields are assigned directly.
            Hash = ArrayHelper.CloneBytes(source.Hash)
            CreatedTime = source.CreatedTime
            ExpiresAt = source.ExpiresAt
            Blob = source.Blob
            Key = source.Key
            AbsoluteTimeoutValue = source.AbsoluteTimeoutValue
            HardwareId = source.HardwareId
            PayloadBytes = source.PayloadBytes
            ExpiryTimeoutValue = source.ExpiryTimeoutValue
            RenewTimeoutValue = source.RenewTimeoutValue
            Level = source.Level
            RemainingUses = source.RemainingUses
            GraceDays = source.GraceDays
            IdleTimeoutValue = source.IdleTimeoutValue
            MaxUseCount = source.MaxUseCount
            ChallengeToken = source.ChallengeToken
            [Alias] = source.[Alias]
            Duration = source.Duration
            IntervalMinutes = source.IntervalMinutes
            Timestamp = source.Timestamp
            Description = source.Description
            Dim identityCopy As System.Reflection.AssemblyName
            ' The null check avoids calling Clone on a missing name. AssemblyName.Clone returns
            ' Object, so TryCast turns it back into an AssemblyName.
            If source.AssemblyId Is Nothing Then
                identityCopy = Nothing
            Else
                identityCopy = TryCast(source.AssemblyId.Clone(), System.Reflection.AssemblyName)
            End If
            ' The backing field is written directly, which skips the Identity setter's
            ' initialization check and Pad update; Pad arrives through the copied Flags instead.
            AssemblyId = identityCopy
            ' Invalidate(True) runs once, after every field has been replaced.
            Invalidate(True)
        End Sub

        Public Property StorageType() As StorageKind
            Get
                Return ConfigKind
            End Get
            Set(ByVal value As StorageKind)
                ' Changing backend resets the client: Mode becomes Storage, ActivationState
                ' becomes None, cached state is invalidated and all recorded errors are cleared.
                ConfigKind = value
                Mode = LicenseStatus.Storage
                ActivationState = Global.ActivationState.None
                Invalidate()
                Errors.Clear()
            End Set
        End Property

        <MethodImpl(MethodImplOptions.PreserveSig)>
        Public Function TryLoad() As Boolean
            Dim loaded As Boolean = False
            Try
                If ConfigKind = StorageKind.File Then
                    ' File.OpenText throws when the file is missing; the outer Catch records that
                    ' in Errors and the method returns False.
                    Using reader As StreamReader = File.OpenText(FilePath)
                        SerializedText = reader.ReadToEnd()
                        loaded = True
                    End Using
                End If
                If ConfigKind = StorageKind.Registry Then
                    Dim regKey As RegistryKey = Nothing
                    Dim valueName As String = Nothing
                    Dim location As String = RegistryPath
                    ' Candidate registry locations start at RegistryPath and follow NextLocation
                    ' until one loads. Each failed attempt overwrites Errors(Storage), and a
                    ' success resets it to Nothing.
                    Do
                        Try
                            If TryOpenRegistryKey(regKey, valueName, location, False) Then
                                Using regKey
                                    Dim value As Object = regKey.GetValue(valueName)
                                    ' A missing value throws inside the per-location Try, so it is
                                    ' recorded and the loop moves on to the next location.
                                    If value Is Nothing Then Throw New Exception(EmbeddedText.ReadString(10660))
                                    ' Binary values are decoded as UTF-8, which matches how
                                    ' TrySave writes them. Values of other types leave loaded
                                    ' False without recording an error.
                                    If TypeOf value Is Byte() Then
                                        Dim bytes As Byte() = CType(value, Byte())
                                        SerializedText = Encoding.UTF8.GetString(bytes, 0, bytes.Length)
                                        loaded = True
                                        Errors(LicenseStatus.Storage) = Nothing
                                    ElseIf TypeOf value Is String Then
                                        SerializedText = CStr(value)
                                        loaded = True
                                        Errors(LicenseStatus.Storage) = Nothing
                                    End If
                                End Using
                            End If
                        Catch ex As Exception
                            Errors(LicenseStatus.Storage) = ex
                        End Try
                        If loaded Then
                            Exit Do
                        End If
                        location = NextLocation(location)
                    Loop While location IsNot Nothing
                End If
                If ConfigKind = StorageKind.Resource Then
                    ' CustomerEmail supplies the resource name here and must be non-empty.
                    If CustomerEmail Is Nothing OrElse CustomerEmail = "" Then Throw New Exception(EmbeddedText.ReadString(10755))
                    Dim resourceName As String = CustomerEmail
                    CaptureCallerAssembly()
                    If HostAssembly Is Nothing Then Throw New Exception(EmbeddedText.ReadString(10848))
                    ' Without a comma the whole name is a manifest resource read as ASCII. With
                    ' one, "Res.Strings,License" splits into base name "Res.Strings" and entry
                    ' "License", which are read through a ResourceManager.
                    Dim commaIndex As Integer = resourceName.IndexOf(","c)
                    If commaIndex = -1 Then
                        Dim resourceStream As Stream = HostAssembly.GetManifestResourceStream(resourceName)
                        If resourceStream Is Nothing Then Throw New Exception(EmbeddedText.ReadString(10973))
                        Dim reader As New StreamReader(resourceStream, Encoding.ASCII)
                        SerializedText = reader.ReadToEnd()
                        reader.Close()
                        resourceStream.Close()
                        loaded = True
                    Else
                        Dim baseName As String = resourceName.Substring(0, commaIndex)
                        baseName = baseName.Replace(EmbeddedText.ReadString(11121), "")
                        Dim entryName As String = resourceName.Substring(commaIndex + 1)
                        Dim manager As New Resources.ResourceManager(baseName, HostAssembly)
                        Dim resource As Object = manager.GetObject(entryName)
                        If resource Is Nothing Then Throw New Exception(EmbeddedText.ReadString(10973))
                        ' A resource that is not a String leaves SerializedText as Nothing, yet
                        ' loaded is still set to True.
                        SerializedText = TryCast(resource, String)
                        manager.ReleaseAllResources()
                        loaded = True
                    End If
                End If
                If ConfigKind = StorageKind.IsolatedStorage Then
                    Dim fileName As String = IsolatedFileName
                    Dim rawName As String = fileName
                    Dim braces As Char() = New Char(1) {}
                    braces(0) = "{"c
                    braces(1) = "}"c
                    ' Trim removes any leading and trailing braces, so "{abc}" becomes "abc".
                    fileName = rawName.Trim(braces)
                    ' Failures in this block are swallowed and not recorded in Errors, so a False
                    ' return here may leave an earlier error in place or none at all.
                    Try
                        ' The store is scoped to both user and assembly, so a different user or a
                        ' different calling assembly sees a different file.
                        Using store As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Assembly, CType(Nothing, Type), CType(Nothing, Type))
                            Using fileStream As New IsolatedStorageFileStream(fileName, FileMode.Open, store)
                                Dim reader As New StreamReader(fileStream)
                                SerializedText = reader.ReadToEnd()
                                ' Text that ArrayHelper.IsBlank rejects does not count as loaded.
                                If Not ArrayHelper.IsBlank(SerializedText) Then loaded = True
                                reader.Close()
                            End Using
                        End Using
                    Catch
                    End Try
                End If
                ' A ConfigKind of 0 matches no branch, so an error is recorded and False is
                ' returned.
                If CInt(ConfigKind) = 0 Then Errors(LicenseStatus.Storage) = New InvalidOperationException(EmbeddedText.ReadString(11142))
            Catch ex As Exception
                Errors(LicenseStatus.Storage) = ex
            End Try
            Return loaded
        End Function

        Private Function NextLocation(ByVal location As String) As String
            ' A location that begins with the first embedded string is retried with that string
            ' substituted. Any other location returns Nothing, which ends the registry loops in
            ' TryLoad and TrySave.
            If location.StartsWith(EmbeddedText.ReadString(11207)) Then Return location.Replace(EmbeddedText.ReadString(11207), EmbeddedText.ReadString(11228))
            Return Nothing
        End Function

        <MethodImpl(MethodImplOptions.PreserveSig)>
        Public Function TrySave() As Boolean
            Dim saved As Boolean = False
            Try
                If ConfigKind = StorageKind.File Then
                    ' File.CreateText creates the file or overwrites an existing one.
                    Using writer As StreamWriter = File.CreateText(FilePath)
                        writer.Write(ActivationKey)
                        saved = True
                    End Using
                End If
                If ConfigKind = StorageKind.Registry Then
                    Dim regKey As RegistryKey = Nothing
                    Dim valueName As String = Nothing
                    Dim location As String = RegistryPath
                    Do
                        Try
                            ' The True argument asks for the key to be opened for writing, unlike
                            ' the read-only open in TryLoad.
                            If TryOpenRegistryKey(regKey, valueName, location, True) Then
                                Using regKey
                                    ' The key is stored as a UTF-8 byte array, the binary form
                                    ' that TryLoad decodes.
                                    Dim bytes As Byte() = Encoding.UTF8.GetBytes(ActivationKey)
                                    regKey.SetValue(valueName, bytes)
                                    saved = True
                                    Errors(LicenseStatus.Storage) = Nothing
                                End Using
                            End If
                        Catch ex As Exception
                            Errors(LicenseStatus.Storage) = ex
                        End Try
                        If saved Then
                            Exit Do
                        End If
                        location = NextLocation(location)
                    Loop While location IsNot Nothing
                End If
                ' Resource storage cannot be written; the exception is caught below and recorded
                ' in Errors(Storage), and the method returns False.
                If ConfigKind = StorageKind.Resource Then Throw New InvalidOperationException(EmbeddedText.ReadString(11283))
                If ConfigKind = StorageKind.IsolatedStorage Then
                    Dim fileName As String = IsolatedFileName
                    Dim rawName As String = fileName
                    Dim braces As Char() = New Char(1) {}
                    braces(0) = "{"c
                    braces(1) = "}"c
                    fileName = rawName.Trim(braces)
                    Try
                        Using store As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Assembly, CType(Nothing, Type), CType(Nothing, Type))
                            ' FileMode.Create truncates any existing isolated file before writing.
                            Using fileStream As New IsolatedStorageFileStream(fileName, FileMode.Create, store)
                                Dim writer As New StreamWriter(fileStream)
                                writer.Write(ActivationKey)
                                writer.Close()
                                saved = True
                            End Using
                        End Using
                    Catch
                    End Try
                End If
                ' As in TryLoad, a ConfigKind of 0 saves nothing and records an error.
                If CInt(ConfigKind) = 0 Then Errors(LicenseStatus.Storage) = New InvalidOperationException(EmbeddedText.ReadString(11142))
            Catch ex As Exception
                Errors(LicenseStatus.Storage) = ex
            End Try
            Return saved
        End Function
    End Class

End Namespace
