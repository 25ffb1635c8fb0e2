' Holds one log event read from a controller: device name, card number, user id, verify type, door
' number, event type, in/out state, and log and download times. It also carries two ids, an
' employee code, an Events string and RowNumber1. Every property is a direct get/set over its own
' field, with no defaults or conversion.
Namespace Data.Master
Public Class ControllerLogRecords

    Private m_DeviceName As String
    Private m_CardNo As String
    Private m_UserId As String
    Private m_VerifyType As String
    ''' <summary>
    ''' An Integer, while most descriptive values here are strings; it reads 0 until set, and that
    ''' cannot be told apart from an explicit 0.
    ''' </summary>
    Private m_DoorNo As Integer
    Private m_EventType As String
    Private m_InOutState As String
    ''' <summary>
    ''' Both timestamps are Strings, so their format is whatever the setter received, and ordering
    ''' them as strings compares text, not points in time.
    ''' </summary>
    Private m_LogDateTime As String
    Private m_DownloadDateTime As String
    ''' <summary>
    ''' ControllerLogId and ControllerId are separate Integer keys that both start at 0; nothing
    ''' here ties ControllerId to the DeviceName text.
    ''' </summary>
    Private m_ControllerLogId As Integer
    Private m_ControllerId As Integer
    ''' <summary>
    ''' Has no link to the log id; the class never assigns it, so it stays 0 unless a caller sets
    ''' it.
    ''' </summary>
    Private m_RowNumber1 As Integer
    ''' <summary>
    ''' Stored apart from UserId and CardNo; the class does not derive any one of these from
    ''' another.
    ''' </summary>
    Private m_EmployeeCode As String
    Private m_Events As String

    Public Property Events() As String
        Get

            Return m_Events
        End Get
        Set(ByVal value As String)
            m_Events = value
        End Set
    End Property

    Public Property EmployeeCode() As String
        Get
            Return m_EmployeeCode
        End Get
        Set(ByVal value As String)
            m_EmployeeCode = value
        End Set
    End Property

    Public Property RowNumber1() As Integer
        Get
            Return m_RowNumber1
        End Get
        Set(ByVal value As Integer)
            m_RowNumber1 = value
        End Set
    End Property

    Public Property ControllerId() As Integer
        Get
            Return m_ControllerId
        End Get
        Set(ByVal value As Integer)
            m_ControllerId = value
        End Set
    End Property

    Public Property ControllerLogId() As Integer
        Get
            Return m_ControllerLogId
        End Get
        Set(ByVal value As Integer)
            m_ControllerLogId = value
        End Set
    End Property


    Public Property DownloadDateTime() As String
        Get
            Return m_DownloadDateTime
        End Get
        Set(ByVal value As String)
            m_DownloadDateTime = value
        End Set
    End Property

    Public Property DeviceName() As String
        Get
            Return m_DeviceName
        End Get
        Set(ByVal value As String)
            m_DeviceName = value
        End Set
    End Property

    Public Property DoorNo() As Integer
        Get
            Return m_DoorNo
        End Get
        Set(ByVal value As Integer)
            m_DoorNo = value
        End Set
    End Property

    Public Property CardNo() As String
        Get
            Return m_CardNo
        End Get
        Set(ByVal value As String)
            m_CardNo = value
        End Set
    End Property

    Public Property UserId() As String
        Get
            Return m_UserId
        End Get
        Set(ByVal value As String)
            m_UserId = value
        End Set
    End Property

    Public Property VerifyType() As String
        Get
            Return m_VerifyType
        End Get
        Set(ByVal value As String)
            m_VerifyType = value
        End Set
    End Property

    Public Property EventType() As String
        Get
            Return m_EventType
        End Get
        Set(ByVal value As String)
            m_EventType = value
        End Set
    End Property

    Public Property LogDateTime() As String
        Get
            Return m_LogDateTime
        End Get
        Set(ByVal value As String)
            m_LogDateTime = value
        End Set
    End Property

    Public Property InOutState() As String
        Get
            Return m_InOutState
        End Get
        Set(ByVal value As String)
            m_InOutState = value
        End Set
    End Property

End Class
End Namespace
