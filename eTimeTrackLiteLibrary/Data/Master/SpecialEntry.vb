' Carries one special entry: its id, type, status, approval and remarks, a date range, a duration,
' two pairs of begin and end times, and either a single EmployeeId or an EmployeeList. Every
' property is a direct get/set of its field with no checks. The class therefore does not enforce
' that FromDate is before ToDate, that the time pairs are consistent, or that only one of
' EmployeeId and EmployeeList is filled. FromDate and ToDate read DateTime.MinValue until set, and
' the list is Nothing until assigned.
Imports System.Data.SqlClient

Namespace Data.Master
#Region "Class SpecialEntry ...."
Public Class SpecialEntry

#Region "Class Member Declarations"
    Private mSpecialEntryId As Integer
    Private mSpecialType As String
    Private mEmployeeId As Integer
    ''' <summary>
    ''' EmployeeList is returned by reference, so adding to the list obtained from the property
    ''' changes this entry's list; as an ArrayList, it accepts any element type.
    ''' </summary>
    Private mEmployeeList As ArrayList
    Private mSpecialStatus As String
    Private mFromDate, mToDate As DateTime
    ''' <summary>
    ''' IsApproved is a String here, not a Boolean as in Reimbursement, so approval is whatever text
    ''' is assigned and has to be compared as text.
    ''' </summary>
    Private mIsApproved As String
    ''' <summary>
    ''' Duration is a String with no unit or format enforced, and it is not derived from the date
    ''' range or the times.
    ''' </summary>
    Private mDuration As String
    Private mApprovedBy As String
    Private mRemarks As String
    Private mEmployeeName As String
    ''' <summary>
    ''' The first begin/end pair and the second pair are independent; setting BeginTime does not
    ''' touch BeginTime2.
    ''' </summary>
    Private mBeginTime, mEndTime As String
    Private mBeginTime2, mEndTime2 As String
#End Region '******************** Class Member Declarations Over ********************************

#Region "Class Constructor Declaration"
#End Region '******************** Class Constructor Declaration Over *****************************

#Region "Class Property Declarations"
    Public Property SpecialEntryId() As Integer
        Get
            Return mSpecialEntryId
        End Get
        Set(ByVal Value As Integer)
            mSpecialEntryId = Value
        End Set
    End Property
    Public Property BeginTime2() As String
        Get
            Return mBeginTime2
        End Get
        Set(ByVal Value As String)
            mBeginTime2 = Value
        End Set
    End Property
    Public Property EndTime2() As String
        Get
            Return mEndTime2
        End Get
        Set(ByVal Value As String)
            mEndTime2 = Value
        End Set
    End Property
    Public Property BeginTime() As String
        Get
            Return mBeginTime
        End Get
        Set(ByVal Value As String)
            mBeginTime = Value
        End Set
    End Property
    Public Property EndTime() As String
        Get
            Return mEndTime
        End Get
        Set(ByVal Value As String)
            mEndTime = Value
        End Set
    End Property


    Public Property SpecialType() As String
        Get
            Return mSpecialType
        End Get
        Set(ByVal Value As String)
            mSpecialType = Value
        End Set
    End Property
    Public Property EmployeeId() As Integer
        Get
            Return mEmployeeId
        End Get
        Set(ByVal Value As Integer)
            mEmployeeId = Value
        End Set
    End Property
    Public Property EmployeeList() As ArrayList
        Get
            Return mEmployeeList
        End Get
        Set(ByVal Value As ArrayList)
            mEmployeeList = Value
        End Set
    End Property
    Public Property EmployeeName() As String
        Get
            Return mEmployeeName
        End Get
        Set(ByVal Value As String)
            mEmployeeName = Value
        End Set
    End Property
    Public Property SpecialStatus() As String
        Get
            Return mSpecialStatus
        End Get
        Set(ByVal Value As String)
            mSpecialStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the String dates in ShiftCalendar, FromDate and ToDate are DateTime values, so no
    ''' parsing is needed, but an unset value is DateTime.MinValue rather than Nothing.
    ''' </summary>
    Public Property FromDate() As DateTime
        Get
            Return mFromDate
        End Get
        Set(ByVal Value As DateTime)
            mFromDate = Value
        End Set
    End Property
    Public Property ToDate() As DateTime
        Get
            Return mToDate
        End Get
        Set(ByVal Value As DateTime)
            mToDate = Value
        End Set
    End Property
    Public Property Duration() As String
        Get
            Return mDuration
        End Get
        Set(ByVal Value As String)
            mDuration = Value
        End Set
    End Property
    Public Property IsApproved() As String
        Get
            Return mIsApproved
        End Get
        Set(ByVal Value As String)
            mIsApproved = Value
        End Set
    End Property
    ''' <summary>
    ''' ApprovedBy is stored as text independent of IsApproved, so either can be set without the
    ''' other.
    ''' </summary>
    Public Property ApprovedBy() As String
        Get
            Return mApprovedBy
        End Get
        Set(ByVal Value As String)
            mApprovedBy = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return mRemarks
        End Get
        Set(ByVal Value As String)
            mRemarks = Value
        End Set
    End Property

#End Region

End Class
#End Region

End Namespace
