' Holds one first-card setting: its id and name, a time zone id, and the door and controller it
' applies to with their names and door number. It also holds both a single employee id and a list
' of employee ids. Every property only stores and returns its field. Integers start at 0, while
' strings and the list start at Nothing.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Imports System.Collections
Namespace Data.Master
    Public Class FirstCard
        Private m_EmployeeId As Integer
        ''' <summary>
        ''' Starts as Nothing, so callers must assign a list before reading from it. The ArrayList
        ''' accepts items of any type.
        ''' </summary>
        Private m_EmplyeeIdList As ArrayList
        Private m_FirstCardId As Integer
        Private m_FirstCardName As String
        ''' <summary>
        ''' TimeZoneId is only an id, and no time zone lookup or conversion happens here.
        ''' </summary>
        Private m_TimeZoneId As Integer
        Private m_DoorId As Integer
        Private m_DoorName As String
        Private m_ControllerId As Integer
        ''' <summary>
        ''' DoorNumber is a string while DoorId is an Integer. They are separate values, and neither
        ''' is derived from the other.
        ''' </summary>
        Private m_DoorNumber As String
        Private m_ControllerName As String
        Public Property ControllerName() As String
            Get
                Return m_ControllerName
            End Get
            Set(ByVal value As String)
                m_ControllerName = value
            End Set
        End Property
        Public Property DoorNumber() As String
            Get
                Return m_DoorNumber
            End Get
            Set(ByVal value As String)
                m_DoorNumber = value
            End Set
        End Property
        Public Property ControllerId() As Integer

            Get
                Return m_ControllerId
            End Get
            Set(ByVal value As Integer)
                m_ControllerId = value
            End Set
        End Property
        Public Property DoorName() As String

            Get
                Return m_DoorName
            End Get
            Set(ByVal value As String)
                m_DoorName = value
            End Set
        End Property
        Public Property DoorId() As Integer
            Get
                ' The parentheses around the field do not change the value returned.
                Return (m_DoorId)
            End Get
            Set(ByVal value As Integer)
                m_DoorId = value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return (m_EmployeeId)
            End Get
            Set(ByVal Value As Integer)
                m_EmployeeId = Value
            End Set
        End Property
        ''' <summary>
        ''' The property keeps the spelling EmplyeeIdList, so callers must use that exact name.
        ''' </summary>
        Public Property EmplyeeIdList() As ArrayList
            Get
                Return (m_EmplyeeIdList)
            End Get
            Set(ByVal Value As ArrayList)
                m_EmplyeeIdList = Value
            End Set
        End Property
        Public Property FirstCardId() As Integer
            Get
                Return m_FirstCardId
            End Get
            Set(ByVal Value As Integer)
                m_FirstCardId = Value
            End Set
        End Property
        Public Property FirstCardName() As String

            Get
                Return m_FirstCardName
            End Get
            Set(ByVal Value As String)
                m_FirstCardName = Value
            End Set
        End Property
        Public Property TimeZoneId() As Integer
            Get
                Return m_TimeZoneId
            End Get
            Set(ByVal Value As Integer)
                m_TimeZoneId = Value
            End Set
        End Property
    End Class
End Namespace
