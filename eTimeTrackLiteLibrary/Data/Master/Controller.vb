' Holds one controller's settings: a network address and port, a serial baud rate and port, door
' data, anti-passback and interlock values, and an IntPtr handle. Every property is a direct
' get/set over its own field with no checks, so values such as the port and the baud rate stay
' text and may be empty or Nothing. Door information is kept both as the Doors and DoorCount
' strings and as DoorIdList, and nothing here keeps them in step.
Namespace Data.Master
Public Class Controller

#Region " Class Member Declarations "

    Private mControllerId As Integer
    Private mControllerName As String
    Private mType As String
    Private mDoors As String
    Private mBuildingLocationId As Integer
    Private mRecordStatus As Integer
    ''' <summary>
    ''' Starts as Nothing. The DoorIdList getter hands back this same ArrayList object, so changes a
    ''' caller makes to it are seen by every other holder of this Controller.
    ''' </summary>
    Private mDoorIdList As ArrayList
    Private mDoorCount As String
    ''' <summary>
    ''' The address and the port are both strings; the class neither parses nor validates them, so
    ''' malformed text is returned as given.
    ''' </summary>
    Private mIPAddress As String
    Private mIPPortNo As String
    ''' <summary>
    ''' An Integer kept beside the free-text AntiPassBackSettingsInfo; the class stores both without
    ''' relating one to the other.
    ''' </summary>
    Private mAntiPassBack As Integer
    Private mAntiPassBackSettingsInfo As String
    Private mBaudRate As String
    Private mSerialPortNo As String
    ''' <summary>
    ''' Boolean fields start as False, so IsTCTIP, AutoSynchronizeDeviceTime and SwitchTwoDoorTwoWay
    ''' read False until they are set.
    ''' </summary>
    Private mIsTCTIP As Boolean
    Private mAutoSynchronizeDeviceTime As Boolean
    Private mSwitchTwoDoorTwoWay As Boolean
    ''' <summary>
    ''' Starts as IntPtr.Zero; the class only stores the handle and never opens or releases it.
    ''' </summary>
    Private mdevhandle As IntPtr
    ''' <summary>
    ''' Kept apart from mControllerName; setting ControllerName does not copy the old name here.
    ''' </summary>
    Private mPreviousControllerName As String
    Private mInterLock As Integer

#End Region

#Region " Class Properties "

    Public Property InterLock() As Integer
        Get
            Return mInterLock
        End Get
        Set(ByVal Value As Integer)
            mInterLock = Value
        End Set
    End Property

    Public Property PreviousControllerName() As String
        Get
            Return mPreviousControllerName
        End Get
        Set(ByVal Value As String)
            mPreviousControllerName = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting a new handle overwrites the old IntPtr without any cleanup of the previous one.
    ''' </summary>
    Public Property devhandle() As IntPtr
        Get
            Return mdevhandle
        End Get
        Set(ByVal Value As IntPtr)
            mdevhandle = Value
        End Set
    End Property

    Public Property AutoSynchronizeDeviceTime() As Boolean
        Get
            Return mAutoSynchronizeDeviceTime
        End Get
        Set(ByVal value As Boolean)
            mAutoSynchronizeDeviceTime = value
        End Set
    End Property

    Public Property SwitchTwoDoorTwoWay() As Boolean
        Get
            Return mSwitchTwoDoorTwoWay
        End Get
        Set(ByVal value As Boolean)
            mSwitchTwoDoorTwoWay = value
        End Set
    End Property

    Public Property IsTCTIP() As Boolean
        Get
            Return mIsTCTIP
        End Get
        Set(ByVal value As Boolean)
            mIsTCTIP = value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return mIPAddress
        End Get
        Set(ByVal value As String)
            mIPAddress = value
        End Set
    End Property

    Public Property IPPortNo() As String
        Get
            Return mIPPortNo
        End Get
        Set(ByVal value As String)
            mIPPortNo = value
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

    Public Property SerialPortNo() As String
        Get
            Return mSerialPortNo
        End Get
        Set(ByVal value As String)
            mSerialPortNo = value
        End Set
    End Property
    Public Property AntiPassBack() As Integer
        Get
            Return mAntiPassBack
        End Get
        Set(ByVal value As Integer)
            mAntiPassBack = value
        End Set
    End Property

    Public Property AntiPassBackSettingsInfo() As String
        Get
            Return mAntiPassBackSettingsInfo
        End Get
        Set(ByVal value As String)
            mAntiPassBackSettingsInfo = value
        End Set
    End Property

    Public Property DoorCount() As String
        Get
            Return mDoorCount
        End Get
        Set(ByVal value As String)
            mDoorCount = value
        End Set
    End Property

    Public Property DoorIdList() As ArrayList
        Get
            Return mDoorIdList
        End Get
        Set(ByVal value As ArrayList)
            mDoorIdList = value
        End Set
    End Property

    Public Property ControllerId() As Integer
        Get
            Return mControllerId
        End Get
        Set(ByVal Value As Integer)
            mControllerId = Value
        End Set
    End Property

    Public Property ControllerName() As String
        Get
            Return mControllerName
        End Get
        Set(ByVal Value As String)
            mControllerName = Value
        End Set
    End Property

    Public Property Doors() As String
        Get
            Return mDoors
        End Get
        Set(ByVal Value As String)
            mDoors = Value
        End Set
    End Property


    Public Property Type() As String
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property

    Public Property RecordStatus() As Integer
        Get
            Return mRecordStatus
        End Get
        Set(ByVal Value As Integer)
            mRecordStatus = Value
        End Set
    End Property

    Public Property BuildingLocationId() As Integer
        Get
            Return mBuildingLocationId
        End Get
        Set(ByVal Value As Integer)
            mBuildingLocationId = Value
        End Set
    End Property

#End Region

End Class
End Namespace
