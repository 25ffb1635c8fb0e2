Namespace Data.Master
''' <summary>
''' Holds one canteen timing record as plain properties with no logic of its own. Every setter
''' stores its value exactly as given, so nothing is validated, trimmed or cross-checked here.
''' </summary>
Public Class CanteenTiming
    Private mCanteenTimingId As Integer
    Private mCanteenTimingName As String
    Private mCanteenTimingCode As String
    ''' <summary>
    ''' Begin and end times are strings, not Date values. Any format passes through unchanged, and
    ''' parsing or comparing them is left to the code that reads them.
    ''' </summary>
    Private mBeginTime As String
    Private mEndTime As String
    Private mDefaultItem As String
    Public Property CanteenTimingId() As Integer
        Get
            Return mCanteenTimingId
        End Get
        Set(ByVal value As Integer)
            mCanteenTimingId = value
        End Set
    End Property

    Public Property CanteenTimingName() As String
        Get
            Return mCanteenTimingName
        End Get
        Set(ByVal value As String)
            mCanteenTimingName = value
        End Set
    End Property

    Public Property CanteenTimingCode() As String
        Get
            Return mCanteenTimingCode
        End Get
        Set(ByVal value As String)
            mCanteenTimingCode = value
        End Set
    End Property

    Public Property BeginTime() As String
        Get
            Return mBeginTime
        End Get
        Set(ByVal value As String)
            mBeginTime = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing ties EndTime to BeginTime, so a window whose end text comes before its begin text is
    ''' stored without complaint.
    ''' </summary>
    Public Property EndTime() As String
        Get
            Return mEndTime
        End Get
        Set(ByVal value As String)
            mEndTime = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as free text; the class does not link it to any other record.
    ''' </summary>
    Public Property DefaultItem() As String
        Get
            Return mDefaultItem
        End Get
        Set(ByVal value As String)
            mDefaultItem = value
        End Set
    End Property

End Class
End Namespace
