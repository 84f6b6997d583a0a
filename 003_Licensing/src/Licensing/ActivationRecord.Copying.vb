' Loads and saves a license text for an ActivationRecord, and copies one record's state into
' another. The storage used depends on Kind: a plain file, a registry value, a resource embedded
' in the calling assembly, or a per-user isolated-storage file. TryLoad and TrySave choose the
' branch from _kind and never throw. Any failure goes into _errors(ExportOptions.Flag0) and the
' method returns False. CopyFrom runs CopyFromCore, and CopyFromCore runs CopyConfiguration and
' then TransferLinks. The source record loses its stream and link fields to the target.
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Text
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Namespace Licensing
Partial Friend Class ActivationRecord

#Region "ImplementedAssembly"

#Region "AssemblyName"

    ''' <summary>
    ''' Reading this runs ValidateLicense2 first. Setting it needs IsLoaded2 to be true, or it
    ''' throws. It also sets Flag19 for a non-null name and clears it for Nothing, so IsLoaded
    ''' follows whether a name is held.
    ''' </summary>
    <ComVisible(False)>
    Property SourceAssemblyName() As AssemblyName
        Get
            Dim assemblyNameValue As System.Reflection.AssemblyName

            ValidateLicense2()


            assemblyNameValue = _assemblyName


            Return assemblyNameValue
        End Get
        Set(ByVal value As AssemblyName)

            If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))


            _assemblyName = value


            If value Is Nothing Then
                ' The mask lists every flag except Flag19, so this And clears only Flag19 and
                ' leaves all other state bits as they were.
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag20 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            Else
                StateFlags = StateFlags Or ObjectFlags.Flag19
            End If

        End Set
    End Property

    <ComVisible(False)>
    ReadOnly Property IsLoaded() As Boolean
        Get
            ValidateLicense2()
            ' IsLoaded is true only while Flag19 is set, which the SourceAssemblyName setter
            ' controls.
            Return (StateFlags And ObjectFlags.Flag19) <> 0
        End Get
    End Property

    <ComVisible(False)>
    Property IsModified() As Boolean
        Get
            ValidateLicense2()


            ' IsModified reports Flag20. Its setter sets or clears only that bit and needs
            ' IsLoaded2, as SourceAssemblyName does.
            Return (StateFlags And ObjectFlags.Flag20) <> 0
        End Get
        Set(ByVal value As Boolean)

            If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))


            If Not value Then
                ' This mask leaves out only Flag20. Assigning False clears that one bit and keeps
                ' Flag19 and the other flags.
                StateFlags = StateFlags And (ObjectFlags.Flag0 Or ObjectFlags.Flag1 Or ObjectFlags.Flag2 Or ObjectFlags.Flag3 Or ObjectFlags.Flag4 Or ObjectFlags.Flag5 Or ObjectFlags.Flag6 Or ObjectFlags.Flag7 Or ObjectFlags.Flag8 Or ObjectFlags.Flag9 Or ObjectFlags.Flag10 Or ObjectFlags.Flag11 Or ObjectFlags.Flag12 Or ObjectFlags.Flag13 Or ObjectFlags.Flag14 Or ObjectFlags.Flag15 Or ObjectFlags.Flag16 Or ObjectFlags.Flag17 Or ObjectFlags.Flag18 Or ObjectFlags.Flag19 Or ObjectFlags.Flag21 Or ObjectFlags.Flag22 Or ObjectFlags.Flag23 Or ObjectFlags.Flag24 Or ObjectFlags.Flag25 Or ObjectFlags.Flag26 Or ObjectFlags.Flag27 Or ObjectFlags.Flag28 Or ObjectFlags.Flag29 Or ObjectFlags.Flag30 Or ObjectFlags.Flag31)
            Else
                StateFlags = StateFlags Or ObjectFlags.Flag20
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Unlike SourceAssemblyName, this property runs no validation and touches no flags. TryLoad
    ''' reads the backing field after FindCallerAssembly, so it must be set before a resource is
    ''' loaded.
    ''' </summary>
    Property SourceAssembly() As System.Reflection.Assembly
        Get
            Return _sourceAssembly
        End Get
        Set(ByVal value As System.Reflection.Assembly)
            _sourceAssembly = value
        End Set
    End Property

