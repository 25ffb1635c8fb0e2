Namespace Data.Master
''' <summary>
''' Defines one leave type as a set of settable properties. Nothing is derived, defaulted or
''' validated, so an unassigned Integer reads 0 and an unassigned String reads Nothing.
''' </summary>
Public Class LeaveType
    Private mLeaveTypeId As Integer
    Private mLeaveTypeFName As String
    Private mLeaveTypeSName As String
    Private mGender As String
    ''' <summary>
    ''' These act as settings but are typed Integer and accept any value. The class does not
    ''' restrict them to 0 and 1, so callers decide how other numbers are treated.
    ''' </summary>
    Private mConsiderWeeklyOff As Integer
    Private mConsiderHoliday As Integer
    Private mMarkedAs As String
    ''' <summary>
    ''' Both limits are strings, so a value such as "10" must be parsed by the reader before any
    ''' arithmetic. Text that is not a number is stored just the same.
    ''' </summary>
    Private mCarryforwardLimit As String
    Private mYearlyLimit As String
    Private mDescription As String
    Private mIsAllowNegativeBalance As Integer
    Public Property LeaveTypeId() As Integer
        Get
            Return mLeaveTypeId
        End Get
        Set(ByVal value As Integer)
            mLeaveTypeId = value
        End Set
    End Property

    ''' <summary>
    ''' The two name properties are stored separately with no link, so changing one leaves the other
    ''' as it was.
    ''' </summary>
    Public Property LeaveTypeFName() As String
        Get
            Return mLeaveTypeFName
        End Get
        Set(ByVal value As String)
            mLeaveTypeFName = value
        End Set
    End Property

    Public Property LeaveTypeSName() As String
        Get
            Return mLeaveTypeSName
        End Get
        Set(ByVal value As String)
            mLeaveTypeSName = value
        End Set
    End Property

    Public Property Gender() As String
        Get
            Return mGender
        End Get
        Set(ByVal value As String)
            mGender = value
        End Set
    End Property

    Public Property ConsiderWeeklyOff() As Integer
        Get
            Return mConsiderWeeklyOff
        End Get
        Set(ByVal value As Integer)
            mConsiderWeeklyOff = value
        End Set
    End Property

    Public Property ConsiderHoliday() As Integer
        Get
            Return mConsiderHoliday
        End Get
        Set(ByVal value As Integer)
            mConsiderHoliday = value
        End Set
    End Property

    Public Property MarkedAs() As String
        Get
            Return mMarkedAs
        End Get
        Set(ByVal value As String)
            mMarkedAs = value
        End Set
    End Property

    Public Property CarryforwardLimit() As String
        Get
            Return mCarryforwardLimit
        End Get
        Set(ByVal value As String)
            mCarryforwardLimit = value
        End Set
    End Property

    Public Property YearlyLimit() As String
        Get
            Return mYearlyLimit
        End Get
        Set(ByVal value As String)
            mYearlyLimit = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal value As String)
            mDescription = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer like ConsiderWeeklyOff and ConsiderHoliday, not a Boolean, so an unset instance
    ''' reads 0.
    ''' </summary>
    Public Property IsAllowNegativeBalance() As Integer
        Get
            Return mIsAllowNegativeBalance
        End Get
        Set(ByVal value As Integer)
            mIsAllowNegativeBalance = value
        End Set
    End Property

End Class
End Namespace
