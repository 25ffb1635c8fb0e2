' Holds one controller command record: its id, the target ControllerId, a panel type, the command
' text in two string forms and an Integer ExecutionStatus. Each value sits behind a plain get/set
' property.
Namespace Data.Master
Public Class ControllerCommand

#Region " Class Member Declarations "

    Private mControllerCommandId As Integer

    ''' <summary>
    ''' Content and ContentList are independent strings, so setting one does not update the other.
    ''' </summary>
    Private mControllerCommandContent As String
    Private mControllerCommandContentList As String
    Private mPanelType As String
    Private mControllerId As Integer
    ''' <summary>
    ''' Starts at 0, like the other Integer fields; the class gives no meaning to its values and
    ''' accepts any number.
    ''' </summary>
    Private mExecutionStatus As Integer

#End Region

#Region " Class Properties "
    Public Property ExecutionStatus() As Integer
        Get
            Return mExecutionStatus
        End Get
        Set(ByVal Value As Integer)
            mExecutionStatus = Value
        End Set
    End Property
    Public Property ControllerCommandId() As Integer
        Get
            Return mControllerCommandId
        End Get
        Set(ByVal Value As Integer)
            mControllerCommandId = Value
        End Set
    End Property

    Public Property ControllerCommandContent() As String
        Get
            Return mControllerCommandContent
        End Get
        Set(ByVal Value As String)
            mControllerCommandContent = Value
        End Set
    End Property


    Public Property ControllerCommandContentList() As String
        Get
            Return mControllerCommandContentList
        End Get
        Set(ByVal Value As String)
            mControllerCommandContentList = Value
        End Set
    End Property

    Public Property PanelType() As String
        Get
            Return mPanelType
        End Get
        Set(ByVal Value As String)
            mPanelType = Value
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

#End Region

End Class
End Namespace
