Imports System.Threading
Imports System.Timers
''' <summary>
''' Shift start times are times of day. A moment earlier than the first start time belongs to the
''' last shift of the previous day. OnShiftChange is raised from the timer's thread.
''' </summary>
Public Class ShiftManager
    Protected Class ShiftInfo
        Public StartTime As TimeSpan
        Public ShiftNum As Integer

        Public Sub New(ByVal StartTime As TimeSpan, ByVal ShiftNum As Integer)
            Me.StartTime = StartTime
            Me.ShiftNum = ShiftNum
        End Sub
    End Class

    Public Delegate Sub OnShiftChangeDelegate(ByVal ShiftMgr As ShiftManager)

    ' The set of ordered shifts
    Protected mShiftInfoTable As New List(Of ShiftInfo)

    Public Event OnShiftChange As OnShiftChangeDelegate

    ' Start time and number of the current shift
    Protected mCurrentStartShiftDateTime As DateTime
    Protected mCurrentShiftNum As Integer

    ' Start time of the next shift
    Protected mNextStartShiftDateTime As DateTime
    ' Timer used to check if next shift time has passed.
    Protected mShiftCheckTimer As New System.Timers.Timer

    Public Sub New()
        mShiftCheckTimer.Enabled = False
        ' Polling starts every 500 ms, and DoShiftCheck widens the interval later. The timer stays
        ' off until Set3Shifts runs.
        mShiftCheckTimer.Interval = 500
        AddHandler mShiftCheckTimer.Elapsed, AddressOf DoShiftCheck
    End Sub

    Public Sub New(ByVal StartTime1st As TimeSpan, ByVal StartTime2nd As TimeSpan, ByVal StartTime3rd As TimeSpan)
        ' The parameterless constructor leaves the table empty. The lookup methods index into the
        ' table and throw if shifts have not been set.
        Me.New()
        Set3Shifts(StartTime1st, StartTime2nd, StartTime3rd)
    End Sub

    Public ReadOnly Property NumberOfShifts() As Integer
        Get
            Return mShiftInfoTable.Count
        End Get
    End Property

    Public ReadOnly Property CurrentStartShiftDateTime() As DateTime
        Get
            Return mCurrentStartShiftDateTime
        End Get
    End Property

    Public ReadOnly Property CurrentShiftNum() As Integer
        Get
            Return mCurrentShiftNum
        End Get
    End Property

    ''' <summary>
    ''' The timer is off while the table is rebuilt, and the current and next shift are recomputed
    ''' before it resumes.
    ''' </summary>
    Public Sub Set3Shifts(ByVal StartTime1st As TimeSpan, ByVal StartTime2nd As TimeSpan, ByVal StartTime3rd As TimeSpan)
        ' Temporarily disable timer
        mShiftCheckTimer.Enabled = False

        SyncLock mShiftInfoTable
            ClearShifts()
            AddShift(StartTime1st, 1)
            AddShift(StartTime2nd, 2)
            AddShift(StartTime3rd, 3)

            UpdateCurrentAndNextShiftTimes()
        End SyncLock

        ' Re-enable timer
        mShiftCheckTimer.Enabled = True
    End Sub

    Public Sub GetCurrentStartShiftDateTimeAndShift(ByVal AtDateTime As DateTime, ByRef StartShiftDateTime As DateTime, ByRef ShiftNum As Integer)
        Dim ShiftIndex As Integer = GetShiftInfoIndex(AtDateTime)
        Dim ShiftIndexAdj As Integer = 0

        ' If first shift in list has not yet passed, the current shift start time would be on the previous day
        If mShiftInfoTable(ShiftIndex).StartTime > AtDateTime.TimeOfDay Then
            ShiftIndexAdj = -1
        End If

        ' Determine date time for latest shift already active
        StartShiftDateTime = AtDateTime.Date.AddDays(ShiftIndexAdj).Add(mShiftInfoTable(ShiftIndex).StartTime)
        ShiftNum = mShiftInfoTable(ShiftIndex).ShiftNum
    End Sub

    Public Sub GetNextStartShiftDateTimeAndShift(ByVal AtDateTime As DateTime, ByRef StartShiftDateTime As DateTime, ByRef ShiftNum As Integer)
        Dim ShiftIndex As Integer = GetShiftInfoIndex(AtDateTime)
        Dim ShiftIndexAdj As Integer = 0

        ' Determine date time for next shift

        ShiftIndex = (ShiftIndex + 1) Mod mShiftInfoTable.Count

        ' If the next shift's start time has already passed today, the next shift starts on the following day
        If mShiftInfoTable(ShiftIndex).StartTime < AtDateTime.TimeOfDay Then
            ' At 23:00, the current shift is index 2 and the next wraps to index 0 (06:00). Since
            ' 06:00 < 23:00, the next shift is 06:00 tomorrow.
            ShiftIndexAdj = 1
        End If

        ' Determine date time for the next shift
        StartShiftDateTime = AtDateTime.Date.AddDays(ShiftIndexAdj).Add(mShiftInfoTable(ShiftIndex).StartTime)
        ShiftNum = mShiftInfoTable(ShiftIndex).ShiftNum
    End Sub

    Public Function GetShiftInfoIndex(ByVal AtDateTime As DateTime) As Integer
        Dim ShiftTime As TimeSpan = AtDateTime.TimeOfDay
        Dim ShiftIndex As Integer

        ' Go through list backwards and find last shift whose start time is less than or equal to current time
        ShiftIndex = mShiftInfoTable.Count - 1
        Do While ShiftIndex >= 0
            ' With starts 06:00, 14:00 and 22:00, the time 15:00 stops at index 1. The time 03:00
            ' runs past 0 to -1 and wraps to 2 (22:00), which GetCurrentStartShiftDateTimeAndShift
            ' dates to the previous day.
            If (ShiftTime >= mShiftInfoTable(ShiftIndex).StartTime) Then
                Exit Do
            End If
            ShiftIndex -= 1
        Loop

        ' Adjust to handle condition where no shifts are active yet for this day.
        If ShiftIndex < 0 Then
            ShiftIndex += mShiftInfoTable.Count
        End If

        Return ShiftIndex
    End Function


    Protected Sub ClearShifts()
        mShiftInfoTable.Clear()
    End Sub

    Protected Sub AddShift(ByVal StartTime As TimeSpan, ByVal ShiftNum As Integer)
        ' Add into sorted list
        SyncLock mShiftInfoTable
            Dim Idx As Integer
            For Idx = 0 To mShiftInfoTable.Count - 1
                ' The strict < places an equal start time after the existing ones, so ties keep
                ' their insertion order.
                If StartTime < mShiftInfoTable(Idx).StartTime Then
                    Exit For
                End If
            Next

            mShiftInfoTable.Insert(Idx, New ShiftInfo(StartTime, ShiftNum))
        End SyncLock
    End Sub


    Protected Sub CheckForShiftChange()
        SyncLock mShiftInfoTable

            ' If the next start shift time has passed
            If DateTime.Now >= mNextStartShiftDateTime Then

                ' Update current startup shift time and shift num
                UpdateCurrentAndNextShiftTimes()

                ' Handlers run on the timer thread with the table lock held. A handler that waits
                ' on another thread that takes this lock will block.
                RaiseEvent OnShiftChange(Me)
            End If
        End SyncLock
    End Sub


    Protected Sub UpdateCurrentAndNextShiftTimes()
        Dim CurrentDateTime As DateTime = DateTime.Now

        GetCurrentStartShiftDateTimeAndShift(CurrentDateTime, mCurrentStartShiftDateTime, mCurrentShiftNum)
        ' Nothing is passed to the ByRef argument, so the next shift's number is discarded. Only
        ' its start time is kept.
        GetNextStartShiftDateTimeAndShift(CurrentDateTime, mNextStartShiftDateTime, Nothing)
    End Sub

    Private Sub DoShiftCheck(ByVal sender As Object, ByVal args As System.Timers.ElapsedEventArgs)

        ' Make sure re-entry does not occur
        Static padlock As New Object
        Static inTimer As Boolean = False

        SyncLock padlock
            ' Timers.Timer can raise Elapsed on several pool threads at once. A call that arrives
            ' while a check is running returns at once.
            If inTimer Then
                Exit Sub
            End If
            inTimer = True
        End SyncLock

        Try
            CheckForShiftChange()

            ' Determine what the time interval for the next call into the timer should be.

            Dim TimeLeftToNextShift As TimeSpan = (mNextStartShiftDateTime - DateTime.Now).Duration

            If TimeLeftToNextShift.TotalSeconds <= 5 Then
                mShiftCheckTimer.Interval = 500
            ElseIf TimeLeftToNextShift.TotalSeconds <= 30 Then
                mShiftCheckTimer.Interval = 5000
            Else
                mShiftCheckTimer.Interval = 30000
            End If
        Finally
            ' Cleared even when a handler or the lookup throws, so later checks still run.
            inTimer = False
        End Try
    End Sub


End Class
