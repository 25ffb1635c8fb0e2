Namespace Data.Master
''' <summary>
''' Lightweight log entry: the log date, the numeric device id, a direction string and the device
''' short name. The class name is lowercase, but Visual Basic is case-insensitive, so references
''' written as Logs or logs resolve to the same type.
''' </summary>
Public Class logs
    ''' <summary>
    ''' A Date, so it holds Date.MinValue until set.
    ''' </summary>
    Private mLogDate As Date
    Private mDeviceId As Integer
    ''' <summary>
    ''' Direction is free text. Nothing here restricts it to particular values.
    ''' </summary>
    Private mDirection As String
    Private mDeviceSName As String
    Public Property LogDate() As Date
        Get
            Return mLogDate
        End Get
        Set(ByVal value As Date)
            mLogDate = value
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

    Public Property Direction() As String
        Get
            Return mDirection
        End Get
        Set(ByVal value As String)
            mDirection = value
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

End Class
End Namespace
