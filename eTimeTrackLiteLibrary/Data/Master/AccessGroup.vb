Namespace Data.Master
''' <summary>
''' Groups an access-group id and name with a time zone id, a controller id and two ArrayLists, all
''' as plain properties with no checks. Unlike the lists in User, these two lists are not created on
''' construction. They stay Nothing until assigned, so callers must create or check them before
''' adding items or looping.
''' </summary>
Public Class AccessGroup
    Private mAccessGroupId As Integer
    Private mAccessGroupName As String
    Private mTimeZoneId As Integer
    Private mControllerId As Integer
    Private mAllowedDoorList As ArrayList
    Private mEmplyeeIdList As ArrayList
    Public Property AccessGroupId() As Integer
        Get
            Return mAccessGroupId
        End Get
        Set(ByVal value As Integer)
            mAccessGroupId = value
        End Set
    End Property

    Public Property AccessGroupName() As String
        Get
            Return mAccessGroupName
        End Get
        Set(ByVal value As String)
            mAccessGroupName = value
        End Set
    End Property

    Public Property TimeZoneId() As Integer
        Get
            Return mTimeZoneId
        End Get
        Set(ByVal value As Integer)
            mTimeZoneId = value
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

    ''' <summary>
    ''' Returns the stored list reference, so items added or removed through it show up in this
    ''' object. The setter keeps whatever reference it is given.
    ''' </summary>
    Public Property AllowedDoorList() As ArrayList
        Get
            Return mAllowedDoorList
        End Get
        Set(ByVal value As ArrayList)
            mAllowedDoorList = value
        End Set
    End Property

    Public Property EmplyeeIdList() As ArrayList
        Get
            Return mEmplyeeIdList
        End Get
        Set(ByVal value As ArrayList)
            mEmplyeeIdList = value
        End Set
    End Property

End Class
End Namespace
