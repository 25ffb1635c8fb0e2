' Holds one attendance log: device and employee codes, names, the log time as both a DateTime and
' a String, a download date, status, department, designation, company and work code. All
' properties but one store and return their field directly. DeviceDirection is computed: it
' prefers a value set through its setter and otherwise derives "in" or "out" from the public
' PunchDirectionId field.
Namespace Data.Master
Public Class DeviceLogs
    ''' <summary>
    ''' DeviceId is an Integer and DeviceName is separate text; neither is looked up from the other.
    ''' </summary>
    Private mDeviceId As Integer
    Private mDeviceEmpCode As String
    Private mDeviceName As String
    ''' <summary>
    ''' LogDate and LogDateInString are separate fields, so setting one does not update the other
    ''' and the two can disagree.
    ''' </summary>
    Private mLogDate As DateTime
    Private mLogDateInString As String
    Private mDownloadDate As String
    ''' <summary>
    ''' Backs the Status property despite its spelling.
    ''' </summary>
    Private mStaus As String
    Private mDesignation As String
    Private mDepartment As String
    Private mCompany As String
    Private mEmpName As String
    Private mWorkCode As String
    ''' <summary>
    ''' Starts as Nothing, which the DeviceDirection getter treats like "", so the PunchDirectionId
    ''' fallback applies until a non-empty value is set.
    ''' </summary>
    Private mdevicedirection As String

    ''' <summary>
    ''' A public field rather than a property. It decides what DeviceDirection returns when no value was set.
    ''' </summary>
    Public PunchDirectionId As Integer
    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property
    ''' <summary>
    ''' The value given to the setter, when one was given; otherwise PunchDirectionId decides: 0 or
    ''' 3 give "in", every other value gives "out" (an unset PunchDirectionId is 0, so it reads "in").
    ''' </summary>
    Public Property DeviceDirection() As String
        Get
            ' The fallback is computed on each read and never stored. Changing PunchDirectionId
            ' later changes the result, and assigning Nothing or "" through the setter brings the
            ' fallback back. For example, PunchDirectionId = 1 with no direction set reads "out",
            ' and setting it to 3 afterwards reads "in".
            If mdevicedirection <> "" Then Return mdevicedirection
            If PunchDirectionId = 0 Or PunchDirectionId = 3 Then
                Return "in"
            Else
                Return "out"
            End If
        End Get
        Set(ByVal value As String)
            mdevicedirection = value
        End Set
    End Property
    Public Property DeviceEmpCode() As String
        Get
            Return mDeviceEmpCode
        End Get
        Set(ByVal value As String)
            mDeviceEmpCode = value
        End Set
    End Property
    Public Property DeviceName() As String
        Get
            Return mDeviceName
        End Get
        Set(ByVal value As String)
            mDeviceName = value
        End Set
    End Property
    Public Property LogDate() As DateTime
        Get
            Return mLogDate
        End Get
        Set(ByVal value As DateTime)
            mLogDate = value
        End Set
    End Property
    Public Property LogDateInString() As String
        Get
            Return mLogDateInString
        End Get
        Set(ByVal value As String)
            mLogDateInString = value
        End Set
    End Property
    Public Property DownloadDate() As String
        Get
            Return mDownloadDate
        End Get
        Set(ByVal value As String)
            mDownloadDate = value
        End Set
    End Property
    Public Property Department() As String
        Get
            Return mDepartment
        End Get
        Set(ByVal value As String)
            mDepartment = value
        End Set

    End Property
    Public Property Designation() As String
        Get
            Return mDesignation
        End Get
        Set(ByVal value As String)
            mDesignation = value
        End Set

    End Property
    Public Property Status() As String
        Get
            Return mStaus
        End Get
        Set(ByVal value As String)
            mStaus = value
        End Set
    End Property
    Public Property Company() As String
        Get
            Return mCompany
        End Get
        Set(ByVal value As String)
            mCompany = value
        End Set

    End Property
    Public Property EmpName() As String
        Get
            Return mEmpName
        End Get
        Set(ByVal value As String)
            mEmpName = value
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