#End Region


    <ComVisible(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Sub CopyFrom(ByVal source As ActivationRecord)


        ' The core copy runs first, because CopyConfiguration overwrites StateFlags, and Edition
        ' is assigned only after that.
        Me.CopyFromCore(source)


        Edition = source.Edition


    End Sub


#Region "BaseMemberImpl"

    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Overloads Overridable Sub CopyFromCore(ByVal source As ActivationRecord)

#Region "Body"
        ' The order matters. Configuration and flags come first, then the shared counter and
        ' tracker, then TransferLinks, which takes fields out of source.
        Me.CopyConfiguration(source)
        ProductCode2 = source.ProductCode2
        _counter = source._counter
        If Not _counter Is Nothing Then
            ' _counter and _tracker are not duplicated here: both records refer to the same
            ' objects. Owner is then pointed at this record, so the source no longer owns them.
            _counter.Owner = Me
        End If
        _tracker = source._tracker
        If Not _tracker Is Nothing Then
            _tracker.Owner = Me
        End If
        Options = source.Options
        Me.TransferLinks(source)
#End Region

    End Sub

    ''' <summary>
    ''' TransferLinks moves ownership rather than sharing it. Each field is taken from other and
    ''' cleared there, so the stream, stamp, retry and both links end up held by only one record.
    ''' </summary>
    Private Sub TransferLinks(ByVal other As ActivationRecord)

        _cacheStream = other._cacheStream
        other._cacheStream = Nothing
        _createdStamp = other._createdStamp
        other._createdStamp = Nothing
        _pendingRetry = other._pendingRetry
        other._pendingRetry = Nothing
        _primaryLink = other._primaryLink
        _secondaryLink = other._secondaryLink
        other._primaryLink = Nothing
        other._secondaryLink = Nothing
    End Sub


    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Sub CopyConfiguration(ByVal source As ActivationRecord)

        ' The whole StateFlags value is copied, so Flag19 (IsLoaded) and Flag20 (IsModified) come
        ' across exactly as they stand on source.
        Me.StateFlags = source.StateFlags

        Me.Policy = source.Policy

        Me.Usage = source.Usage

        Me.KindCode = source.KindCode

        ' LicenseData goes through TextUtilities.CopyBytes, while CertificateData and
        ' SignatureBlob below are assigned directly.
        Me.LicenseData = TextUtilities.CopyBytes(source.LicenseData)

        Me.CreatedAt = source.CreatedAt

        Me.ExpiresAt = source.ExpiresAt

        Me.CertificateData = source.CertificateData

        Me._installCode = source._installCode

        Me.SlidingValue = source.SlidingValue

        Me.Label = source.Label

        Me.SignatureBlob = source.SignatureBlob

        Me.AbsoluteValue = source.AbsoluteValue

        Me.CooldownValue = source.CooldownValue

        Me.MaxItemsValue = source.MaxItemsValue

        Me._remainingUses = source._remainingUses

        Me.TimeoutValue = source.TimeoutValue

        Me.IdleValue = source.IdleValue

        Me._usageCount = source._usageCount

        Me._licenseKey2 = source._licenseKey2

        Me._licenseOwner = source._licenseOwner

        Me.LifetimeValue = source.LifetimeValue

        Me.ProcessId = source.ProcessId

        Me._customData = source._customData

        Me._userData = source._userData


        ' AssemblyName.Clone gives this record its own AssemblyName, so later edits do not reach
        ' source. A null source name stays Nothing.
        Me._assemblyName = TryCast(If(source._assemblyName Is Nothing, Nothing, source._assemblyName.Clone()), System.Reflection.AssemblyName)


        ' Dispose2(True) runs only after every field has been copied.
        Me.Dispose2(True)


    End Sub

#End Region

    ''' <summary>
    ''' Changing Kind resets Options, Edition and the recorded errors, and calls Dispose3. Anything
    ''' learned under the previous storage kind is therefore discarded before the next TryLoad or
    ''' TrySave.
    ''' </summary>
    Public Property Kind() As Phase
        Get
            Return _kind
        End Get
        Set(ByVal value As Phase)
            _kind = value
            Options = ExportOptions.Flag0
            Edition = Licensing.Status.Idle
            Me.Dispose3()
            _errors.Clear()
        End Set
    End Property
    ''' <summary>
    ''' Only one branch below matches, because _kind does not change inside the method. c becomes
    ''' True only on a successful read into LicensedTo. Every exception is caught and stored in
    ''' _errors(Flag0) instead of being thrown.
    ''' </summary>
    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Overridable Function TryLoad() As Boolean

        Dim c As Boolean = False
        Try
            If _kind = Phase.Reading Then
                Using reader As StreamReader = File.OpenText(LicenseFilePath)
                    LicensedTo = reader.ReadToEnd()
                    c = True
                End Using
            End If


            If _kind = Phase.Writing Then
                Dim registryKey As RegistryKey = Nothing

                Dim valueName As String = Nothing

                ' ContactEmail is used as the first registry location. If a try fails,
                ' GetNextCandidate gives the next location, and the loop stops at the first
                ' success or when no candidate is left.
                Dim keyPath As String = ContactEmail

                Do
                    Try

                        If OpenRegistryKey(registryKey, valueName, keyPath, False) Then
                            Using key As RegistryKey = registryKey
                                Dim value As Object = key.GetValue(valueName)
                                If value Is Nothing Then
                                    ' A missing value is raised as an exception so the Catch
                                    ' records it, and the loop then moves on to the next
                                    ' candidate.
                                    Throw New Exception(ResourceStrings.DecodeString(29810))
                                End If
                                ' Both binary and string values are accepted. Binary data is read
                                ' as UTF-8, which matches what TrySave writes. A value of any
                                ' other type leaves c False, so the loop goes on.
                                If TypeOf value Is Byte() Then
                                    Dim byteArr As Byte() = CType(value, Byte())
                                    LicensedTo = System.Text.Encoding.UTF8.GetString( _
                                     byteArr, 0, byteArr.Length)
                                    c = True
                                    ' On success the error left by an earlier failed candidate is
                                    ' cleared, so a fallback that works does not report a stale
                                    ' failure.
                                    _errors(ExportOptions.Flag0) = Nothing
                                ElseIf TypeOf value Is String Then

                                    LicensedTo = CStr(value)
                                    c = True
                                    _errors(ExportOptions.Flag0) = Nothing
                                End If
                            End Using
                        End If
                    Catch ex As Exception
                        _errors(ExportOptions.Flag0) = ex
                    End Try

                    If c Then Exit Do

                    keyPath = Me.GetNextCandidate(keyPath)

                Loop While keyPath IsNot Nothing

            End If

            If _kind = Phase.Committing Then
                If _resourceName Is Nothing OrElse _resourceName = "" Then _
                      Throw New Exception(ResourceStrings.DecodeString(29905))

                Dim resourceName As String = _resourceName

                FindCallerAssembly()
                If _sourceAssembly Is Nothing Then _
                    Throw New Exception(ResourceStrings.DecodeString(29998))

                ' A name without a comma is taken as a manifest resource name and read as ASCII
                ' text. Otherwise the part before the first comma is the ResourceManager base name
                ' and the rest is the resource key.
                Dim index As Integer = resourceName.IndexOf(","c)
                If index = -1 Then
                    Dim stream As Stream = _sourceAssembly.GetManifestResourceStream(resourceName)
                    If stream Is Nothing Then Throw New Exception(ResourceStrings.DecodeString(30123))
                    Dim reader As StreamReader = New StreamReader(stream, System.Text.Encoding.ASCII)
                    LicensedTo = reader.ReadToEnd()
                    reader.Close()
                    stream.Close()
                    c = True
                Else
                    Dim baseName As String = resourceName.Substring(0, index)
                    baseName = baseName.Replace(ResourceStrings.DecodeString(30271), "")
                    Dim resName As String = resourceName.Substring(index + 1)

                    Dim rm As System.Resources.ResourceManager = _
                         New System.Resources.ResourceManager(baseName, _sourceAssembly)

                    Dim o As Object = rm.GetObject(resName)
                    If o Is Nothing Then Throw New Exception(ResourceStrings.DecodeString(30123))

                    ' TryCast means a resource that is not a String sets LicensedTo to Nothing,
                    ' yet c is still set to True.
                    LicensedTo = TryCast(o, String)

                    rm.ReleaseAllResources()
                    c = True
                End If
            End If

            If _kind = Phase.Closed Then
                Dim fileName As String = ProductCode
                ' The braces are trimmed from the product code to make the file name, so "{ABC}"
                ' becomes "ABC".
                fileName = fileName.Trim(New Char() {"{"c, "}"c})
                Try

                    Using store As IsolatedStorageFile = System.IO.IsolatedStorage.IsolatedStorageFile.GetStore( _
                     IsolatedStorageScope.User Or IsolatedStorageScope.Assembly, Nothing, Nothing)

                        Using storeStream As IsolatedStorageFileStream = _
                             New IsolatedStorageFileStream(fileName, FileMode.Open, store)

                            Dim reader As New StreamReader(storeStream)
                            LicensedTo = reader.ReadToEnd()
                            ' Unlike the other branches, an empty or null text here counts as
                            ' failure.
                            If Not TextUtilities.IsNullOrEmpty(LicensedTo) Then c = True
                            reader.Close()
                        End Using
                    End Using
                Catch
                End Try
            End If

            If _kind = Phase.None Then
                ' Phase.None has no storage, so it records an InvalidOperationException and
                ' returns False.
                _errors(ExportOptions.Flag0) = New InvalidOperationException(ResourceStrings.DecodeString(30292))
            End If
        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex

        End Try

        Return c
    End Function

    ''' <summary>
    ''' A candidate that starts with the first decoded prefix is rewritten with the second.
    ''' String.Replace replaces every occurrence, not only the leading one. Any other candidate
    ''' returns Nothing, which ends the registry retry loops.
    ''' </summary>
    Private Function GetNextCandidate(ByVal candidate As String) As String
        If candidate.StartsWith(ResourceStrings.DecodeString(30357)) Then
            Return candidate.Replace(ResourceStrings.DecodeString(30357), ResourceStrings.DecodeString(30378))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' TrySave mirrors TryLoad for each Kind, but it writes ProductCode2 rather than LicensedTo. It
    ''' follows the same rules: no exceptions escape, and failures are recorded in _errors(Flag0).
    ''' </summary>
    <MethodImpl(MethodImplOptions.PreserveSig)>
    Public Overridable Function TrySave() As Boolean


        Dim c As Boolean = False
        Try
            If _kind = Phase.Reading Then

                ' File.CreateText creates or truncates the file at LicenseFilePath, so any earlier
                ' content is replaced.
                Using writer As StreamWriter = File.CreateText(LicenseFilePath)
                    writer.Write(ProductCode2)
                    c = True
                End Using
            End If


            If _kind = Phase.Writing Then
                Dim registryKey As RegistryKey = Nothing

                Dim valueName As String = Nothing

                Dim keyPath As String = ContactEmail

                Do
                    Try

                        ' The True argument asks for a writable key, and registry candidates are
                        ' tried in the same order as in TryLoad.
                        If OpenRegistryKey(registryKey, valueName, keyPath, True) Then
                            Using key As RegistryKey = registryKey
                                ' The value is stored as UTF-8 bytes, which TryLoad turns back
                                ' into text through its Byte() branch.
                                Dim data() As Byte = Encoding.UTF8.GetBytes(ProductCode2)
                                key.SetValue(valueName, data)
                                c = True
                                _errors(ExportOptions.Flag0) = Nothing
                            End Using
                        End If
                    Catch ex As Exception
                        _errors(ExportOptions.Flag0) = ex
                    End Try

                    If c Then Exit Do

                    keyPath = Me.GetNextCandidate(keyPath)

                Loop While keyPath IsNot Nothing

            End If

            If _kind = Phase.Committing Then
                ' Embedded resources cannot be written. The exception is caught by the outer
                ' handler, so TrySave records it and returns False.
                Throw New InvalidOperationException(ResourceStrings.DecodeString(30433))
            End If

            If _kind = Phase.Closed Then

                Dim fileName As String = ProductCode
                fileName = fileName.Trim(New Char() {"{"c, "}"c})
                Try

                    Using store As IsolatedStorageFile = System.IO.IsolatedStorage.IsolatedStorageFile.GetStore( _
                     IsolatedStorageScope.User Or IsolatedStorageScope.Assembly, Nothing, Nothing)

                        Using storeStream As IsolatedStorageFileStream = _
                             New IsolatedStorageFileStream(fileName, FileMode.Create, store)

                            Dim writer As New StreamWriter(storeStream)
                            writer.Write(ProductCode2)
                            writer.Close()
                            c = True
                        End Using
                    End Using
                Catch
                End Try
            End If


            If _kind = Phase.None Then
                _errors(ExportOptions.Flag0) = New InvalidOperationException(ResourceStrings.DecodeString(30292))
            End If

        Catch ex As Exception
            _errors(ExportOptions.Flag0) = ex
        End Try

        Return c
    End Function

End Class
End Namespace
