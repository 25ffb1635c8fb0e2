Namespace Data.Master
''' <summary>
''' Master record for a visitor. It holds contact details, location, address, type and remarks as
''' strings, two independent flags for regular and VIP visitors, and two fingerprint template
''' strings. None of the setters check email or phone formats, so validation belongs to the callers.
''' </summary>
Public Class Visitors
    ''' <summary>
    ''' Reads 0 until the id is assigned.
    ''' </summary>
    Private mVisitorId As Integer
    Private mVisitorName As String
    Private mVisitorCompany As String
    Private mVisitorDesignation As String
    Private mVisitorLocation As String
    Private mVisitorAddress As String
    ''' <summary>
    ''' Phone and mobile numbers are separate fields. Either or both may be left Nothing.
    ''' </summary>
    Private mVisitorPhoneNo As String
    Private mVisitorMobileNo As String
    Private mVisitorEmail As String
    Private mVisitorType As String
    Private mVisitorRemarks As String
    ''' <summary>
    ''' The regular and VIP flags are unrelated Booleans, both False by default. A visitor can have
    ''' both set, or neither.
    ''' </summary>
    Private mIsRegularVisitor As Boolean
    Private mIsVIPVisitor As Boolean
    ''' <summary>
    ''' Fingerprint templates are carried as strings. This class neither encodes, decodes nor
    ''' compares them, so whatever text is assigned is returned as-is.
    ''' </summary>
    Private mFpTemplate1 As String
    Private mFpTemplate2 As String
    Public Property VisitorId() As Integer
        Get
            Return mVisitorId
        End Get
        Set(ByVal value As Integer)
            mVisitorId = value
        End Set
    End Property

    Public Property VisitorName() As String
        Get
            Return mVisitorName
        End Get
        Set(ByVal value As String)
            mVisitorName = value
        End Set
    End Property

    Public Property VisitorCompany() As String
        Get
            Return mVisitorCompany
        End Get
        Set(ByVal value As String)
            mVisitorCompany = value
        End Set
    End Property

    Public Property VisitorDesignation() As String
        Get
            Return mVisitorDesignation
        End Get
        Set(ByVal value As String)
            mVisitorDesignation = value
        End Set
    End Property

    Public Property VisitorLocation() As String
        Get
            Return mVisitorLocation
        End Get
        Set(ByVal value As String)
            mVisitorLocation = value
        End Set
    End Property

    Public Property VisitorAddress() As String
        Get
            Return mVisitorAddress
        End Get
        Set(ByVal value As String)
            mVisitorAddress = value
        End Set
    End Property

    Public Property VisitorPhoneNo() As String
        Get
            Return mVisitorPhoneNo
        End Get
        Set(ByVal value As String)
            mVisitorPhoneNo = value
        End Set
    End Property

    Public Property VisitorMobileNo() As String
        Get
            Return mVisitorMobileNo
        End Get
        Set(ByVal value As String)
            mVisitorMobileNo = value
        End Set
    End Property

    Public Property VisitorEmail() As String
        Get
            Return mVisitorEmail
        End Get
        Set(ByVal value As String)
            mVisitorEmail = value
        End Set
    End Property

    Public Property VisitorType() As String
        Get
            Return mVisitorType
        End Get
        Set(ByVal value As String)
            mVisitorType = value
        End Set
    End Property

    Public Property VisitorRemarks() As String
        Get
            Return mVisitorRemarks
        End Get
        Set(ByVal value As String)
            mVisitorRemarks = value
        End Set
    End Property

    Public Property IsRegularVisitor() As Boolean
        Get
            Return mIsRegularVisitor
        End Get
        Set(ByVal value As Boolean)
            mIsRegularVisitor = value
        End Set
    End Property

    Public Property IsVIPVisitor() As Boolean
        Get
            Return mIsVIPVisitor
        End Get
        Set(ByVal value As Boolean)
            mIsVIPVisitor = value
        End Set
    End Property

    Public Property FpTemplate1() As String
        Get
            Return mFpTemplate1
        End Get
        Set(ByVal value As String)
            mFpTemplate1 = value
        End Set
    End Property

    Public Property FpTemplate2() As String
        Get
            Return mFpTemplate2
        End Get
        Set(ByVal value As String)
            mFpTemplate2 = value
        End Set
    End Property

End Class
End Namespace
