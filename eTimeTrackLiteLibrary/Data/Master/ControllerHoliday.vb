' Holds one holiday entry as plain get/set properties with no checks: an id, a type id, type text,
' a name, a date and an annual-cycle flag.
Namespace Data.Master
Public Class ControllerHoliday

#Region " Class Member Declarations "
    ''' <summary>
    ''' HolidayTypeId and HolidayType are separate fields, and nothing here keeps them consistent.
    ''' </summary>
    Private m_HolidayId, m_HolidayTypeId As Integer
    ''' <summary>
    ''' The date is kept as a String, so no date format or validity is enforced, and comparing two
    ''' of these values compares text.
    ''' </summary>
    Private m_HolidayName, m_HolidayType, m_HolidayDate As String
    ''' <summary>
    ''' A Boolean, so IsAnnualCycle reads False for a new entry.
    ''' </summary>
    Private m_IsAnnualCycle As Boolean
#End Region

#Region " Class Public Properties "

    Public Property HolidayId() As Integer
        Get
            Return m_HolidayId
        End Get
        Set(ByVal Value As Integer)
            m_HolidayId = Value
        End Set
    End Property
    Public Property HolidayTypeId() As Integer
        Get
            Return m_HolidayTypeId
        End Get
        Set(ByVal Value As Integer)
            m_HolidayTypeId = Value
        End Set
    End Property
    Public Property HolidayName() As String
        Get
            Return m_HolidayName
        End Get
        Set(ByVal Value As String)
            m_HolidayName = Value
        End Set
    End Property
    Public Property HolidayType() As String
        Get
            Return m_HolidayType
        End Get
        Set(ByVal Value As String)
            m_HolidayType = Value
        End Set
    End Property
    Public Property HolidayDate() As String
        Get
            Return m_HolidayDate
        End Get
        Set(ByVal Value As String)
            m_HolidayDate = Value
        End Set
    End Property
    Public Property IsAnnualCycle() As Boolean
        Get
            Return m_IsAnnualCycle
        End Get
        Set(ByVal value As Boolean)
            m_IsAnnualCycle = value
        End Set
    End Property

#End Region
End Class
End Namespace
