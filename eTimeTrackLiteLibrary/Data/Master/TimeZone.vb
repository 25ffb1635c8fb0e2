Namespace Data.Master
''' <summary>
''' Carries one time zone record: an integer id, a name and a description, one timing string for
''' each weekday, and three holiday timing strings. No property parses, trims or validates its text,
''' so any format or range rules for a timing have to be enforced by whatever fills or reads this
''' object.
''' </summary>
Public Class TimeZone
    ''' <summary>
    ''' An Integer field, so it reads 0 until the id is assigned.
    ''' </summary>
    Private mTimeZoneId As Integer
    Private mTimeZoneName As String
    Private mDescription As String
    ''' <summary>
    ''' Each day's timing is an opaque string. A day that was never assigned stays Nothing rather
    ''' than an empty string, so readers must handle both.
    ''' </summary>
    Private mSundayTiming As String
    Private mMondayTiming As String
    Private mTuesdayTiming As String
    ''' <summary>
    ''' Spelled "Wedday" here and in the WeddayTiming property. Any code or binding that refers to
    ''' the property by name must use this exact spelling.
    ''' </summary>
    Private mWeddayTiming As String
    Private mThursdayTiming As String
    Private mFridayTiming As String
    ''' <summary>
    ''' Spelled "Satday" here and in SatdayTiming. Keep the spelling when referring to it by name.
    ''' </summary>
    Private mSatdayTiming As String
    ''' <summary>
    ''' Three separate holiday timing slots, numbered 1 to 3. They are kept apart from the seven
    ''' weekday slots, and nothing here links a holiday slot to a weekday.
    ''' </summary>
    Private mHoliDayType1Timing As String
    Private mHoliDayType2Timing As String
    Private mHoliDayType3Timing As String
    Public Property TimeZoneId() As Integer
        Get
            Return mTimeZoneId
        End Get
        Set(ByVal value As Integer)
            mTimeZoneId = value
        End Set
    End Property

    Public Property TimeZoneName() As String
        Get
            Return mTimeZoneName
        End Get
        Set(ByVal value As String)
            mTimeZoneName = value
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

    Public Property SundayTiming() As String
        Get
            Return mSundayTiming
        End Get
        Set(ByVal value As String)
            mSundayTiming = value
        End Set
    End Property

    Public Property MondayTiming() As String
        Get
            Return mMondayTiming
        End Get
        Set(ByVal value As String)
            mMondayTiming = value
        End Set
    End Property

    Public Property TuesdayTiming() As String
        Get
            Return mTuesdayTiming
        End Get
        Set(ByVal value As String)
            mTuesdayTiming = value
        End Set
    End Property

    Public Property WeddayTiming() As String
        Get
            Return mWeddayTiming
        End Get
        Set(ByVal value As String)
            mWeddayTiming = value
        End Set
    End Property

    Public Property ThursdayTiming() As String
        Get
            Return mThursdayTiming
        End Get
        Set(ByVal value As String)
            mThursdayTiming = value
        End Set
    End Property

    Public Property FridayTiming() As String
        Get
            Return mFridayTiming
        End Get
        Set(ByVal value As String)
            mFridayTiming = value
        End Set
    End Property

    Public Property SatdayTiming() As String
        Get
            Return mSatdayTiming
        End Get
        Set(ByVal value As String)
            mSatdayTiming = value
        End Set
    End Property

    Public Property HoliDayType1Timing() As String
        Get
            Return mHoliDayType1Timing
        End Get
        Set(ByVal value As String)
            mHoliDayType1Timing = value
        End Set
    End Property

    Public Property HoliDayType2Timing() As String
        Get
            Return mHoliDayType2Timing
        End Get
        Set(ByVal value As String)
            mHoliDayType2Timing = value
        End Set
    End Property

    Public Property HoliDayType3Timing() As String
        Get
            Return mHoliDayType3Timing
        End Get
        Set(ByVal value As String)
            mHoliDayType3Timing = value
        End Set
    End Property

End Class
End Namespace
