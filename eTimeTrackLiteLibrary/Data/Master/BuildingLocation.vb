Namespace Data.Master
''' <summary>
''' Describes one building location with an id, name, type, description and parent id, as plain
''' properties with no checks. ParentBuildingLocationId is an Integer, so it cannot be Nothing and
''' defaults to 0. This class does not check that the parent exists, that it differs from
''' BuildingLocationId, or that the chain of parents ends. Callers walking up the hierarchy must
''' guard against loops themselves.
''' </summary>
Public Class BuildingLocation
    Private mBuildingLocationId As Integer
    Private mBuildingLocationName As String
    Private mBuildingLocationType As String
    Private mParentBuildingLocationId As Integer
    Private mDescription As String
    Public Property BuildingLocationId() As Integer
        Get
            Return mBuildingLocationId
        End Get
        Set(ByVal value As Integer)
            mBuildingLocationId = value
        End Set
    End Property

    Public Property BuildingLocationName() As String
        Get
            Return mBuildingLocationName
        End Get
        Set(ByVal value As String)
            mBuildingLocationName = value
        End Set
    End Property

    ''' <summary>
    ''' BuildingLocationType is free text, and nothing here restricts which types may be parents of
    ''' which.
    ''' </summary>
    Public Property BuildingLocationType() As String
        Get
            Return mBuildingLocationType
        End Get
        Set(ByVal value As String)
            mBuildingLocationType = value
        End Set
    End Property

    Public Property ParentBuildingLocationId() As Integer
        Get
            Return mParentBuildingLocationId
        End Get
        Set(ByVal value As Integer)
            mParentBuildingLocationId = value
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

End Class
End Namespace
