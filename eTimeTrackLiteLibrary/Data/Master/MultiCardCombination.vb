Namespace Data.Master
''' <summary>
''' Describes a combination for one door on one controller, using five fixed group slots plus two
''' counts. All values are plain integers with no logic, so any meaning of 0, any order among slots
''' and any limits are left to the calling code.
''' </summary>
Public Class MultiCardCombination
    Private mMultiCardCombinationId As Integer
    Private mMultiCardCombinationName As String
    Private mControllerId As Integer
    ''' <summary>
    ''' Only ids are stored for the controller and the door; the class resolves neither.
    ''' </summary>
    Private mDoorId As Integer
    ''' <summary>
    ''' Exactly five slots exist, so a combination needing more cannot be held. Unassigned slots
    ''' read 0.
    ''' </summary>
    Private mGroup1 As Integer
    Private mGroup2 As Integer
    Private mGroup3 As Integer
    Private mGroup4 As Integer
    Private mGroup5 As Integer
    ''' <summary>
    ''' Not checked against the groups or against TotalGroupCount.
    ''' </summary>
    Private mPersonCount As Integer
    ''' <summary>
    ''' Not derived from the slots. Filling Group1 to Group3 with non-zero values leaves
    ''' TotalGroupCount at 0 until the caller sets it, for example to 3.
    ''' </summary>
    Private mTotalGroupCount As Integer
    Public Property MultiCardCombinationId() As Integer
        Get
            Return mMultiCardCombinationId
        End Get
        Set(ByVal value As Integer)
            mMultiCardCombinationId = value
        End Set
    End Property

    Public Property MultiCardCombinationName() As String
        Get
            Return mMultiCardCombinationName
        End Get
        Set(ByVal value As String)
            mMultiCardCombinationName = value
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

    Public Property DoorId() As Integer
        Get
            Return mDoorId
        End Get
        Set(ByVal value As Integer)
            mDoorId = value
        End Set
    End Property

    Public Property Group1() As Integer
        Get
            Return mGroup1
        End Get
        Set(ByVal value As Integer)
            mGroup1 = value
        End Set
    End Property

    Public Property Group2() As Integer
        Get
            Return mGroup2
        End Get
        Set(ByVal value As Integer)
            mGroup2 = value
        End Set
    End Property

    Public Property Group3() As Integer
        Get
            Return mGroup3
        End Get
        Set(ByVal value As Integer)
            mGroup3 = value
        End Set
    End Property

    Public Property Group4() As Integer
        Get
            Return mGroup4
        End Get
        Set(ByVal value As Integer)
            mGroup4 = value
        End Set
    End Property

    Public Property Group5() As Integer
        Get
            Return mGroup5
        End Get
        Set(ByVal value As Integer)
            mGroup5 = value
        End Set
    End Property

    Public Property PersonCount() As Integer
        Get
            Return mPersonCount
        End Get
        Set(ByVal value As Integer)
            mPersonCount = value
        End Set
    End Property

    Public Property TotalGroupCount() As Integer
        Get
            Return mTotalGroupCount
        End Get
        Set(ByVal value As Integer)
            mTotalGroupCount = value
        End Set
    End Property

End Class
End Namespace
