Namespace Data.Master
''' <summary>
''' Describes one manual entry for an employee and device as plain fields with no logic, so which
''' fields must be filled is decided by the callers.
''' </summary>
Public Class ManualEntry
    Private mManualEntryId As Integer
    Private mEmployeeId As Integer
    Private mEmployeeName As String
    ''' <summary>
    ''' Sits beside the single EmployeeId, and the class does not reconcile the two.
    ''' </summary>
    Private mEmployeeList As ArrayList
    ''' <summary>
    ''' One Date value holds both day and time. It defaults to Date.MinValue until set.
    ''' </summary>
    Private mManualEntryDate As Date
    Private mDeviceId As Integer
    ''' <summary>
    ''' UserId is a String while EmployeeId is an Integer. The two are stored separately and never
    ''' compared here.
    ''' </summary>
    Private mUserId As String
    ''' <summary>
    ''' Direction and WorkCode are free strings, and no set of allowed values is enforced.
    ''' </summary>
    Private mDirection As String
    Private mWorkCode As String
    Public Property ManualEntryId() As Integer
        Get
            Return mManualEntryId
        End Get
        Set(ByVal value As Integer)
            mManualEntryId = value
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

    Public Property EmployeeName() As String
        Get
            Return mEmployeeName
        End Get
        Set(ByVal value As String)
            mEmployeeName = value
        End Set
    End Property

    Public Property EmployeeList() As ArrayList
        Get
            Return mEmployeeList
        End Get
        Set(ByVal value As ArrayList)
            ' Stores the caller's list reference, not a copy, so edits to that ArrayList
            ' afterwards are seen here. It reads Nothing until assigned.
            mEmployeeList = value
        End Set
    End Property

    Public Property ManualEntryDate() As Date
        Get
            Return mManualEntryDate
        End Get
        Set(ByVal value As Date)
            mManualEntryDate = value
        End Set
    End Property

    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property

    Public Property UserId() As String
        Get
            Return mUserId
        End Get
        Set(ByVal value As String)
            mUserId = value
        End Set
    End Property

    Public Property Direction() As String
        Get
            Return mDirection
        End Get
        Set(ByVal value As String)
            mDirection = value
        End Set
    End Property

    Public Property WorkCode() As String
        Get
            Return mWorkCode
        End Get
        Set(ByVal value As String)
            mWorkCode = value
        End Set
    End Property

End Class
End Namespace
