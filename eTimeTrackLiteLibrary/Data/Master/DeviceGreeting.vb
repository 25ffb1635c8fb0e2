' Holds one greeting entry for a device as plain get/set properties: a type, a start time, a
' number of valid minutes, the device id and the content text.
Namespace Data.Master
Public Class DeviceGreeting

#Region " Class Member Declarations "

    Private mDeviceGreetingId As Integer
    Private mGreetingType As String
    ''' <summary>
    ''' StartTime is a String while ValidMinutes is an Integer, so no end time is computed here and
    ''' the start text is never parsed.
    ''' </summary>
    Private mStartTime As String
    ''' <summary>
    ''' Reads 0 until set, and the setter accepts negative numbers because it has no check.
    ''' </summary>
    Private mValidMinutes As Integer
    Private mDeviceId As Integer
    Private mContent As String

#End Region

#Region " Class Public Properties "

    Public Property DeviceGreetingId() As Integer
        Get
            Return mDeviceGreetingId
        End Get
        Set(ByVal value As Integer)
            mDeviceGreetingId = value
        End Set

    End Property

    Public Property GreetingType() As String
        Get
            Return mGreetingType
        End Get
        Set(ByVal value As String)
            mGreetingType = value
        End Set
    End Property

    Public Property StartTime() As String
        Get
            Return mStartTime
        End Get
        Set(ByVal value As String)
            mStartTime = value
        End Set
    End Property
    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal Value As Integer)
            mDeviceId = Value
        End Set
    End Property

    Public Property ValidMinutes() As Integer
        Get
            Return mValidMinutes
        End Get
        Set(ByVal value As Integer)
            mValidMinutes = value
        End Set
    End Property

    Public Property Content() As String
        Get
            Return mContent
        End Get
        Set(ByVal value As String)
            mContent = value
        End Set
    End Property

#End Region

End Class
End Namespace
