' Holds one department's id, full and short names, description and record status as plain get/set
' properties. Values are stored and returned unchanged.
Namespace Data.Master
Public Class Department

#Region "Class Member Declarations"

    ''' <summary>
    ''' Integer fields read 0 until set, and the string fields read Nothing.
    ''' </summary>
    Private mDepartmentId As Integer
    Private mDepartmentFullName As String
    ''' <summary>
    ''' The short and full names are independent, and neither is derived from the other.
    ''' </summary>
    Private mDepartmentShortName As String
    Private mDescription As String
    ''' <summary>
    ''' This class gives RecordStatus no meaning, and any value is accepted.
    ''' </summary>
    Private mRecordStatus As Integer

#End Region

#Region "Class Properties"
    Public Property DepartmentId() As Integer
        Get
            Return mDepartmentId
        End Get
        Set(ByVal Value As Integer)
            mDepartmentId = Value
        End Set
    End Property

    Public Property DepartmentFullName() As String
        Get
            Return mDepartmentFullName
        End Get
        Set(ByVal Value As String)
            mDepartmentFullName = Value
        End Set
    End Property

    Public Property DepartmentShortName() As String
        Get
            Return mDepartmentShortName
        End Get
        Set(ByVal Value As String)
            mDepartmentShortName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal Value As String)
            mDescription = Value
        End Set
    End Property

    Public Property RecordStatus() As Integer
        Get
            Return mRecordStatus
        End Get
        Set(ByVal Value As Integer)
            mRecordStatus = Value
        End Set
    End Property

#End Region

End Class
End Namespace
