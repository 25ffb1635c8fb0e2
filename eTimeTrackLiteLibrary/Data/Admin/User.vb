Namespace Data.Admin
''' <summary>
''' Holds one user's identity, credentials, role flags and access lists as read/write properties
''' over private fields, with no checks. The id-list strings and the three ArrayLists are separate
''' fields. Setting CompanyIdList or PermissionIdList does not fill CompanyList or PermissionList,
''' or the reverse, so callers that keep both forms must update both.
''' </summary>
Public Class User
    Private mUserId As Integer
    Private mLogin As String
    ''' <summary>
    ''' APassword and Password are independent fields, and this class neither derives one from the
    ''' other nor compares them.
    ''' </summary>
    Private mAPassword As String
    Private mPassword As String
    Private mRoleName As String
    Private mIsAdmin As Boolean
    Private mAccessInvisible As Boolean
    Private mCompanyIdList As String
    Private mPermissionIdList As String
    ''' <summary>
    ''' The three lists are created empty when the object is made, so a fresh User can be iterated
    ''' or added to without a Nothing check. They become Nothing only if a caller assigns Nothing
    ''' through a setter.
    ''' </summary>
    Private mCompanyList As ArrayList = New ArrayList
    Private mPermissionList As ArrayList = New ArrayList
    Private mPermissionNameList As ArrayList = New ArrayList
    Public Property UserId() As Integer
        Get
            Return mUserId
        End Get
        Set(ByVal value As Integer)
            mUserId = value
        End Set
    End Property

    Public Property Login() As String
        Get
            Return mLogin
        End Get
        Set(ByVal value As String)
            mLogin = value
        End Set
    End Property

    Public Property APassword() As String
        Get
            Return mAPassword
        End Get
        Set(ByVal value As String)
            mAPassword = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal value As String)
            mPassword = value
        End Set
    End Property

    Public Property RoleName() As String
        Get
            Return mRoleName
        End Get
        Set(ByVal value As String)
            mRoleName = value
        End Set
    End Property

    Public Property IsAdmin() As Boolean
        Get
            Return mIsAdmin
        End Get
        Set(ByVal value As Boolean)
            mIsAdmin = value
        End Set
    End Property

    Public Property AccessInvisible() As Boolean
        Get
            Return mAccessInvisible
        End Get
        Set(ByVal value As Boolean)
            mAccessInvisible = value
        End Set
    End Property

    Public Property CompanyIdList() As String
        Get
            Return mCompanyIdList
        End Get
        Set(ByVal value As String)
            mCompanyIdList = value
        End Set
    End Property

    Public Property PermissionIdList() As String
        Get
            Return mPermissionIdList
        End Get
        Set(ByVal value As String)
            mPermissionIdList = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the stored list itself, so Add or Remove on the result changes this
    ''' User. The setter replaces the reference instead of copying items into the existing list.
    ''' </summary>
    Public Property CompanyList() As ArrayList
        Get
            Return mCompanyList
        End Get
        Set(ByVal value As ArrayList)
            mCompanyList = value
        End Set
    End Property

    Public Property PermissionList() As ArrayList
        Get
            Return mPermissionList
        End Get
        Set(ByVal value As ArrayList)
            mPermissionList = value
        End Set
    End Property

    Public Property PermissionNameList() As ArrayList
        Get
            Return mPermissionNameList
        End Get
        Set(ByVal value As ArrayList)
            mPermissionNameList = value
        End Set
    End Property

End Class
End Namespace
