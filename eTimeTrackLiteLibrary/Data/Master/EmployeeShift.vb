' Describes a shift assignment: a shift id, a shift type and a from and to date range. It holds a
' single employee id and name as well as a list of employees. The properties only store and return
' their fields, so nothing keeps EmployeeId in step with EmployeeList or checks the dates against
' each other.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Imports System.Collections
Namespace Data.Master
    Public Class EmployeeShift
        Private mEmployeeShiftId As Integer
        Private mShiftId As Integer
        Private mEmployeeId As Integer
        ''' <summary>
        ''' Starts as Nothing, so a caller must supply a list before reading or iterating it. The
        ''' ArrayList accepts items of any type.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mLeaveStatus As String
        ''' <summary>
        ''' Both dates start at Date.MinValue. The class accepts a ToDate earlier than FromDate, so
        ''' any caller that relies on FromDate coming first must check it.
        ''' </summary>
        Private mFromDate As Date
        Private mToDate As Date
        ''' <summary>
        ''' EmployeeName is stored separately from EmployeeId, so the name is not looked up or
        ''' refreshed when the id changes.
        ''' </summary>
        Private mEmployeeName As String
        Private mShiftType As String

        Public Property EmployeeShiftId() As Integer
            Get
                Return mEmployeeShiftId
            End Get
            Set(ByVal value As Integer)
                mEmployeeShiftId = value
            End Set
        End Property
        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal value As String)
                mEmployeeName = value
            End Set
        End Property
        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal value As Integer)
                mShiftId = value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property
        Public Property EmployeeList() As ArrayList
            Get
                Return mEmployeeList
            End Get
            Set(ByVal value As ArrayList)
                mEmployeeList = value
            End Set
        End Property

        Public Property FromDate() As Date
            Get
                Return mFromDate
            End Get
            Set(ByVal value As Date)
                mFromDate = value
            End Set
        End Property
        Public Property ToDate() As Date
            Get
                Return mToDate
            End Get
            Set(ByVal value As Date)
                mToDate = value
            End Set
        End Property
        Public Property ShiftType() As String
            Get
                Return mShiftType
            End Get
            Set(ByVal value As String)
                mShiftType = value
            End Set
        End Property
    End Class
End Namespace
