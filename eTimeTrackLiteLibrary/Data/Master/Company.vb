' Holds one company's id, full and short names, address, e-mail, website, a visibility flag and a
' record status as private fields. Plain get/set properties store and return these values
' unchanged.
Namespace Data.Master
Public Class Company

#Region "Class Member Declarations"

    Private mCompanyId As Integer
    Private mCompanyFName As String
    Private mCompanySName As String
    ''' <summary>
    ''' The address, e-mail and website are kept as free text, and nothing here checks their format.
    ''' </summary>
    Private mAddress As String
    Private mCompanyeMail As String
    Private mCompanyWebsite As String
    ''' <summary>
    ''' A Boolean, so a new Company reads IsVisible as False until a caller sets it.
    ''' </summary>
    Private mIsVisible As Boolean
    ''' <summary>
    ''' An Integer that reads 0 until set; the class attaches no meaning to its values and accepts
    ''' any number.
    ''' </summary>
    Private mRecordStatus As Integer

#End Region

#Region "Class Properties"

    Public Property CompanyId() As Integer
        Get
            Return mCompanyId
        End Get
        Set(ByVal Value As Integer)
            mCompanyId = Value
        End Set
    End Property

    Public Property CompanyFName() As String
        Get
            Return mCompanyFName
        End Get
        Set(ByVal Value As String)
            mCompanyFName = Value
        End Set
    End Property

    Public Property CompanySName() As String
        Get
            Return mCompanySName
        End Get
        Set(ByVal Value As String)
            mCompanySName = Value
        End Set
    End Property
    Public Property CompanyeMail() As String
        Get
            Return mCompanyeMail
        End Get
        Set(ByVal Value As String)
            mCompanyeMail = Value
        End Set
    End Property

    Public Property CompanyWebsite() As String
        Get
            Return mCompanyWebsite
        End Get
        Set(ByVal Value As String)
            mCompanyWebsite = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return mAddress
        End Get
        Set(ByVal value As String)
            mAddress = value
        End Set
    End Property
    Public Property IsVisible() As Boolean
        Get
            Return mIsVisible
        End Get
        Set(ByVal value As Boolean)
            mIsVisible = value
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
