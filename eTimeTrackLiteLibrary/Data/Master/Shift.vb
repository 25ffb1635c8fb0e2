' Describes one shift: its names and type, begin and end times, up to two breaks, punch windows,
' partial-day and grace-time settings, and a record status. Every property is a direct get/set of
' its own field, with no computation linking related values. Times are held twice, once as strings
' and once as DateTime values, and durations as Integers. Setting a string time does not update
' its DateTime counterpart or any duration, so whoever fills an instance has to keep these
' consistent. Unset DateTime fields hold DateTime.MinValue, Integers hold 0, Booleans hold False
' and strings hold Nothing.
Imports System.Data.SqlClient

Namespace Data.Master
#Region "Class Shift ...."
    Public Class Shift

#Region "Class Member Declarations"
        ''' <summary>
        ''' RecordStatus shares this declaration with ShiftId; both are plain Integers defaulting to
        ''' 0, and no value is checked or interpreted here.
        ''' </summary>
        Private mShiftId, mRecordStatus As Integer
        ''' <summary>
        ''' String times are stored as given; nothing parses them or compares begin with end, so an
        ''' end time earlier than the begin time is accepted unchanged.
        ''' </summary>
        Private mShiftFullName, mShiftShortName, mShiftBeginTime, mShiftEndTime, mBreak1BeginTime, mBreak1EndTime, mBreak2BeginTime, mBreak2EndTime As String
        ''' <summary>
        ''' ShiftType is free text, and the class does not restrict it to any set of values.
        ''' </summary>
        Private mShiftType As String
        ''' <summary>
        ''' Break1 and Break2 are flags only; the break times and durations are kept whether or not
        ''' a flag is True.
        ''' </summary>
        Private mBreak1, mBreak2 As Boolean
        ''' <summary>
        ''' These are the DateTime counterparts of the string times. Being a value type, each holds
        ''' DateTime.MinValue until set, so a caller cannot tell an unset time from one explicitly
        ''' set to that value.
        ''' </summary>
        Private mShiftBeginDateTime, mShiftEndDateTime, mBreak1BeginDateTime, mBreak1EndDateTime, mBreak2BeginDateTime, mBreak2EndDateTime As DateTime
        ''' <summary>
        ''' Durations are Integers with no unit stated in this class, and they are not derived from
        ''' the begin and end values; 0 is what an unset instance reports.
        ''' </summary>
        Private mShiftDuration, mBreak1Duration, mBreak2Duration As Integer

        ''' <summary>
        ''' Unlike the Integer durations above, the punch durations are Strings, so any arithmetic
        ''' on them needs a conversion first.
        ''' </summary>
        Private mPunchBeginDuration, mpunchEndDuration As String
        ''' <summary>
        ''' IsPartialDayApplicable does not gate the partial-day values below; they are stored and
        ''' returned regardless of this flag.
        ''' </summary>
        Private mIsPartialDayApplicable As Boolean
        ''' <summary>
        ''' PartialDay and its begin and end times are free-form strings with no validation.
        ''' </summary>
        Private mPartialDay, mPartialDayBeginTime, mPartialDayEndTime As String
        ''' <summary>
        ''' Grace time follows the same pattern: a Boolean switch and a String value, independent of
        ''' each other.
        ''' </summary>
        Private mIsGraceTimeApplicable As Boolean
        Private mGraceTime As String
#End Region '******************** Class Member Declarations Over ********************************

#Region "Class Property Declarations"
        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal Value As Integer)
                mShiftId = Value
            End Set
        End Property
        Public Property ShiftFullName() As String
            Get
                Return mShiftFullName
            End Get
            Set(ByVal Value As String)
                mShiftFullName = Value
            End Set
        End Property
        Public Property ShiftShortName() As String
            Get
                Return mShiftShortName
            End Get
            Set(ByVal Value As String)
                mShiftShortName = Value
            End Set
        End Property
        Public Property ShiftType() As String
            Get
                Return mShiftType
            End Get
            Set(ByVal Value As String)
                mShiftType = Value
            End Set
        End Property
        Public Property ShiftBeginTime() As String
            Get
                Return mShiftBeginTime
            End Get
            Set(ByVal Value As String)
                mShiftBeginTime = Value
            End Set
        End Property
        Public Property ShiftEndTime() As String
            Get
                Return mShiftEndTime
            End Get
            Set(ByVal Value As String)
                mShiftEndTime = Value
            End Set
        End Property
        Public Property Break1BeginTime() As String
            Get
                Return mBreak1BeginTime
            End Get
            Set(ByVal Value As String)
                mBreak1BeginTime = Value
            End Set

        End Property
        Public Property Break1EndTime() As String
            Get
                Return mBreak1EndTime
            End Get
            Set(ByVal Value As String)
                mBreak1EndTime = Value
            End Set
        End Property
        Public Property Break2BeginTime() As String
            Get
                Return mBreak2BeginTime
            End Get
            Set(ByVal Value As String)
                mBreak2BeginTime = Value
            End Set
        End Property
        Public Property Break2EndTime() As String
            Get
                Return mBreak2EndTime
            End Get
            Set(ByVal Value As String)
                mBreak2EndTime = Value
            End Set
        End Property
        Public Property Break1() As Boolean
            Get
                Return mBreak1
            End Get
            Set(ByVal Value As Boolean)
                mBreak1 = Value
            End Set
        End Property
        Public Property Break2() As Boolean
            Get
                Return mBreak2
            End Get
            Set(ByVal Value As Boolean)
                mBreak2 = Value
            End Set
        End Property
        ''' <summary>
        ''' ShiftBeginDateTime is set separately from ShiftBeginTime; on a fresh instance where only
        ''' the string was set, this still returns DateTime.MinValue.
        ''' </summary>
        Public Property ShiftBeginDateTime() As DateTime
            Get
                Return mShiftBeginDateTime
            End Get
            Set(ByVal Value As DateTime)
                mShiftBeginDateTime = Value
            End Set
        End Property
        Public Property ShiftEndDateTime() As DateTime
            Get
                Return mShiftEndDateTime
            End Get
            Set(ByVal Value As DateTime)
                mShiftEndDateTime = Value
            End Set
        End Property
        Public Property Break1BeginDateTime() As DateTime
            Get
                Return mBreak1BeginDateTime
            End Get
            Set(ByVal Value As DateTime)
                mBreak1BeginDateTime = Value
            End Set
        End Property
        Public Property Break1EndDateTime() As DateTime
            Get
                Return mBreak1EndDateTime
            End Get
            Set(ByVal Value As DateTime)
                mBreak1EndDateTime = Value
            End Set
        End Property
        Public Property Break2BeginDateTime() As DateTime
            Get
                Return mBreak2BeginDateTime
            End Get
            Set(ByVal Value As DateTime)
                mBreak2BeginDateTime = Value
            End Set
        End Property
        Public Property Break2EndDateTime() As DateTime
            Get
                Return mBreak2EndDateTime
            End Get
            Set(ByVal Value As DateTime)
                mBreak2EndDateTime = Value
            End Set
        End Property
        ''' <summary>
        ''' ShiftDuration is not recomputed when the begin, end or break values change; it holds
        ''' only what was last assigned.
        ''' </summary>
        Public Property ShiftDuration() As Integer
            Get
                Return mShiftDuration
            End Get
            Set(ByVal Value As Integer)
                mShiftDuration = Value
            End Set
        End Property
        Public Property Break1Duration() As Integer
            Get
                Return mBreak1Duration
            End Get
            Set(ByVal Value As Integer)
                mBreak1Duration = Value
            End Set
        End Property
        Public Property Break2Duration() As Integer
            Get
                Return mBreak2Duration
            End Get
            Set(ByVal Value As Integer)
                mBreak2Duration = Value
            End Set
        End Property
        Public Property PunchBeginDuration() As String
            Get
                Return mPunchBeginDuration
            End Get
            Set(ByVal Value As String)
                mPunchBeginDuration = Value
            End Set
        End Property
        ''' <summary>
        ''' VB names are case-insensitive, so callers may refer to punchEndDuration in any letter
        ''' case.
        ''' </summary>
        Public Property punchEndDuration() As String
            Get
                Return mpunchEndDuration
            End Get
            Set(ByVal Value As String)
                mpunchEndDuration = Value
            End Set
        End Property
        Public Property IsPartialDayApplicable() As Boolean
            Get
                Return mIsPartialDayApplicable
            End Get
            Set(ByVal Value As Boolean)
                mIsPartialDayApplicable = Value
            End Set
        End Property

        Public Property PartialDay() As String
            Get
                Return mPartialDay
            End Get
            Set(ByVal Value As String)
                mPartialDay = Value
            End Set

        End Property
        Public Property PartialDayBeginTime() As String
            Get
                Return mPartialDayBeginTime
            End Get
            Set(ByVal Value As String)
                mPartialDayBeginTime = Value
            End Set

        End Property
        Public Property PartialDayEndTime() As String
            Get
                Return mPartialDayEndTime
            End Get
            Set(ByVal Value As String)
                mPartialDayEndTime = Value
            End Set
        End Property
        Public Property IsGraceTimeApplicable() As Boolean
            Get
                Return mIsGraceTimeApplicable
            End Get
            Set(ByVal Value As Boolean)
                mIsGraceTimeApplicable = Value
            End Set
        End Property
        Public Property GraceTime() As String
            Get
                Return mGraceTime
            End Get
            Set(ByVal Value As String)
                mGraceTime = Value
            End Set

        End Property
        ''' <summary>
        ''' RecordStatus is a plain Integer, and the meaning of its values is not defined in this
        ''' class.
        ''' </summary>
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal Value As Integer)
                mRecordStatus = Value
            End Set
        End Property
#End Region

    End Class
#End Region

End Namespace
