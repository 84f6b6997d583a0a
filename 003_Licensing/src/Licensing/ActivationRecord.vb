' Holds a set of Short limits (timeout, idle, max seats, absolute, cooldown and Limit) with a bit
' in StateFlags that marks each one as active. Each setter requires IsLoaded2, stores the raw
' value, and then sets or clears the matching bit depending on whether the value is between 1 and
' 32766. The Has* properties read those bits back. Most getters call ValidateLicense2 before
' reading. The *Remaining properties subtract a usage figure from the limit and clamp the result
' at zero; the idle, absolute and cooldown usage figures come from Cell.
Option Explicit On
Option Strict On

Namespace Licensing
Partial Friend Class ActivationRecord
	
	''' <summary>
	''' Bit mapping: Flag14 is timeout, Flag15 is idle, Flag8 is MaxSeats (reported by HasSliding),
	''' Flag9 is absolute, Flag10 is cooldown and Flag11 is Limit. Combo1 gates every read and write
	''' of the Cell counters.
	''' </summary>
	Friend StateFlags As ObjectFlags
	''' <summary>
	''' Setters throw InvalidOperationException while this is False, but getters never check it.
	''' </summary>
	Friend IsLoaded2 As Boolean
	
	Friend TimeoutValue As Short
	Friend IdleValue As Short
	Friend SlidingValue As Short
	Friend AbsoluteValue As Short
	Friend CooldownValue As Short
	Friend MaxItemsValue As Short
	
	Private _createdStamp As CacheTimestamp
	Friend Options As ExportOptions

	Public Property TimeoutMinutes As Short
		Get
			ValidateLicense2()
			Return TimeoutValue
		End Get
		Set(value As Short)
			' The value is stored even when it is out of range, and only the flag records
			' validity. For example, 30 sets Flag14, while 0 or -5 is kept but clears it.
			If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
			TimeoutValue = value
			' 32767 is Short.MaxValue, so this test matches only that value, the same as the "="
			' tests in the other setters.
			If TimeoutValue <= 0 OrElse TimeoutValue >= 32767 Then
				StateFlags = StateFlags And Not ObjectFlags.Flag14
				Return
			End If
			StateFlags = StateFlags Or ObjectFlags.Flag14
		End Set
	End Property

	Public ReadOnly Property HasTimeout As Boolean
		Get
			ValidateLicense2()
			Return Not ((StateFlags And ObjectFlags.Flag14) = 0)
		End Get
	End Property

	Public ReadOnly Property ElapsedMinutes As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			' With Flag13 set, elapsed equals the timeout itself, so TimeoutRemainingMinutes
			' yields 0.
			If (Options And ExportOptions.Flag13) <> 0 Then Return TimeoutMinutes
			If _createdStamp Is Nothing Then Return 0
			' Fix truncates toward zero, so 12.9 minutes since StartedAt gives 12. The time is
			' measured against the local DateTime.Now.
			If (StateFlags And ObjectFlags.Flag14) <> 0 Then Return CShort(Fix((DateTime.Now - _createdStamp.StartedAt).TotalMinutes))
			Return 0
		End Get
	End Property

	Public ReadOnly Property TimeoutRemainingMinutes As Short
		Get
			' For example, a timeout of 30 with 45 minutes elapsed gives -15, which is clamped to
			' 0.
			Dim remaining As Short = TimeoutMinutes - ElapsedMinutes
			If remaining < 0 Then remaining = 0
			Return remaining
		End Get
	End Property

	Public Property IdleMinutes As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return IdleValue
		End Get
		Set(value As Short)
			If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
			IdleValue = value
			If IdleValue <= 0 OrElse IdleValue >= 32767 Then
				StateFlags = StateFlags And Not ObjectFlags.Flag15
				Return
			End If
			StateFlags = StateFlags Or ObjectFlags.Flag15
		End Set
	End Property

	Public Property QuotaUsed As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			' When no Combo1 bit is set, reads return 0 and writes are silently dropped, leaving
			' Cell untouched.
			If (StateFlags And ObjectFlags.Combo1) <> 0 Then Return CShort(Cell.TotalCount)
			Return 0
		End Get
		Set(value As Short)
			Dim isValid As Boolean = ValidateLicense2()
			If (StateFlags And ObjectFlags.Combo1) <> 0 Then Cell.TotalCount = value
		End Set
	End Property

	Public ReadOnly Property IdleRemainingMinutes As Short
		Get
			' For example, IdleMinutes 20 with QuotaUsed 5 gives 15. With Combo1 clear, the full
			' 20 is returned.
			Dim remaining As Short = IdleMinutes - QuotaUsed
			If remaining < 0 Then remaining = 0
			Return remaining
		End Get
	End Property

	Public ReadOnly Property HasIdle As Boolean
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return Not ((StateFlags And ObjectFlags.Flag15) = 0)
		End Get
	End Property

	Public Property MaxSeats As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return SlidingValue
		End Get
		Set(value As Short)
			If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
			SlidingValue = value
			' Zero, a negative value or 32767 clears Flag8. HasSliding, not a seat-named property,
			' reports this bit.
			If SlidingValue <= 0 OrElse SlidingValue = 32767 Then
				StateFlags = StateFlags And Not ObjectFlags.Flag8
				Return
			End If
			StateFlags = StateFlags Or ObjectFlags.Flag8
		End Set
	End Property

	Public ReadOnly Property HasSliding As Boolean
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return Not ((StateFlags And ObjectFlags.Flag8) = 0)
		End Get
	End Property

	Public Property AbsoluteMinutes As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return AbsoluteValue
		End Get
		Set(value As Short)
			If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
			AbsoluteValue = value
			If AbsoluteValue <= 0 OrElse AbsoluteValue = 32767 Then
				StateFlags = StateFlags And Not ObjectFlags.Flag9
				Return
			End If
			StateFlags = StateFlags Or ObjectFlags.Flag9
		End Set
	End Property

	Public Property QuotaReserved As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			If (StateFlags And ObjectFlags.Combo1) <> 0 Then Return CShort(Cell.DaysSinceFirstUse)
			Return 0
		End Get
		Set(value As Short)
			Dim isValid As Boolean = ValidateLicense2()
			If (StateFlags And ObjectFlags.Combo1) <> 0 Then Cell.DaysSinceFirstUse = value
		End Set
	End Property

	Public ReadOnly Property AbsoluteRemainingMinutes As Short
		Get
			' Absolute time is offset by Cell.DaysSinceFirstUse through QuotaReserved. For
			' example, 100 minus 130 clamps to 0.
			Dim remaining As Short = AbsoluteMinutes - QuotaReserved
			If remaining < 0 Then remaining = 0
			Return remaining
		End Get
	End Property

	Public ReadOnly Property HasAbsolute As Boolean
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return Not ((StateFlags And ObjectFlags.Flag9) = 0)
		End Get
	End Property

	Public Property CooldownMinutes As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return CooldownValue
		End Get
		Set(value As Short)
			If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
			CooldownValue = value
			If CooldownValue <= 0 OrElse CooldownValue = 32767 Then
				StateFlags = StateFlags And Not ObjectFlags.Flag10
				Return
			End If
			StateFlags = StateFlags Or ObjectFlags.Flag10
		End Set
	End Property

	Public Property QuotaCommitted As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			If (StateFlags And ObjectFlags.Combo1) <> 0 Then Return CShort(Cell.ActiveDays)
			Return 0
		End Get
		Set(value As Short)
			ValidateLicense2()
			If (StateFlags And ObjectFlags.Combo1) <> 0 Then Cell.ActiveDays = value
		End Set
	End Property

	Public ReadOnly Property CooldownRemainingMinutes As Short
		Get
			' Cooldown is offset by Cell.ActiveDays through QuotaCommitted, with the same zero
			' floor.
			Dim remaining As Short = CooldownMinutes - QuotaCommitted
			If remaining < 0 Then remaining = 0
			Return remaining
		End Get
	End Property

	Public ReadOnly Property HasCooldown As Boolean
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return Not ((StateFlags And ObjectFlags.Flag10) = 0)
		End Get
	End Property

	Public Property Limit As Short
		Get
			Dim isValid As Boolean = ValidateLicense2()
			Return MaxItemsValue
		End Get
		Set(value As Short)
			If Not IsLoaded2 Then Throw New InvalidOperationException(ResourceStrings.DecodeString(27012))
			MaxItemsValue = value
			' Follows the same range rule as the other limits, setting or clearing Flag11.
			If MaxItemsValue <= 0 OrElse MaxItemsValue = 32767 Then
				StateFlags = StateFlags And Not ObjectFlags.Flag11
				Return
			End If
			StateFlags = StateFlags Or ObjectFlags.Flag11
		End Set
	End Property
End Class
End Namespace
