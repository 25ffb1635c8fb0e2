' Links a device greeting id and an employee greeting id to a list of employees. It is a plain
' record whose properties only store and return their fields.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Imports System.Collections
Namespace Data.Master
    Public Class EmployeeGreeting
        Private mEmployeeGreetingId As Integer
        ''' <summary>
        ''' Starts as Nothing, so a caller must assign a list before adding to it or iterating it.
        ''' ArrayList is untyped, so nothing here limits what kind of items it holds.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mDeviceGreetingId As Integer
        Public Property EmployeeGreetingId() As Integer
            Get
                Return mEmployeeGreetingId
            End Get
            Set(ByVal value As Integer)
                mEmployeeGreetingId = value
            End Set
        End Property
        Public Property DeviceGreetingId() As Integer
            Get
                Return mDeviceGreetingId
            End Get
            Set(ByVal value As Integer)
                mDeviceGreetingId = value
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
    End Class
End Namespace
