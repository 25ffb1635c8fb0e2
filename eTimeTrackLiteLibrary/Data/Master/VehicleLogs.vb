Namespace Data.Master
''' <summary>
''' One vehicle gate movement. Next to its own log id, it repeats the vehicle's identifying details,
''' the in and out times, gate, purpose, status, material carried, and the linked employee with
''' company and department short names. These values live in this object's own fields, so changing a
''' Vehicle or employee object elsewhere does not alter an existing VehicleLogs instance.
''' </summary>
Public Class VehicleLogs
    ''' <summary>
    ''' The log entry's own id, distinct from VehicleId below. Several log entries can share one
    ''' VehicleId.
    ''' </summary>
    Private mVehicleLogId As Integer
    Private mVehicleId As Integer
    Private mVehicleNumber As String
    Private mVehicleBrand As String
    Private mVehicleModel As String
    Private mVehicleOwnerName As String
    Private mVehicleOwnerPhoneNumber As String
    Private mVehicleType As String
    ''' <summary>
    ''' Date fields cannot be Nothing. Until assigned, they hold Date.MinValue (midnight, 1 January
    ''' of year 1). A vehicle that has not yet left therefore shows that value in VehicleOutTime, so
    ''' check against Date.MinValue rather than for Nothing.
    ''' </summary>
    Private mVehicleIntime As Date
    Private mVehicleOutTime As Date
    Private mPurpose As String
    Private mGateNumber As String
    ''' <summary>
    ''' Status, Purpose and GateNumber are plain strings. No allowed values are enforced here.
    ''' </summary>
    Private mStatus As String
    Private mMaterialCarriedInside As String
    ''' <summary>
    ''' Reads 0 when no employee has been assigned, because it is an Integer.
    ''' </summary>
    Private mEmployeeId As Integer
    Private mEmployeeCode As String
    Private mEmployeeName As String
    ''' <summary>
    ''' Holds a short department name as text, not a department id.
    ''' </summary>
    Private mDepartmentSName As String
    Private mCompanySName As String
    ''' <summary>
    ''' Badge validity is held as a string rather than a Date. Comparing it with VehicleIntime or
    ''' VehicleOutTime means the caller must parse it first.
    ''' </summary>
    Private mBadgeValidity As String
    Private mBadgeRemarks As String
    Public Property VehicleLogId() As Integer
        Get
            Return mVehicleLogId
        End Get
        Set(ByVal value As Integer)
            mVehicleLogId = value
        End Set
    End Property

    Public Property VehicleId() As Integer
        Get
            Return mVehicleId
        End Get
        Set(ByVal value As Integer)
            mVehicleId = value
        End Set
    End Property

    Public Property VehicleNumber() As String
        Get
            Return mVehicleNumber
        End Get
        Set(ByVal value As String)
            mVehicleNumber = value
        End Set
    End Property

    Public Property VehicleBrand() As String
        Get
            Return mVehicleBrand
        End Get
        Set(ByVal value As String)
            mVehicleBrand = value
        End Set
    End Property

    Public Property VehicleModel() As String
        Get
            Return mVehicleModel
        End Get
        Set(ByVal value As String)
            mVehicleModel = value
        End Set
    End Property

    Public Property VehicleOwnerName() As String
        Get
            Return mVehicleOwnerName
        End Get
        Set(ByVal value As String)
            mVehicleOwnerName = value
        End Set
    End Property

    Public Property VehicleOwnerPhoneNumber() As String
        Get
            Return mVehicleOwnerPhoneNumber
        End Get
        Set(ByVal value As String)
            mVehicleOwnerPhoneNumber = value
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

    Public Property VehicleIntime() As Date
        Get
            Return mVehicleIntime
        End Get
        Set(ByVal value As Date)
            mVehicleIntime = value
        End Set
    End Property

    Public Property VehicleOutTime() As Date
        Get
            Return mVehicleOutTime
        End Get
        Set(ByVal value As Date)
            mVehicleOutTime = value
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

    Public Property GateNumber() As String
        Get
            Return mGateNumber
        End Get
        Set(ByVal value As String)
            mGateNumber = value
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

    Public Property MaterialCarriedInside() As String
        Get
            Return mMaterialCarriedInside
        End Get
        Set(ByVal value As String)
            mMaterialCarriedInside = value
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

    Public Property EmployeeName() As String
        Get
            Return mEmployeeName
        End Get
        Set(ByVal value As String)
            mEmployeeName = value
        End Set
    End Property

    Public Property DepartmentSName() As String
        Get
            Return mDepartmentSName
        End Get
        Set(ByVal value As String)
            mDepartmentSName = value
        End Set
    End Property

    Public Property CompanySName() As String
        Get
            Return mCompanySName
        End Get
        Set(ByVal value As String)
            mCompanySName = value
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

    Public Property BadgeRemarks() As String
        Get
            Return mBadgeRemarks
        End Get
        Set(ByVal value As String)
            mBadgeRemarks = value
        End Set
    End Property

End Class
End Namespace
