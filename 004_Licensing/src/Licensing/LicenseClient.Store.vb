Imports System.Runtime.InteropServices

Imports Microsoft.Win32

Namespace Licensing
	Partial Friend NotInheritable Class LicenseClient

		Public Event ValueSet As ProgressHandler
		Protected Friend Sub SetValue(ByVal data As Byte())
			If ValueSetEvent IsNot Nothing Then
				Dim args As New ByteChunkEventArgs(data)
				RaiseEvent ValueSet(Me, args)
				If args._handledFlag Then
					Return
				End If
			End If
			' Handlers get first claim on the data; if one sets the handled flag, the registry is
			' not written at all.
			Using registryKey As RegistryKey = OpenSettingsKey(True)
				If registryKey IsNot Nothing Then
					' A Nothing name writes the key's default value, so each key holds exactly one
					' record.
					registryKey.SetValue(Nothing, data)
				End If
			End Using
		End Sub
		Private Function OpenSettingsKey(ByVal writable As Boolean) As RegistryKey
			' The settings record's key name hashes ActivationKey plus a fixed suffix, so it never
			' shares a key with the activation record from OpenRegistryKey.
			Dim text As String = ArrayHelper.HashKey(ActivationKey & EmbeddedText.ReadString(13418))
			Dim registryKey As RegistryKey = Nothing
			Try
				If writable Then
					' The machine-wide hive is tried first. Any exception, such as denied write
					' access, is swallowed so the user hive can be tried next.
					registryKey = Registry.ClassesRoot.CreateSubKey(EmbeddedText.ReadString(13064) & text & EmbeddedText.ReadString(11553))
				Else
					registryKey = Registry.ClassesRoot.OpenSubKey(EmbeddedText.ReadString(13064) & text & EmbeddedText.ReadString(11553), False)
				End If
			Catch
			End Try
			' A Nothing return means neither hive could be opened, and callers then skip the read
			' or write.
			If registryKey Is Nothing Then
				Try
					If writable Then
						registryKey = Registry.CurrentUser.CreateSubKey(EmbeddedText.ReadString(13077) & text & EmbeddedText.ReadString(11553))
					Else
						registryKey = Registry.CurrentUser.OpenSubKey(EmbeddedText.ReadString(13077) & text & EmbeddedText.ReadString(11553), False)
					End If
				Catch
				End Try
			End If
			Return registryKey
		End Function
		Public Event ValueRequested As StoreEntry
		Protected Friend Function RequestValue() As Byte()
			' A handler that sets the handled flag supplies the bytes itself, even Nothing, and
			' the registry is not read.
			If ValueRequestedEvent IsNot Nothing Then
				Dim args As New DataChunkEventArgs(Nothing)
				RaiseEvent ValueRequested(Me, args)
				If args._handledFlag Then
					Return args._chunkBytes
				End If
			End If
			Using registryKey As RegistryKey = OpenRegistryKey(False)
				If registryKey IsNot Nothing Then
					Dim value As Object = registryKey.GetValue(Nothing)
					' Anything other than a byte array, or a missing value, comes back as Nothing.
					Return TryCast(value, Byte())
				End If
			End Using
			Return Nothing
		End Function
		Public Event ValueStored As StoreEntry
		Protected Friend Sub StoreValue(ByVal data As Byte())
			If ValueStoredEvent IsNot Nothing Then
				Dim args As New DataChunkEventArgs(data)
				RaiseEvent ValueStored(Me, args)
				If args._handledFlag Then
					Return
				End If
			End If
			Using registryKey As RegistryKey = OpenRegistryKey(True)
				If registryKey IsNot Nothing Then
					registryKey.SetValue(Nothing, data)
				End If
			End Using
		End Sub
		Private Function OpenRegistryKey(ByVal writable As Boolean) As RegistryKey
			' The key name hashes ActivationKey alone, so changing ActivationKey moves where the
			' record is read and written.
			Dim text As String = ArrayHelper.HashKey(ActivationKey)
			Dim registryKey As RegistryKey = Nothing
			Try
				If writable Then
					registryKey = Registry.ClassesRoot.CreateSubKey(EmbeddedText.ReadString(13064) & text & EmbeddedText.ReadString(11553))
				Else
					registryKey = Registry.ClassesRoot.OpenSubKey(EmbeddedText.ReadString(13064) & text & EmbeddedText.ReadString(11553), False)
				End If
			Catch
			End Try
			' Unlike the first attempt, this user-hive attempt is not wrapped in a Try, so its
			' exceptions reach the caller.
			If registryKey Is Nothing Then
				If writable Then
					registryKey = Registry.CurrentUser.CreateSubKey(EmbeddedText.ReadString(13077) & text & EmbeddedText.ReadString(11553))
				Else
					registryKey = Registry.CurrentUser.OpenSubKey(EmbeddedText.ReadString(13077) & text & EmbeddedText.ReadString(11553), False)
				End If
			End If
			Return registryKey
		End Function
		Public Property Token() As String
			Get
				Dim flag As Boolean = Me.IsValidated()
				Return Me.ChallengeToken
			End Get
			Set(ByVal value As String)
				' Every state setter requires initialization first, so state cannot be set before
				' the activation data is loaded.
				If Not Me.IsInitialized Then
					Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				End If
				Me.ChallengeToken = value
				' A non-empty token sets Seal. Nothing or an empty string clears it.
				If Me.ChallengeToken IsNot Nothing AndAlso Me.ChallengeToken.Length > 0 Then
					Me.Flags = (Me.Flags Or Permissions.Seal)
				Else
					' The mask keeps every listed flag and drops Seal. Any Permissions member
					' missing from this list is dropped too, so new members must be added here and
					' to the matching masks below.
					Me.Flags = (Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Reset Or Permissions.Pack Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse))
				End If
			End Set
		End Property
		Public ReadOnly Property IsSealed() As Boolean
			Get
				Dim flag As Boolean = Me.IsValidated()
				Return (Me.Flags And Permissions.Seal) <> CType(0, Permissions)
			End Get
		End Property
		Public ReadOnly Property AliasName() As String
			Get
				Dim flag As Boolean = Me.IsValidated()
				Return Me.[Alias]
			End Get
		End Property
		Public Property IsPersistent() As Boolean
			Get
				Dim flag As Boolean = Me.IsValidated()
				Return (Me.Options And AssemblyNameFlags.Persistent) <> CType(0, AssemblyNameFlags)
			End Get
			Set(ByVal value As Boolean)
				If Not Me.IsInitialized Then
					Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				End If
				If value Then
					Me.Options = (Me.Options Or AssemblyNameFlags.Persistent)
				Else
					Me.Options = (Me.Options And Not AssemblyNameFlags.Persistent)
				End If
			End Set
		End Property
		Public Property IsCached() As Boolean
			Get
				Dim flag As Boolean = Me.IsValidated()
				Return (Me.Flags And Permissions.Pack) <> CType(0, Permissions)
			End Get
			Set(ByVal value As Boolean)
				If Not Me.IsInitialized Then
					Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				End If
				If value Then
					Me.Flags = (Me.Flags Or Permissions.Pack)
				Else
					' The same mask as for Seal, but with Pack left out and Seal kept.
					Me.Flags = (Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse))
				End If
			End Set
		End Property
		Public Property IsScanned() As Boolean
			Get
				Dim flag As Boolean = Me.IsValidated()
				Return (Me.Flags And Permissions.Scan) <> CType(0, Permissions)
			End Get
			Set(ByVal value As Boolean)
				If Not Me.IsInitialized Then
					Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				End If
				If value Then
					Me.Flags = (Me.Flags Or Permissions.Scan)
				Else
					' Here Scan is the member left out of the mask.
					Me.Flags = (Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse))
				End If
			End Set
		End Property
		<ComVisible(False)>
		Public Property IsHidden2() As Boolean
			Get
				Dim flag As Boolean = Me.IsValidated()
				Return (Me.Flags And Permissions.Merge) <> CType(0, Permissions)
			End Get
			Set(ByVal value As Boolean)
				If Not Me.IsInitialized Then
					Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				End If
				If value Then
					Me.Flags = (Me.Flags Or Permissions.Merge)
					Return
				End If
				' Here Merge is the member left out of the mask.
				Me.Flags = (Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse))
			End Set
		End Property
		Public Overloads Sub SetSetting(ByVal key As String, ByVal value As String)
			If key Is Nothing Then
				Throw New ArgumentNullException(EmbeddedText.ReadString(13431))
			End If
			' The indexer adds a new key or overwrites an existing one. Every change is saved at
			' once.
			Me.SettingsStore.Entries(key) = value
			Me.SettingsStore.Save()
		End Sub
		Public Overloads Function TryGetSetting(ByVal key As String, <Out()> ByRef value As String) As Boolean
			If key Is Nothing Then
				Throw New ArgumentNullException(EmbeddedText.ReadString(13431))
			End If
			value = Nothing
			' True means only that the key exists. The value is still Nothing if the stored entry
			' is not a String.
			If Me.SettingsStore.Entries.ContainsKey(key) Then
				value = TryCast(Me.SettingsStore.Entries(key), String)
				Return True
			End If
			Return False
		End Function
		Public Overloads Sub RemoveSetting(ByVal key As String)
			If key Is Nothing Then
				Throw New ArgumentNullException(EmbeddedText.ReadString(13431))
			End If
			' Removing a key that is not present still triggers a save.
			Me.SettingsStore.Entries.Remove(key)
			Me.SettingsStore.Save()
		End Sub
		Public Overloads Sub ClearSettings()
			Me.SettingsStore.Entries.Clear()
			Me.SettingsStore.Save()
		End Sub
		Public Event Changed2 As ValueChangedHandler

	End Class
End Namespace
