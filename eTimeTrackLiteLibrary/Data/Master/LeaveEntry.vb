Namespace Data.Master
''' <summary>
''' Describes one leave entry. The class computes nothing, so every rule about date ranges, status
''' or approval belongs to the code that fills and reads it.
''' </summary>
Public Class LeaveEntry
    Private mLeaveEntryId As Integer
    Private mLeaveTypeId As Integer
    Private mLeaveStatus As String
    Private mEmployeeId As Integer
    ''' <summary>
    ''' Held alongside the single EmployeeId, and the class does not keep the two consistent. Either
    ''' one, the other or both may be set.
    ''' </summary>
    Private mEmployeeList As ArrayList
    ''' <summary>
    ''' Both dates default to Date.MinValue (midnight, 1 January of year 1) until set. Nothing
    ''' checks that FromDate falls on or before ToDate.
    ''' </summary>
    Private mFromDate As Date
    Private mToDate As Date
    Private mIsApproved As Boolean
    Private mApprovedBy As String
    Private mRemarks As String
    Public Property LeaveEntryId() As Integer
        Get
            Return mLeaveEntryId
        End Get
        Set(ByVal value As Integer)
            mLeaveEntryId = value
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

    Public Property LeaveStatus() As String
        Get
            Return mLeaveStatus
        End Get
        Set(ByVal value As String)
            mLeaveStatus = value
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

    ''' <summary>
    ''' The setter stores the caller's ArrayList reference rather than a copy, so later changes to
    ''' that list show through this property. It reads Nothing until assigned.
    ''' </summary>
    Public Property EmployeeList() As ArrayList
        Get
            Return mEmployeeList
        End Get
        Set(ByVal value As ArrayList)
            mEmployeeList = value
        End Set
    End Property

    Public Property FromDate() As Date
        Get
            Return mFromDate
        End Get
        Set(ByVal value As Date)
            mFromDate = value
        End Set
    End Property

    Public Property ToDate() As Date
        Get
            Return mToDate
        End Get
        Set(ByVal value As Date)
            mToDate = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of LeaveStatus and ApprovedBy; setting one never updates the others.
    ''' </summary>
    Public Property IsApproved() As Boolean
        Get
            Return mIsApproved
        End Get
        Set(ByVal value As Boolean)
            mIsApproved = value
        End Set
    End Property

    Public Property ApprovedBy() As String
        Get
            Return mApprovedBy
        End Get
        Set(ByVal value As String)
            mApprovedBy = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return mRemarks
        End Get
        Set(ByVal value As String)
            mRemarks = value
        End Set
    End Property

End Class
End Namespace
