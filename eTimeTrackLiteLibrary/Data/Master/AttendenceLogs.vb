Namespace Data.Master
''' <summary>
''' Carries one attendance record as 51 read/write properties, each reading or overwriting one
''' private field with no computation. Values such as Duration, LateBy, OverTime, Present and Absent
''' are whatever a caller stored; nothing here derives them from punch times. Nothing keeps related
''' fields consistent either, such as FirstPunch with InTime or Status with StatusCode. Dates
''' default to Date.MinValue, numbers to 0, booleans to False, and strings and LogRecords to
''' Nothing.
''' </summary>
Public Class AttendenceLogs
    Private mAttendanceLogId As Integer
    ''' <summary>
    ''' AttendanceDate, DOJ and DOR are value-type Dates. A record that never had them set reports
    ''' Date.MinValue rather than Nothing, and nothing here compares DOJ or DOR with AttendanceDate.
    ''' </summary>
    Private mAttendanceDate As Date
    Private mEmployeeId As Integer
    Private mEmployeeCode As String
    Private mDOJ As Date
    Private mDOR As Date
    Private mShiftId As Integer
    ''' <summary>
    ''' ShiftDuration and the duration fields further down are plain Integers with no unit enforced
    ''' here. Every writer and reader must therefore agree on one unit.
    ''' </summary>
    Private mShiftDuration As Integer
    ''' <summary>
    ''' FirstPunch, lastPunch, InTime and OutTime are four separate Dates. Nothing here makes InTime
    ''' equal FirstPunch or OutTime equal lastPunch, or checks that any of them come in order.
    ''' </summary>
    Private mFirstPunch As Date
    Private mlastPunch As Date
    Private mInTime As Date
    ''' <summary>
    ''' Each device id is stored apart from the time it goes with. Updating OutTime alone leaves
    ''' OutDeviceId unchanged, so callers must set both together.
    ''' </summary>
    Private mInDeviceId As String
    Private mOutTime As Date
    Private mOutDeviceId As String
    ''' <summary>
    ''' LastLogRecord and LastLogRecordDevice form another pair that must be assigned together to
    ''' stay matched.
    ''' </summary>
    Private mLastLogRecord As Date
    Private mLastLogRecordDevice As String
    Private mLogRecords As ArrayList
    ''' <summary>
    ''' PunchRecords is a separate string and is not built from LogRecords. Changing one leaves the
    ''' other as it was.
    ''' </summary>
    Private mPunchRecords As String
    ''' <summary>
    ''' This flag is stored, not computed from OutTime or lastPunch, so it stays False until a
    ''' caller sets it.
    ''' </summary>
    Private mIsMissedOutPunch As Boolean
    ''' <summary>
    ''' Duration, the before-shift and after-shift durations, LateBy, EarlyBy, OverTime and
    ''' OverTimeE hold whole numbers only. None of them rejects negative values.
    ''' </summary>
    Private mDuration As Integer
    Private mDurationBeforeShiftBegintime As Integer
    Private mDurationAfterShiftEndtime As Integer
    Private mLateBy As Integer
    Private mEarlyBy As Integer
    Private mOverTime As Integer
    Private mOverTimeE As Integer
    ''' <summary>
    ''' Present and Absent are Doubles, unlike the Integer Holiday and WeeklyOff, so fractional
    ''' amounts such as 0.5 can be stored in them. Nothing checks their sum or range.
    ''' </summary>
    Private mPresent As Double
    Private mAbsent As Double
    Private mHoliday As Integer
    Private mWeeklyOff As Integer
    ''' <summary>
    ''' IsOnLeave and IsonSpecialOff are Integers rather than Booleans, so any whole number is
    ''' accepted, not only 0 and 1.
    ''' </summary>
    Private mIsOnLeave As Integer
    ''' <summary>
    ''' LeaveTypeId and LeaveType are independent fields, and setting the id does not look up or
    ''' change the type text.
    ''' </summary>
    Private mLeaveTypeId As Integer
    Private mLeaveType As String
    ''' <summary>
    ''' LeaveDuration and SpecialOffDuration are Doubles, so part-day amounts fit. Neither is
    ''' checked against Present or Absent.
    ''' </summary>
    Private mLeaveDuration As Double
    Private mLeaveRemarks As String
    Private mIsonSpecialOff As Integer
    Private mSpecialOffType As String
    Private mSpecialOffDuration As Double
    Private mSpecialOffRemark As String
    Private mStatus As String
    Private mStatusCode As String
    ''' <summary>
    ''' P1Status, P2Status and P3Status are three independent free-text fields with no checks.
    ''' </summary>
    Private mP1Status As String
    Private mP2Status As String
    Private mP3Status As String
    ''' <summary>
    ''' These rule flags and ContiousLateDays are stored on every record, so each record carries its
    ''' own copy. Nothing in this class reads them to change Present, Absent or Status.
    ''' </summary>
    Private mPrevdayIsAbsent As Boolean
    Private mIsPreDayMarkAsAbsent As Boolean
    Private mIsMarkAsAbsentIfBothPreAndSuffixDayAbsent As Boolean
    Private mMarkWOandHAsAbsent As Boolean
    Private mMarkAsAbsentForContiousdays As Boolean
    Private mContiousLateDays As Integer
    ''' <summary>
    ''' AbsentDayType is free text with no fixed set of values enforced.
    ''' </summary>
    Private mAbsentDayType As String
    Public Property AttendanceLogId() As Integer
        Get
            Return mAttendanceLogId
        End Get
        Set(ByVal value As Integer)
            mAttendanceLogId = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing stores Date.MinValue, because Date is a value type.
    ''' </summary>
    Public Property AttendanceDate() As Date
        Get
            Return mAttendanceDate
        End Get
        Set(ByVal value As Date)
            mAttendanceDate = value
        End Set
    End Property

    Public Property EmployeeId() As Integer
        Get
            Return mEmployeeId
        End Get
        Set(ByVal value As Integer)
            mEmployeeId = value
        End Set
    End Property

    Public Property EmployeeCode() As String
        Get
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
        End Set
    End Property

    Public Property DOJ() As Date
        Get
            Return mDOJ
        End Get
        Set(ByVal value As Date)
            mDOJ = value
        End Set
    End Property

    Public Property DOR() As Date
        Get
            Return mDOR
        End Get
        Set(ByVal value As Date)
            mDOR = value
        End Set
    End Property

    Public Property ShiftId() As Integer
        Get
            Return mShiftId
        End Get
        Set(ByVal value As Integer)
            mShiftId = value
        End Set
    End Property

    Public Property ShiftDuration() As Integer
        Get
            Return mShiftDuration
        End Get
        Set(ByVal value As Integer)
            mShiftDuration = value
        End Set
    End Property

    Public Property FirstPunch() As Date
        Get
            Return mFirstPunch
        End Get
        Set(ByVal value As Date)
            mFirstPunch = value
        End Set
    End Property

    Public Property lastPunch() As Date
        Get
            Return mlastPunch
        End Get
        Set(ByVal value As Date)
            mlastPunch = value
        End Set
    End Property

    Public Property InTime() As Date
        Get
            Return mInTime
        End Get
        Set(ByVal value As Date)
            mInTime = value
        End Set
    End Property

    Public Property InDeviceId() As String
        Get
            Return mInDeviceId
        End Get
        Set(ByVal value As String)
            mInDeviceId = value
        End Set
    End Property

    Public Property OutTime() As Date
        Get
            Return mOutTime
        End Get
        Set(ByVal value As Date)
            mOutTime = value
        End Set
    End Property

    Public Property OutDeviceId() As String
        Get
            Return mOutDeviceId
        End Get
        Set(ByVal value As String)
            mOutDeviceId = value
        End Set
    End Property

    Public Property LastLogRecord() As Date
        Get
            Return mLastLogRecord
        End Get
        Set(ByVal value As Date)
            mLastLogRecord = value
        End Set
    End Property

    Public Property LastLogRecordDevice() As String
        Get
            Return mLastLogRecordDevice
        End Get
        Set(ByVal value As String)
            mLastLogRecordDevice = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored list itself, so caller edits change this record. The list is Nothing
    ''' until a caller assigns one.
    ''' </summary>
    Public Property LogRecords() As ArrayList
        Get
            Return mLogRecords
        End Get
        Set(ByVal value As ArrayList)
            mLogRecords = value
        End Set
    End Property

    Public Property PunchRecords() As String
        Get
            Return mPunchRecords
        End Get
        Set(ByVal value As String)
            mPunchRecords = value
        End Set
    End Property

    Public Property IsMissedOutPunch() As Boolean
        Get
            Return mIsMissedOutPunch
        End Get
        Set(ByVal value As Boolean)
            mIsMissedOutPunch = value
        End Set
    End Property

    Public Property Duration() As Integer
        Get
            Return mDuration
        End Get
        Set(ByVal value As Integer)
            mDuration = value
        End Set
    End Property

    Public Property DurationBeforeShiftBegintime() As Integer
        Get
            Return mDurationBeforeShiftBegintime
        End Get
        Set(ByVal value As Integer)
            mDurationBeforeShiftBegintime = value
        End Set
    End Property

    Public Property DurationAfterShiftEndtime() As Integer
        Get
            Return mDurationAfterShiftEndtime
        End Get
        Set(ByVal value As Integer)
            mDurationAfterShiftEndtime = value
        End Set
    End Property

    Public Property LateBy() As Integer
        Get
            Return mLateBy
        End Get
        Set(ByVal value As Integer)
            mLateBy = value
        End Set
    End Property

    Public Property EarlyBy() As Integer
        Get
            Return mEarlyBy
        End Get
        Set(ByVal value As Integer)
            mEarlyBy = value
        End Set
    End Property

    Public Property OverTime() As Integer
        Get
            Return mOverTime
        End Get
        Set(ByVal value As Integer)
            mOverTime = value
        End Set
    End Property

    Public Property OverTimeE() As Integer
        Get
            Return mOverTimeE
        End Get
        Set(ByVal value As Integer)
            mOverTimeE = value
        End Set
    End Property

    Public Property Present() As Double
        Get
            Return mPresent
        End Get
        Set(ByVal value As Double)
            mPresent = value
        End Set
    End Property

    Public Property Absent() As Double
        Get
            Return mAbsent
        End Get
        Set(ByVal value As Double)
            mAbsent = value
        End Set
    End Property

    Public Property Holiday() As Integer
        Get
            Return mHoliday
        End Get
        Set(ByVal value As Integer)
            mHoliday = value
        End Set
    End Property

    Public Property WeeklyOff() As Integer
        Get
            Return mWeeklyOff
        End Get
        Set(ByVal value As Integer)
            mWeeklyOff = value
        End Set
    End Property

    Public Property IsOnLeave() As Integer
        Get
            Return mIsOnLeave
        End Get
        Set(ByVal value As Integer)
            mIsOnLeave = value
        End Set
    End Property

    Public Property LeaveTypeId() As Integer
        Get
            Return mLeaveTypeId
        End Get
        Set(ByVal value As Integer)
            mLeaveTypeId = value
        End Set
    End Property

    Public Property LeaveType() As String
        Get
            Return mLeaveType
        End Get
        Set(ByVal value As String)
            mLeaveType = value
        End Set
    End Property

    Public Property LeaveDuration() As Double
        Get
            Return mLeaveDuration
        End Get
        Set(ByVal value As Double)
            mLeaveDuration = value
        End Set
    End Property

    Public Property LeaveRemarks() As String
        Get
            Return mLeaveRemarks
        End Get
        Set(ByVal value As String)
            mLeaveRemarks = value
        End Set
    End Property

    Public Property IsonSpecialOff() As Integer
        Get
            Return mIsonSpecialOff
        End Get
        Set(ByVal value As Integer)
            mIsonSpecialOff = value
        End Set
    End Property

    Public Property SpecialOffType() As String
        Get
            Return mSpecialOffType
        End Get
        Set(ByVal value As String)
            mSpecialOffType = value
        End Set
    End Property

    Public Property SpecialOffDuration() As Double
        Get
            Return mSpecialOffDuration
        End Get
        Set(ByVal value As Double)
            mSpecialOffDuration = value
        End Set
    End Property

    Public Property SpecialOffRemark() As String
        Get
            Return mSpecialOffRemark
        End Get
        Set(ByVal value As String)
            mSpecialOffRemark = value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return mStatus
        End Get
        Set(ByVal value As String)
            mStatus = value
        End Set
    End Property

    Public Property StatusCode() As String
        Get
            Return mStatusCode
        End Get
        Set(ByVal value As String)
            mStatusCode = value
        End Set
    End Property

    Public Property P1Status() As String
        Get
            Return mP1Status
        End Get
        Set(ByVal value As String)
            mP1Status = value
        End Set
    End Property

    Public Property P2Status() As String
        Get
            Return mP2Status
        End Get
        Set(ByVal value As String)
            mP2Status = value
        End Set
    End Property

    Public Property P3Status() As String
        Get
            Return mP3Status
        End Get
        Set(ByVal value As String)
            mP3Status = value
        End Set
    End Property

    Public Property PrevdayIsAbsent() As Boolean
        Get
            Return mPrevdayIsAbsent
        End Get
        Set(ByVal value As Boolean)
            mPrevdayIsAbsent = value
        End Set
    End Property

    Public Property IsPreDayMarkAsAbsent() As Boolean
        Get
            Return mIsPreDayMarkAsAbsent
        End Get
        Set(ByVal value As Boolean)
            mIsPreDayMarkAsAbsent = value
        End Set
    End Property

    Public Property IsMarkAsAbsentIfBothPreAndSuffixDayAbsent() As Boolean
        Get
            Return mIsMarkAsAbsentIfBothPreAndSuffixDayAbsent
        End Get
        Set(ByVal value As Boolean)
            mIsMarkAsAbsentIfBothPreAndSuffixDayAbsent = value
        End Set
    End Property

    Public Property MarkWOandHAsAbsent() As Boolean
        Get
            Return mMarkWOandHAsAbsent
        End Get
        Set(ByVal value As Boolean)
            mMarkWOandHAsAbsent = value
        End Set
    End Property

    Public Property MarkAsAbsentForContiousdays() As Boolean
        Get
            Return mMarkAsAbsentForContiousdays
        End Get
        Set(ByVal value As Boolean)
            mMarkAsAbsentForContiousdays = value
        End Set
    End Property

    Public Property ContiousLateDays() As Integer
        Get
            Return mContiousLateDays
        End Get
        Set(ByVal value As Integer)
            mContiousLateDays = value
        End Set
    End Property

    Public Property AbsentDayType() As String
        Get
            Return mAbsentDayType
        End Get
        Set(ByVal value As String)
            mAbsentDayType = value
        End Set
    End Property

End Class
End Namespace
