' Generates sequential CALVENEX128 tag IDs that join fixed configured values (filter,
' manufacturer, plant, station) with the current shift's start date, shift number and a serial
' within that shift. PeekNextTag computes the next ID without committing it. GetNextTag stores the
' new shift and serial in the fields and in App.Configuration, then writes the configuration, so
' numbering continues after a restart. ShiftManager decides when a new shift has begun, and that
' resets the serial. An exhausted serial or a shift start earlier than the stored one throws.
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN
Imports RenleTro.CabineTRACK.CALVENEX

Public Class TagManager
    Protected mShiftMgr As ShiftManager

    Protected mFilterValue As FilterValues
    Protected mProcCode As ProcessCodes
    Protected mItemNumber As String
    Protected mMfrCode As Byte
    Protected mPlantCode As Byte
    Protected mStationId As Byte
    Protected mLastStartShiftDateTime As DateTime
    Protected mLastShiftNum As Integer
    ''' <summary>
    ''' Last serial handed out, with 0 meaning none yet in this shift, so the first tag of a shift
    ''' gets 1.
    ''' </summary>
    Protected mLastSerialNumber As UShort

    Public Sub New(ByVal ShiftMgr As ShiftManager)
        mShiftMgr = ShiftMgr

        mFilterValue = CType(App.Configuration.CALVENEX96_FilterValue, FilterValues)
        mProcCode = ProcessCodes.NoMark
        ' The item number starts at this fixed value and can be changed through ItemNumber.
        mItemNumber = "HOL-7000"
        mMfrCode = App.Configuration.CALVENEX96_MfrCode
        mPlantCode = App.Configuration.CALVENEX96_PlantCode
        mStationId = App.Configuration.CALVENEX96_StationId

        mLastStartShiftDateTime = App.Configuration.LastStartShiftDateTime
        mLastShiftNum = App.Configuration.LastShiftNum
        mLastSerialNumber = App.Configuration.LastSerialNumber
    End Sub

    Public Property ItemNumber() As String
        Get
            Return mItemNumber
        End Get
        Set(ByVal value As String)
            mItemNumber = value
        End Set
    End Property
    Public Property ProcessCode() As Byte
        Get
            Return CByte(mProcCode)
        End Get
        Set(ByVal value As Byte)
            ' The byte is cast to ProcessCodes without a range check.
            mProcCode = CType(value, ProcessCodes)
        End Set
    End Property
    Public ReadOnly Property SerialNumberLimitReached() As Boolean
        Get
            ' True at 65535, yet the next GetNextTag still succeeds if a new shift has started,
            ' because Build resets the serial before checking the limit.
            Return mLastSerialNumber = UShort.MaxValue
        End Get
    End Property
    Public Property PlantCode() As Byte
        Get
            Return mPlantCode
        End Get
        Set(ByVal value As Byte)
            ' Invalid plant codes are ignored silently and the previous value stays; StationId
            ' behaves the same way.
            If CALVENEX128.IsValidPlantCode(value) = True Then
                mPlantCode = value
            End If
        End Set
    End Property
    Public Property StationId() As Byte
        Get
            Return mStationId
        End Get
        Set(ByVal value As Byte)
            If CALVENEX128.IsValidStationId(value) = True Then
                mStationId = value
            End If
        End Set
    End Property

    Public Function PeekNextTag() As IAWCTag
        Return GetNextTagId(False)
    End Function
    Public Function GetNextTag() As IAWCTag
        Return GetNextTagId(True)
    End Function

    Protected Function GetNextTagId(ByVal Advance As Boolean) As IAWCTag
        Try
            ' Build works on these copies through ByRef, so a peek, or a failure before the
            ' commit, leaves the stored sequence untouched.
            Dim LastStartShiftDateTime As DateTime = mLastStartShiftDateTime
            Dim LastShiftNum As Integer = mLastShiftNum
            Dim LastSerialNumber As UShort = mLastSerialNumber

            Dim CALVENEXTag As IAWCTag = Build(LastStartShiftDateTime, LastShiftNum, LastSerialNumber)

            If Advance = True AndAlso CALVENEXTag IsNot Nothing Then
                mLastStartShiftDateTime = LastStartShiftDateTime
                App.Configuration.LastStartShiftDateTime = mLastStartShiftDateTime

                mLastShiftNum = LastShiftNum
                App.Configuration.LastShiftNum = mLastShiftNum

                mLastSerialNumber = LastSerialNumber
                App.Configuration.LastSerialNumber = mLastSerialNumber

                ' The configuration is saved on every advance, so each issued serial is persisted
                ' before the tag is returned.
                App.Configuration.Write()
            End If

            Return CALVENEXTag
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Protected Function Build(ByRef CurStartShiftDateTime As DateTime, _
     ByRef CurShiftNum As Integer, ByRef CurSerialNumber As UShort) As IAWCTag

        Dim Now As DateTime

        Now = DateTime.Now
        CurStartShiftDateTime = mLastStartShiftDateTime
        CurShiftNum = mLastShiftNum
        CurSerialNumber = mLastSerialNumber

        ' For example, with serial 41 in the same shift the next tag gets 42. After a shift
        ' change, the start time and shift number come from ShiftManager, and the serial restarts
        ' at 0 and then becomes 1.
        If IsPastCurrentShift(Now, CurStartShiftDateTime) = True Then
            'Time passes
            mShiftMgr.GetCurrentStartShiftDateTimeAndShift(Now, CurStartShiftDateTime, CurShiftNum)
            CurSerialNumber = 0
        End If

        If CurSerialNumber = UShort.MaxValue Then
            'Rollover occurred
            Throw New Exception("The serial number limit has been reached.")
        End If

        'Return next tag in sequence
        CurSerialNumber = CUShort(CurSerialNumber + 1)
        ' Only the date part of the shift start goes into the tag, together with the shift number
        ' as a byte.
        Return New CALVENEX128(mFilterValue, mProcCode, mItemNumber, mMfrCode, mPlantCode, mStationId, CurStartShiftDateTime.Date, CByte(CurShiftNum), CurSerialNumber)
    End Function

    Protected Function IsPastCurrentShift(ByVal CheckDateTime As DateTime, _
     ByVal CurStartShiftDateTime As DateTime) As Boolean

        Dim ShiftStartDateTime As DateTime
        ' Only the start time is used here, and the shift number argument is discarded.
        mShiftMgr.GetCurrentStartShiftDateTimeAndShift(CheckDateTime, ShiftStartDateTime, 0)

        ' A current shift start earlier than the stored one, as after the clock is set back, stops
        ' tag creation instead of reusing serials.
        If ShiftStartDateTime < CurStartShiftDateTime Then
            Dim NewShiftStartDateTime As DateTime = DateTime.MinValue
            mShiftMgr.GetNextStartShiftDateTimeAndShift(CheckDateTime, NewShiftStartDateTime, 0)
            Throw New Exception(String.Format("Current shift start {0} is before the last shift start {1}. Next shift starts {2}.", ShiftStartDateTime, CurStartShiftDateTime, NewShiftStartDateTime))
        End If

        ' Equal start times mean the same shift, so only a strictly later start counts as a new
        ' shift.
        Return ShiftStartDateTime > CurStartShiftDateTime
    End Function
End Class
