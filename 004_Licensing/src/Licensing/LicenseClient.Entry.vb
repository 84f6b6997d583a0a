' Partial part of the license client that validates its stored keys, disposes its background
' workers, and exposes the license entry's fields. Each getter calls IsValidated before reading
' its backing field, and each setter throws InvalidOperationException until IsInitialized is true.
' Most setters also keep one Permissions bit in Flags in step with whether their field holds a
' value, and several Has properties read those bits back. The bits are hash to Reset, algorithm to
' Read, expiration to Modify, period to Tag and payload to Share.
Namespace Licensing

	Partial Friend NotInheritable Class LicenseClient

		Public Event Changed As EntryChangedHandler

		''' <summary>
		''' Checks run in a fixed order: ActivationKey first, then StoredLicenseKey and CryptoKey
		''' together. The first missing one sets message and returns False. When all three are
		''' present, message is left untouched and the result is whatever DecryptToken returns for
		''' this instance and CryptoKey.
		''' </summary>
		Friend Function Validate(ByRef message As String) As Boolean
			If ArrayHelper.IsNullOrEmpty(Me.ActivationKey) Then
				message = EmbeddedText.ReadString(7962)
				Return False
			End If
			If ArrayHelper.IsNullOrEmpty(Me.StoredLicenseKey) OrElse ArrayHelper.IsNullOrEmpty(Me.CryptoKey) Then
				message = EmbeddedText.ReadString(8258)
				Return False
			End If
			Return CryptoHelper.DecryptToken(Me, Me.CryptoKey)
		End Function

		Public Sub Dispose()
			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Only an explicit dispose with Mode other than None does any work, so Dispose(False) does
		''' nothing. Any exception from the release steps is stored in Errors under
		''' LicenseStatus.Disposing instead of propagating, so Dispose does not throw and the steps
		''' after the failing one are skipped.
		''' </summary>
		Protected Sub Dispose(ByVal disposing As Boolean)
			Try
				If disposing Then
					If Me.Mode <> LicenseStatus.None Then
						Me.CloseStream(True)
						Me.ReleaseRefreshTimer()
						Me.ReleaseUsageTimer()
						Me.StopPolling()
						Me.StopTimer(True)
						Me.CheckActivationState()
					End If
				End If
			Catch ex As Exception
				Me.Errors(LicenseStatus.Disposing) = ex
			End Try
		End Sub

		Friend Property HashData() As Byte()
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Me.Hash
			End Get
			Set(ByVal value As Byte())
				' An array of exactly 255 bytes is accepted, while 256 bytes throws. Null is
				' allowed and clears the Reset bit.
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				If value IsNot Nothing AndAlso value.Length > 255 Then Throw New Exception(EmbeddedText.ReadString(8470))
				Me.Hash = ArrayHelper.Copy(value)
				If Not ArrayHelper.IsNullOrEmpty(Me.Hash) Then
					Me.Flags = Me.Flags Or Permissions.Reset
					Return
				End If
				' Clearing works by ANDing with a mask that leaves out only Reset. Any bit that is
				' not listed in the mask is dropped along with it.
				Me.Flags = Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Pack Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
			End Set
		End Property

		Public ReadOnly Property HasHash() As Boolean
			Get
				Dim validated As Boolean = Me.IsValidated()
				If Me.Hash IsNot Nothing Then Return Me.Hash.Length > 0
				Return False
			End Get
		End Property

		Public Property Algorithm() As AlgorithmKind
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Me.AlgorithmKind
			End Get
			Set(ByVal value As AlgorithmKind)
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				Me.AlgorithmKind = value
				' Any non-zero kind sets Read. Zero clears Read through a mask that omits it.
				If Me.AlgorithmKind <> 0 Then
					Me.Flags = Me.Flags Or Permissions.Read
					Return
				End If
				Me.Flags = Me.Flags And (Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
			End Set
		End Property

		Public ReadOnly Property HasAlgorithm() As Boolean
			Get
				Dim validated As Boolean = Me.IsValidated()
				' Presence is judged against AlgorithmKind.None2, not against the zero value that
				' the setter tests.
				Return Not (Me.AlgorithmKind = AlgorithmKind.None2)
			End Get
		End Property

		Public ReadOnly Property Created() As DateTime
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Me.CreatedTime
			End Get
		End Property

		Public Property CreatedFileTime() As Long
			Get
				Dim validated As Boolean = Me.IsValidated()
				' DateTime.MinValue stands for "no creation time" and maps to 0 rather than to a
				' file time.
				If Me.CreatedTime = DateTime.MinValue Then Return 0L
				Return Me.CreatedTime.ToFileTime()
			End Get
			Set(ByVal value As Long)
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				' FromFileTime reads the value as UTC ticks since 1601 and returns local time.
				' Setting 0 therefore stores a date in 1601, not MinValue.
				Me.CreatedTime = DateTime.FromFileTime(value)
			End Set
		End Property

		Public Property Expiration() As DateTime
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Me.ExpiresAt
			End Get
			Set(ByVal value As DateTime)
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				Me.ExpiresAt = value
				' Any date below DateTime.MaxValue counts as a real expiration and sets Modify.
				' MaxValue means "never expires" and clears it.
				If Me.ExpiresAt < DateTime.MaxValue Then
					Me.Flags = Me.Flags Or Permissions.Modify
					Return
				End If
				Me.Flags = Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
			End Set
		End Property

		Public Property Period() As TimeSpan
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Me.Duration
			End Get
			Set(ByVal value As TimeSpan)
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				Me.Duration = value
				' A zero TimeSpan clears Tag, which HasPeriod reads. Any non-zero span, negative
				' ones included, sets it.
				If Me.Duration.Ticks = 0L Then
					Me.Flags = Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or Permissions.Scan Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
					Return
				End If
				Me.Flags = Me.Flags Or Permissions.Tag
			End Set
		End Property

		Public ReadOnly Property HasPeriod() As Boolean
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Not ((Me.Flags And Permissions.Tag) = 0)
			End Get
		End Property

		Public ReadOnly Property InheritedExpiration() As DateTime
			Get
				Dim validated As Boolean = Me.IsValidated()
				' While the Layout bit is set, the value comes from Parent, which must then be
				' non-null. Lookups walk up the chain until an entry without Layout returns
				' MinValue.
				If (Me.Flags And Permissions.Layout) <> 0 Then Return Me.Parent.InheritedExpiration
				Return DateTime.MinValue
			End Get
		End Property

		Public ReadOnly Property HasExpiration() As Boolean
			Get
				Dim validated As Boolean = Me.IsValidated()
				' The bit is set only by the Expiration setter with a date below MaxValue.
				Return Not ((Me.Flags And Permissions.Modify) = 0)
			End Get
		End Property

		Public Property MachineId() As String
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Me.HardwareId
			End Get
			Set(ByVal value As String)
				' The string is stored with no flag change. HasMachineId tests the string itself.
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				Me.HardwareId = value
			End Set
		End Property

		Public ReadOnly Property HasMachineId() As Boolean
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Not ArrayHelper.IsNullOrEmpty(Me.HardwareId)
			End Get
		End Property

		Public Property Payload() As Byte()
			Get
				Dim validated As Boolean = Me.IsValidated()
				Return Me.Blob
			End Get
			Set(ByVal value As Byte())
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				' Null and zero-length arrays are treated alike: the field becomes Nothing and
				' Share is cleared.
				If value Is Nothing OrElse value.Length = 0 Then
					Me.Blob = Nothing
					Me.Flags = Me.Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or Permissions.Create Or Permissions.Modify Or Permissions.Append Or Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
					Return
				End If
				' The caller's array is stored by reference, so later changes the caller makes to
				' it show through Payload.
				Me.Blob = value
				Me.Flags = Me.Flags Or Permissions.Share
			End Set
		End Property

		Public Property PayloadBase64() As String
			Get
				Dim validated As Boolean = Me.IsValidated()
				' Base64 text is produced only when the Share bit is set, and otherwise the result
				' is String.Empty. For example, bytes 1, 2, 3 give "AQID".
				If Me.HasPayload Then Return Convert.ToBase64String(Me.Blob)
				Return String.Empty
			End Get
			Set(ByVal value As String)
				If Not Me.IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
				' A null or empty string is ignored and leaves any existing payload in place.
				' Clearing the payload requires the Payload property.
				If value Is Nothing OrElse value.Length = 0 Then Return
				' Text that is not valid Base64 makes Convert.FromBase64String throw
				' FormatException before anything is stored. "AQID" decodes to three bytes and
				' then goes through the Payload setter, which sets Share.
				Dim bytes As Byte() = Convert.FromBase64String(value)
				Me.Payload = bytes
			End Set
		End Property

		Public ReadOnly Property HasPayload() As Boolean
			Get
				Dim validated As Boolean = Me.IsValidated()
				' The result mirrors the Share bit that the Payload setter maintains, rather than
				' checking Blob directly.
				Return Not ((Me.Flags And Permissions.Share) = 0)
			End Get
		End Property

	End Class

End Namespace
