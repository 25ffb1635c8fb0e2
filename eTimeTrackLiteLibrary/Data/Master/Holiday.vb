Namespace Data.Master
''' <summary>
''' Carries one holiday record between callers. Each property is a direct read or write of its
''' backing field with no checks.
''' </summary>
Public Class Holiday
    Private mHolidayId As Integer
    Private mHolidayName As String
    ''' <summary>
    ''' An Integer, so an instance never assigned a company reads 0 rather than an empty value.
    ''' </summary>
    Private mCompanyId As Integer
    ''' <summary>
    ''' The date is a string, not a Date. Its format is whatever the caller supplies, and no
    ''' conversion happens on get or set.
    ''' </summary>
    Private mHolidayDate As String
    Private mDescription As String
    Private mHolidayGroups As String
    Public Property HolidayId() As Integer
        Get
            Return mHolidayId
        End Get
        Set(ByVal value As Integer)
            mHolidayId = value
        End Set
    End Property

    Public Property HolidayName() As String
        Get
            Return mHolidayName
        End Get
        Set(ByVal value As String)
            mHolidayName = value
        End Set
    End Property

    Public Property CompanyId() As Integer
        Get
            Return mCompanyId
        End Get
        Set(ByVal value As Integer)
            mCompanyId = value
        End Set
    End Property

    Public Property HolidayDate() As String
        Get
            Return mHolidayDate
        End Get
        Set(ByVal value As String)
            mHolidayDate = value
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
    ''' A single string rather than a collection, so any joining or splitting of several groups
    ''' inside it is done outside this class.
    ''' </summary>
    Public Property HolidayGroups() As String
        Get
            Return mHolidayGroups
        End Get
        Set(ByVal value As String)
            mHolidayGroups = value
        End Set
    End Property

End Class
End Namespace
