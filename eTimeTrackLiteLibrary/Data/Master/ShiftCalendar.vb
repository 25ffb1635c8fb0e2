' Describes one shift calendar: full and short names, a from and to date, a shift id and type, a
' date list and a record status, each a direct get/set of its own field. Dates and the date list
' are Strings, so nothing here parses them, checks that FromDate precedes ToDate, or ties
' Shiftdatelist to that range. Unset Integers read 0 and unset Strings read Nothing.
Imports System.Data.SqlClient

Namespace Data.Master
#Region "Class ShiftCalendar ...."
    Public Class ShiftCalendar

#Region "Class Member Declarations"

        Private mShiftCalendarFullName, mShiftCalendarShortName, mFromDate, mToDate As String
        Private mShiftId, mRecordStatus As Integer
        ''' <summary>
        ''' ShiftCalendarId and ShiftId are separate fields; setting one leaves the other unchanged.
        ''' </summary>
        Private mShiftCalendarId As Integer
        ''' <summary>
        ''' Shiftdatelist is a single String rather than a collection, so any splitting into
        ''' individual dates happens outside this class.
        ''' </summary>
        Private mShiftdatelist As String
        ''' <summary>
        ''' Unlike the other fields, this one has an underscore prefix, but the ShiftType property
        ''' reads and writes it the same way.
        ''' </summary>
        Private m_ShiftType As String
#End Region '******************** Class Member Declarations Over ********************************

#Region "Class Property Declarations"
        Public Property Shiftdatelist() As String
            Get
                Return mShiftdatelist
            End Get
            Set(ByVal Value As String)
                mShiftdatelist = Value
            End Set
        End Property
        Public Property ShiftCalendarId() As Integer
            Get
                Return mShiftCalendarId
            End Get
            Set(ByVal Value As Integer)
                mShiftCalendarId = Value
            End Set
        End Property

        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal Value As Integer)
                mShiftId = Value
            End Set
        End Property

        Public Property ShiftType() As String
            Get
                Return m_ShiftType
            End Get
            Set(ByVal value As String)
                m_ShiftType = value
            End Set
        End Property

        Public Property ToDate() As String
            Get
                Return mToDate
            End Get
            Set(ByVal Value As String)
                mToDate = Value
            End Set
        End Property
        Public Property FromDate() As String
            Get
                Return mFromDate
            End Get
            Set(ByVal Value As String)
                mFromDate = Value
            End Set

        End Property

        Public Property ShiftCalendarFullName() As String
            Get
                Return mShiftCalendarFullName
            End Get
            Set(ByVal Value As String)
                mShiftCalendarFullName = Value
            End Set
        End Property
        Public Property ShiftCalendarShortName() As String
            Get
                Return mShiftCalendarShortName
            End Get
            Set(ByVal Value As String)
                mShiftCalendarShortName = Value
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
#End Region

End Namespace
