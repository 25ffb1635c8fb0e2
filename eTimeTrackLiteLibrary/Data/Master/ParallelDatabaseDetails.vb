Namespace Data.Master
''' <summary>
''' Serializable lets formatters that honour the attribute write all nineteen private fields, since
''' none is marked NonSerialized. Renaming or retyping a field changes that serialized form.
''' </summary>
<Serializable()> _
Public Class ParallelDatabaseDetails
    ''' <summary>
    ''' An Integer flag rather than a Boolean. It reads 0 until set, and the class attaches no
    ''' meaning to other values.
    ''' </summary>
    Private mIsParallelDatabaseDowload As Integer
    ''' <summary>
    ''' Connection details are all strings, including Port, so a numeric port is kept as text and
    ''' conversion is left to whoever builds the connection.
    ''' </summary>
    Private mDatabaseType As String
    Private mServerName As String
    Private mPort As String
    ''' <summary>
    ''' Service and DatabaseName are both kept. This class does not decide which of them applies for
    ''' a given DatabaseType.
    ''' </summary>
    Private mService As String
    Private mDatabaseName As String
    Private mDatabaseUserName As String
    Private mDatabasePassword As String
    ''' <summary>
    ''' TableName through WorkCode are independent strings; the class does not check that they name
    ''' anything that exists.
    ''' </summary>
    Private mTableName As String
    Private mEmployeeCode As String
    Private mLogDate As String
    Private mDirection As String
    Private mWorkCode As String
    ''' <summary>
    ''' Each reserved field is a triple of an Integer flag, a name and a value. The class does not
    ''' require the name and value to be filled when the flag is non-zero, nor does it clear them
    ''' when the flag is 0.
    ''' </summary>
    Private mIsReservedField1 As Integer
    Private mReservedField1 As String
    Private mReservedField1Value As String
    ''' <summary>
    ''' Same triple layout as the first reserved field, stored independently of it.
    ''' </summary>
    Private mIsReservedField2 As Integer
    Private mReservedField2 As String
    Private mReservedField2Value As String
    ''' <summary>
    ''' Every property below is a direct pass-through to its field. Setting one never changes
    ''' another, for example changing DatabaseType leaves Port and Service as they were.
    ''' </summary>
    Public Property IsParallelDatabaseDowload() As Integer
        Get
            Return mIsParallelDatabaseDowload
        End Get
        Set(ByVal value As Integer)
            mIsParallelDatabaseDowload = value
        End Set
    End Property

    Public Property DatabaseType() As String
        Get
            Return mDatabaseType
        End Get
        Set(ByVal value As String)
            mDatabaseType = value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return mServerName
        End Get
        Set(ByVal value As String)
            mServerName = value
        End Set
    End Property

    Public Property Port() As String
        Get
            Return mPort
        End Get
        Set(ByVal value As String)
            mPort = value
        End Set
    End Property

    Public Property Service() As String
        Get
            Return mService
        End Get
        Set(ByVal value As String)
            mService = value
        End Set
    End Property

    Public Property DatabaseName() As String
        Get
            Return mDatabaseName
        End Get
        Set(ByVal value As String)
            mDatabaseName = value
        End Set
    End Property

    Public Property DatabaseUserName() As String
        Get
            Return mDatabaseUserName
        End Get
        Set(ByVal value As String)
            mDatabaseUserName = value
        End Set
    End Property

    Public Property DatabasePassword() As String
        Get
            Return mDatabasePassword
        End Get
        Set(ByVal value As String)
            mDatabasePassword = value
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return mTableName
        End Get
        Set(ByVal value As String)
            mTableName = value
        End Set
    End Property

    Public Property EmployeeCode() As String
        Get
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
        End Set
    End Property

    Public Property LogDate() As String
        Get
            Return mLogDate
        End Get
        Set(ByVal value As String)
            mLogDate = value
        End Set
    End Property

    Public Property Direction() As String
        Get
            Return mDirection
        End Get
        Set(ByVal value As String)
            mDirection = value
        End Set
    End Property

    Public Property WorkCode() As String
        Get
            Return mWorkCode
        End Get
        Set(ByVal value As String)
            mWorkCode = value
        End Set
    End Property

    ''' <summary>
    ''' The flag is read and written on its own; switching it to 0 does not erase ReservedField1 or
    ''' ReservedField1Value.
    ''' </summary>
    Public Property IsReservedField1() As Integer
        Get
            Return mIsReservedField1
        End Get
        Set(ByVal value As Integer)
            mIsReservedField1 = value
        End Set
    End Property

    Public Property ReservedField1() As String
        Get
            Return mReservedField1
        End Get
        Set(ByVal value As String)
            mReservedField1 = value
        End Set
    End Property

    Public Property ReservedField1Value() As String
        Get
            Return mReservedField1Value
        End Get
        Set(ByVal value As String)
            mReservedField1Value = value
        End Set
    End Property

    Public Property IsReservedField2() As Integer
        Get
            Return mIsReservedField2
        End Get
        Set(ByVal value As Integer)
            mIsReservedField2 = value
        End Set
    End Property

    Public Property ReservedField2() As String
        Get
            Return mReservedField2
        End Get
        Set(ByVal value As String)
            mReservedField2 = value
        End Set
    End Property

    Public Property ReservedField2Value() As String
        Get
            Return mReservedField2Value
        End Get
        Set(ByVal value As String)
            mReservedField2Value = value
        End Set
    End Property

End Class
End Namespace
