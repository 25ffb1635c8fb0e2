Namespace Data.Master
''' <summary>
''' Holds one linkage setting for a controller as plain fields. Values are stored verbatim, and the
''' class neither looks up the controller nor checks that the addresses, types and time fit
''' together.
''' </summary>
Public Class LinkageSetting
    Private mLinkageSettingId As Integer
    Private mLinkageSettingName As String
    ''' <summary>
    ''' Only the id is stored, not a controller object, so the referenced controller is resolved
    ''' elsewhere. It reads 0 when unassigned.
    ''' </summary>
    Private mControllerId As Integer
    Private mEventType As String
    ''' <summary>
    ''' Addresses, the output type and the output time are all strings. Any numeric form, such as a
    ''' duration in OutTime, must be parsed by whatever consumes it.
    ''' </summary>
    Private mInAddr As String
    Private mOutType As String
    Private mOutAddr As String
    Private mOutTime As String
    ''' <summary>
    ''' Stored and returned like the other fields; nothing in this class reads it.
    ''' </summary>
    Private mReserved As String
    Public Property LinkageSettingId() As Integer
        Get
            Return mLinkageSettingId
        End Get
        Set(ByVal value As Integer)
            mLinkageSettingId = value
        End Set
    End Property

    Public Property LinkageSettingName() As String
        Get
            Return mLinkageSettingName
        End Get
        Set(ByVal value As String)
            mLinkageSettingName = value
        End Set
    End Property

    Public Property ControllerId() As Integer
        Get
            Return mControllerId
        End Get
        Set(ByVal value As Integer)
            mControllerId = value
        End Set
    End Property

    Public Property EventType() As String
        Get
            Return mEventType
        End Get
        Set(ByVal value As String)
            mEventType = value
        End Set
    End Property

    Public Property InAddr() As String
        Get
            Return mInAddr
        End Get
        Set(ByVal value As String)
            mInAddr = value
        End Set
    End Property

    Public Property OutType() As String
        Get
            Return mOutType
        End Get
        Set(ByVal value As String)
            mOutType = value
        End Set
    End Property

    Public Property OutAddr() As String
        Get
            Return mOutAddr
        End Get
        Set(ByVal value As String)
            mOutAddr = value
        End Set
    End Property

    Public Property OutTime() As String
        Get
            Return mOutTime
        End Get
        Set(ByVal value As String)
            mOutTime = value
        End Set
    End Property

    Public Property Reserved() As String
        Get
            Return mReserved
        End Get
        Set(ByVal value As String)
            mReserved = value
        End Set
    End Property

End Class
End Namespace
