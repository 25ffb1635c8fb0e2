' Holds one device's settings, each behind a get/set property: names, serial number, direction,
' connection and device type, network address, serial baud rate and port, a communication key,
' last log date, download type and time zone. Only DownLoadType adds logic, filling in a default
' when it is blank; the rest store and return values unchanged.
Namespace Data.Master
Public Class Device

    Private mDeviceId As Integer
    ''' <summary>
    ''' An Integer that starts at 0; nothing here checks that it names an existing company.
    ''' </summary>
    Private mCompanyId As Integer
    Private mDeviceFName As String
    Private mDeviceSName As String
    Private mSerialNumber As String
    Private mDeviceDirection As String
    Private mConnectionType As String
    Private mDeviceType As String
    ''' <summary>
    ''' Network and serial settings sit side by side, and the class does not choose between them by
    ''' ConnectionType.
    ''' </summary>
    Private mIpAddress As String
    Private mBaudRate As String
    Private mComPort As String
    ''' <summary>
    ''' Exposed through the property CommKey, whose spelling differs from this field's name.
    ''' </summary>
    Private mComKey As String
    ''' <summary>
    ''' Kept as a String, so no date parsing or validation happens here.
    ''' </summary>
    Private mLastLogDate As String
    Private mDownLoadType As String
    Private mTimeZone As String

    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property

    Public Property CompanyId() As Integer
        Get
            Return mCompanyId
        End Get
        Set(ByVal value As Integer)
            mCompanyId = value
        End Set
    End Property

    Public Property DeviceFName() As String
        Get
            Return mDeviceFName
        End Get
        Set(ByVal value As String)
            mDeviceFName = value
        End Set
    End Property
    Public Property TimeZone() As String
        Get
            Return mTimeZone
        End Get
        Set(ByVal value As String)
            mTimeZone = value
        End Set
    End Property

    Public Property DeviceSName() As String
        Get
            Return mDeviceSName
        End Get
        Set(ByVal value As String)
            mDeviceSName = value
        End Set
    End Property


    Public Property DeviceType() As String
        Get
            Return mDeviceType
        End Get
        Set(ByVal value As String)
            mDeviceType = value
        End Set
    End Property
    ''' <summary>
    ''' When the field is Nothing or "", the getter stores 1, which becomes the String "1", and
    ''' returns it. A new Device therefore reads "1" and keeps "1" from then on. Whitespace-only
    ''' text does not count as blank, because there is no Trim.
    ''' </summary>
    Public Property DownLoadType() As String
        Get
            If mDownLoadType = "" Then
                mDownLoadType = 1
            End If
            Return mDownLoadType
        End Get
        Set(ByVal value As String)
            mDownLoadType = value
        End Set
    End Property


    Public Property SerialNumber() As String
        Get
            Return mSerialNumber
        End Get
        Set(ByVal value As String)
            mSerialNumber = value
        End Set
    End Property

    Public Property DeviceDirection() As String
        Get
            Return mDeviceDirection
        End Get
        Set(ByVal value As String)
            mDeviceDirection = value
        End Set
    End Property

    Public Property ConnectionType() As String
        Get
            Return mConnectionType
        End Get
        Set(ByVal value As String)
            mConnectionType = value
        End Set
    End Property

    Public Property IpAddress() As String
        Get
            Return mIpAddress
        End Get
        Set(ByVal value As String)
            mIpAddress = value
        End Set
    End Property

    Public Property BaudRate() As String
        Get
            Return mBaudRate
        End Get
        Set(ByVal value As String)
            mBaudRate = value
        End Set
    End Property

    Public Property ComPort() As String
        Get
            Return mComPort
        End Get
        Set(ByVal value As String)
            mComPort = value
        End Set
    End Property

    Public Property CommKey() As String
        Get
            Return mComKey
        End Get
        Set(ByVal value As String)
            mComKey = value
        End Set
    End Property

    Public Property LastLogDate() As String
        Get
            Return mLastLogDate
        End Get
        Set(ByVal value As String)
            mLastLogDate = value
        End Set
    End Property


End Class
End Namespace
