Namespace Data.Master
''' <summary>
''' One visit record. It joins the visitor's id, name and company with the host employee's id, name,
''' company, department, designation, workplace and extension. It also holds the purpose, in and out
''' times, badge validity, gate, companion and vehicle details, identity card text, people count,
''' remarks, status and material carried. Every setter stores its value unchanged, so formats are
''' whatever the caller supplies.
''' </summary>
Public Class VisitorLogs
    ''' <summary>
    ''' The visit's own id. VisitorId below identifies the visitor and can repeat across visits.
    ''' </summary>
    Private mVisitorLogId As Integer
    Private mVisitorId As Integer
    Private mVisitorName As String
    Private mVisitorCompany As String
    ''' <summary>
    ''' Reads 0 until a host employee is assigned.
    ''' </summary>
    Private mEmployeeId As Integer
    Private mEmployeeName As String
    Private mEmployeeCompany As String
    Private mEmployeeDepartment As String
    Private mEmployeeDesignation As String
    Private mEmployeeWorkPlace As String
    Private mEmployeeExtensionNo As String
    Private mPurpose As String
    ''' <summary>
    ''' Both times are Date values and start at Date.MinValue. A visit with no recorded exit keeps
    ''' that value in VisitorOutTime, not Nothing.
    ''' </summary>
    Private mVisitorIntime As Date
    Private mVisitorOutTime As Date
    ''' <summary>
    ''' Stored as text, so no date comparison with the in or out time is possible without parsing.
    ''' </summary>
    Private mBadgeValidity As String
    Private mGateNo As String
    ''' <summary>
    ''' A Boolean, so an instance that never had it set reads False (not alone).
    ''' </summary>
    Private mIsAlone As Boolean
    Private mVehicleType As String
    ''' <summary>
    ''' Spelled "Vechile" here and in the VechileRegNo property. References by name must keep that
    ''' spelling.
    ''' </summary>
    Private mVechileRegNo As String
    Private mIdCard As String
    ''' <summary>
    ''' The head count is a string, so any text is accepted, and arithmetic on it needs an explicit
    ''' numeric conversion.
    ''' </summary>
    Private mNoofPeople As String
    Private mVisitorLogRemarks As String
    ''' <summary>
    ''' Free-text status with no allowed values defined in this class.
    ''' </summary>
    Private mVisitorStatus As String
    ''' <summary>
    ''' Free text describing what was carried, with no structure imposed.
    ''' </summary>
    Private mMaterialCarried As String
    Public Property VisitorLogId() As Integer
        Get
            Return mVisitorLogId
        End Get
        Set(ByVal value As Integer)
            mVisitorLogId = value
        End Set
    End Property

    Public Property VisitorId() As Integer
        Get
            Return mVisitorId
        End Get
        Set(ByVal value As Integer)
            mVisitorId = value
        End Set
    End Property

    Public Property VisitorName() As String
        Get
            Return mVisitorName
        End Get
        Set(ByVal value As String)
            mVisitorName = value
        End Set
    End Property

    Public Property VisitorCompany() As String
        Get
            Return mVisitorCompany
        End Get
        Set(ByVal value As String)
            mVisitorCompany = value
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

    Public Property EmployeeCompany() As String
        Get
            Return mEmployeeCompany
        End Get
        Set(ByVal value As String)
            mEmployeeCompany = value
        End Set
    End Property

    Public Property EmployeeDepartment() As String
        Get
            Return mEmployeeDepartment
        End Get
        Set(ByVal value As String)
            mEmployeeDepartment = value
        End Set
    End Property

    Public Property EmployeeDesignation() As String
        Get
            Return mEmployeeDesignation
        End Get
        Set(ByVal value As String)
            mEmployeeDesignation = value
        End Set
    End Property

    Public Property EmployeeWorkPlace() As String
        Get
            Return mEmployeeWorkPlace
        End Get
        Set(ByVal value As String)
            mEmployeeWorkPlace = value
        End Set
    End Property

    Public Property EmployeeExtensionNo() As String
        Get
            Return mEmployeeExtensionNo
        End Get
        Set(ByVal value As String)
            mEmployeeExtensionNo = value
        End Set
    End Property

    Public Property Purpose() As String
        Get
            Return mPurpose
        End Get
        Set(ByVal value As String)
            mPurpose = value
        End Set
    End Property

    Public Property VisitorIntime() As Date
        Get
            Return mVisitorIntime
        End Get
        Set(ByVal value As Date)
            mVisitorIntime = value
        End Set
    End Property

    Public Property VisitorOutTime() As Date
        Get
            Return mVisitorOutTime
        End Get
        Set(ByVal value As Date)
            mVisitorOutTime = value
        End Set
    End Property

    Public Property BadgeValidity() As String
        Get
            Return mBadgeValidity
        End Get
        Set(ByVal value As String)
            mBadgeValidity = value
        End Set
    End Property

    Public Property GateNo() As String
        Get
            Return mGateNo
        End Get
        Set(ByVal value As String)
            mGateNo = value
        End Set
    End Property

    Public Property IsAlone() As Boolean
        Get
            Return mIsAlone
        End Get
        Set(ByVal value As Boolean)
            mIsAlone = value
        End Set
    End Property

    Public Property VehicleType() As String
        Get
            Return mVehicleType
        End Get
        Set(ByVal value As String)
            mVehicleType = value
        End Set
    End Property

    Public Property VechileRegNo() As String
        Get
            Return mVechileRegNo
        End Get
        Set(ByVal value As String)
            mVechileRegNo = value
        End Set
    End Property

    Public Property IdCard() As String
        Get
            Return mIdCard
        End Get
        Set(ByVal value As String)
            mIdCard = value
        End Set
    End Property

    Public Property NoofPeople() As String
        Get
            Return mNoofPeople
        End Get
        Set(ByVal value As String)
            mNoofPeople = value
        End Set
    End Property

    Public Property VisitorLogRemarks() As String
        Get
            Return mVisitorLogRemarks
        End Get
        Set(ByVal value As String)
            mVisitorLogRemarks = value
        End Set
    End Property

    Public Property VisitorStatus() As String
        Get
            Return mVisitorStatus
        End Get
        Set(ByVal value As String)
            mVisitorStatus = value
        End Set
    End Property

    Public Property MaterialCarried() As String
        Get
            Return mMaterialCarried
        End Get
        Set(ByVal value As String)
            mMaterialCarried = value
        End Set
    End Property

End Class
End Namespace
