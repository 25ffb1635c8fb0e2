' Holds one stored device command with an id, a type, a title and the command text, each behind a
' plain get/set property with no checks.
Namespace Data.Master
Public Class DeviceCommand

#Region " Class Member Declarations "

    Private mDeviceCommandId As Integer
    ''' <summary>
    ''' Type is free text, and no set of allowed values is enforced.
    ''' </summary>
    Private mType As String
    Private mTitle As String
    ''' <summary>
    ''' The command text is kept exactly as given; the class neither parses nor sends it.
    ''' </summary>
    Private mDeviceCommand As String

#End Region

#Region " Class Public Properties "

    Public Property DeviceCommandId() As Integer
        Get
            Return mDeviceCommandId
        End Get
        Set(ByVal value As Integer)
            mDeviceCommandId = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return mType
        End Get
        Set(ByVal value As String)
            mType = value
        End Set
    End Property

    Public Property DeviceCommand() As String
        Get
            Return mDeviceCommand
        End Get
        Set(ByVal value As String)
            mDeviceCommand = value
        End Set
    End Property

#End Region

End Class
End Namespace
