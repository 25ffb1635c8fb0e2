' Carries one shift name and one shift date as two independent string properties, with no parsing
' or validation. Both start as Nothing, and the date stays text, so any conversion to a date type
' happens outside this class.
Imports System.Data.SqlClient

Namespace Data.Master
#Region "Class Scheduler ...."
Public Class Scheduler

#Region "Class Member Declarations"
        Private mShiftCalendarShiftName As String
        ''' <summary>
        ''' Kept as a String, so any date format, or none, is accepted as assigned.
        ''' </summary>
        Private mShiftCalendarShiftDate As String
#End Region '******************** Class Member Declarations Over ********************************

#Region "Class Constructor Declaration"
#End Region '******************** Class Constructor Declaration Over *****************************

#Region "Class Property Declarations"
       
        Public Property ShiftCalendarShiftName() As String
            Get
                Return mShiftCalendarShiftName
            End Get
            Set(ByVal Value As String)
                mShiftCalendarShiftName = Value
            End Set
        End Property
        Public Property ShiftCalendarShiftDate() As String
            Get
                Return mShiftCalendarShiftDate
            End Get
            Set(ByVal Value As String)
                mShiftCalendarShiftDate = Value
            End Set
        End Property
#End Region

    End Class
#End Region

End Namespace
