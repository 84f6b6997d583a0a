Imports System.Threading

Namespace Licensing
''' <summary>
''' Tracks the first and last use dates plus the day, launch and total counters for an
''' ActivationRecord, stored as a fixed 28-byte blob through OnReadLicense and OnWriteLicense. Data
''' loads lazily on the first property read or clock check, and each setter, RecordLaunch,
''' UndoIncrements and Reset saves at once. RecordLaunch raises the counters unless the clock looks
''' set back, and it flags what it raised so that UndoIncrements can reverse exactly that. A failed
''' read, or a stored date later than now on a compressed record, puts the tracker into a locked-out
''' state at the 32767 ceiling.
''' </summary>
Friend Class UsageTracker

    Public Sub New(record As ActivationRecord)
        Me.Storage = record
    End Sub

    ''' <summary>
    ''' The last-use date before any launch, and the first-use date in the locked-out state.
    ''' </summary>
    Private Shared MinDate As New DateTime(1900, 1, 1)

    Friend Storage As ActivationRecord
    Private mLoaded As Boolean
    ''' <summary>
    ''' Set by RecordLaunch and cleared by UndoIncrements, so an undo reverses only what the last
    ''' launch changed.
    ''' </summary>
    Friend DayIncremented As Boolean
    Friend LaunchIncremented As Boolean

    Private mActiveDays As Integer
    Private mLaunchCount As Integer
    Private mTotalCount As Integer

    ''' <summary>
    ''' Applies to a fresh record; Load replaces it when stored data exists.
    ''' </summary>
    Private mFirstUse As DateTime = DateTime.Now
    Private mLastUse As DateTime = MinDate

    ''' <summary>
    ''' Cached tamper result: -1 means not yet checked, 1 means tampered and 0 means not; it is
    ''' computed at most once per instance.
    ''' </summary>
    Friend ClockCheck As Integer = -1

    Private Sub EnsureLoaded()
        If Not mLoaded Then
            Load()
            mLoaded = True
        End If
    End Sub

    Friend ReadOnly Property FirstUseDate() As DateTime
        Get
            EnsureLoaded()
            Return Me.mFirstUse
        End Get
    End Property

    Friend ReadOnly Property LastUseDate() As DateTime
        Get
            EnsureLoaded()
            Return Me.mLastUse
        End Get
    End Property

    Friend Property ActiveDays() As Integer
        Get
            EnsureLoaded()
            Return mActiveDays
        End Get
        Set(value As Integer)
            EnsureLoaded()
            mActiveDays = value
            Save()
        End Set
    End Property

    Friend Property LaunchCount() As Integer
        Get
            EnsureLoaded()
            Return mLaunchCount
        End Get
        Set(value As Integer)
            EnsureLoaded()
            mLaunchCount = value
            Save()
        End Set
    End Property

    Friend Property DaysSinceFirstUse() As Integer
        Get
            EnsureLoaded()

            ' Counts calendar days inclusively, so first use today gives 1 and yesterday gives 2.
            ' A future first use, or one more than 32767 days back such as MinDate, reports 32767.
            Dim differenceSpan As TimeSpan = DateTime.Now.Date - FirstUseDate.Date
            Dim days As Integer = 0
            If differenceSpan.Days < 0 OrElse differenceSpan.Days > 32767 Then
                days = 32767
            Else
                days = differenceSpan.Days + 1
            End If

            Return days
        End Get
        Set(value As Integer)
            EnsureLoaded()
            ' Setting n puts first use n days before now, so the getter then returns n + 1.
            mFirstUse = DateTime.Now.AddDays(-value)
            Save()
        End Set
    End Property

    Friend Property TotalCount() As Integer
        Get
            EnsureLoaded()
            Return mTotalCount
        End Get
        Set(value As Integer)
            EnsureLoaded()
            mTotalCount = value
            Save()
        End Set
    End Property

    Public Sub Reset()
        ' Reset does not mark the tracker loaded, so the next property read reloads the values
        ' just saved.
        Me.mFirstUse = DateTime.Now
        Me.mLastUse = MinDate

        mActiveDays = 0
        mLaunchCount = 0
        mTotalCount = 0
        Save()
    End Sub

    Friend Overridable Function Save() As Boolean
        Dim data() As Byte = Serialize()
        If data IsNot Nothing Then
            Me.Storage.OnWriteLicense(data)
        End If
        Return False
    End Function

    Private Sub LockOut()
        ' 32767 is the ceiling that every increment respects; with MinDate as first use,
        ' DaysSinceFirstUse also reads 32767.
        mLaunchCount = 32767
        mActiveDays = 32767
        mTotalCount = 32767
        mFirstUse = MinDate
    End Sub

    ' Set to the locked-down state, when the first attempt to get
    ' the infos fail.
    Friend Overridable Sub Load()
        ' Marked loaded first because IsClockTampered below reaches EnsureLoaded through
        ' DetectClockTampering, and without this flag Load would call itself again.
        mLoaded = True

        Dim stored() As Byte = Nothing
        Try
            stored = Storage.OnReadLicense()
        Catch
            ' If reading the security info in fails, consider it locked out.
            LockOut()
            ' Rethrows after locking out, so the in-memory values stay locked even when the caller
            ' catches the error.
            Throw
        End Try
        If stored IsNot Nothing Then
            Deserialize(stored)
        Else
            ' The array is null, there's no stored data yet.
            Save()
        End If

        ' The lock-out is not saved here, so it holds for this instance only.
        If IsClockTampered Then
            ' Lock out the user.
            LockOut()
        End If
    End Sub

    Friend Sub UndoIncrements()
        If Me.DayIncremented Then
            DayIncremented = False
            mActiveDays -= 1
            ' Last use moves to the day before first use, so the next RecordLaunch counts the
            ' current day as new unless today is that earlier day.
            mLastUse = mFirstUse.AddDays(-1)

        End If

        If LaunchIncremented Then
            LaunchIncremented = False
            mLaunchCount -= 1
        End If

        Save()
    End Sub

    Friend Sub RecordLaunch()
        ' Tampering blocks all counting, and checking it also triggers loading if nothing has
        ' loaded yet.
        If IsClockTampered Then
            ' Don't increment!
            Exit Sub
        End If

        Dim currentTime As DateTime = DateTime.Now
        If mLaunchCount < 32767 Then
            mLaunchCount += 1
            LaunchIncremented = True
        End If

        ' Active days grow once per calendar date; further launches on the same date raise only
        ' the launch count.
        If currentTime.Date <> mLastUse.Date Then
            If mActiveDays < 32767 Then
                DayIncremented = True
                mActiveDays += 1
            End If
            mLastUse = currentTime
        End If

        Save()
    End Sub

    Friend ReadOnly Property IsClockTampered() As Boolean
        Get
            If Me.ClockCheck = -1 Then
                Me.ClockCheck = If(DetectClockTampering(), 1, 0)
            End If
            Return Me.ClockCheck = 1
        End Get
    End Property

    Friend Function DetectClockTampering() As Boolean
        EnsureLoaded()
        ' Records that are not compressed are never treated as tampered.
        If Not Storage.IsCompressed Then
            Return False
        End If

        Dim currentTime As DateTime = DateTime.Now
        Return mFirstUse > currentTime OrElse mLastUse > currentTime
    End Function

    Private Function Serialize() As Byte()
        ' Layout: first use and last use as 8-byte file times, then active days, launch count and
        ' total count as 4-byte integers, 28 bytes in all.
        Dim buffer() As Byte = New Byte(27) {}
        Dim offset As Integer = 0

        Dim bytes() As Byte = System.BitConverter.GetBytes(mFirstUse.ToFileTime())
        bytes.CopyTo(buffer, offset)
        offset += 8

        bytes = System.BitConverter.GetBytes(mLastUse.ToFileTime())
        bytes.CopyTo(buffer, offset)
        offset += 8

        bytes = System.BitConverter.GetBytes(mActiveDays)
        bytes.CopyTo(buffer, offset)
        offset += 4

        bytes = System.BitConverter.GetBytes(mLaunchCount)
        bytes.CopyTo(buffer, offset)
        offset += 4

        bytes = System.BitConverter.GetBytes(mTotalCount)
        bytes.CopyTo(buffer, offset)
        offset += 4

        Return buffer
    End Function

    ''' <summary>
    ''' Reads the layout that Serialize writes, so data must hold at least 28 bytes.
    ''' </summary>
    Private Sub Deserialize(data() As Byte)
        Dim offset As Integer = 0

        Dim fileTime As Long = System.BitConverter.ToInt64(data, offset)
        Me.mFirstUse = DateTime.FromFileTime(fileTime)
        offset += 8

        fileTime = System.BitConverter.ToInt64(data, offset)
        Me.mLastUse = DateTime.FromFileTime(fileTime)
        offset += 8

        Me.mActiveDays = System.BitConverter.ToInt32(data, offset)
        offset += 4
        mLaunchCount = System.BitConverter.ToInt32(data, offset)
        offset += 4
        mTotalCount = System.BitConverter.ToInt32(data, offset)
        offset += 4
    End Sub
End Class

End Namespace
