Namespace Data.Master
''' <summary>
''' A named group with a description and a list of ids, held as plain storage with no behaviour.
''' </summary>
Public Class MultiGroup
    Private mMultiGroupId As Integer
    Private mMultiGroupName As String
    Private mDescription As String
    Private mEmplyeeIdList As ArrayList
    Public Property MultiGroupId() As Integer
        Get
            Return mMultiGroupId
        End Get
        Set(ByVal value As Integer)
            mMultiGroupId = value
        End Set
    End Property

    Public Property MultiGroupName() As String
        Get
            Return mMultiGroupName
        End Get
        Set(ByVal value As String)
            mMultiGroupName = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal value As String)
            mDescription = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the caller's list reference, and the value is Nothing until assigned.
    ''' Because ArrayList holds Object, the class does not check the element types.
    ''' </summary>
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
