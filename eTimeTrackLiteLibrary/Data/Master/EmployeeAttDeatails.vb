' Bundles one employee on one attendance date with that employee's category, shift, leave entry,
' special entry, holiday and extra-hour-shift objects in a single record. Each object field is
' created with New when the record is built, so every object getter returns an instance until a
' caller assigns Nothing. The date field has no initializer and starts at Date.MinValue.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Namespace Data.Master
    Public Class EmployeeAttDeatails
        ''' <summary>
        ''' These field initializers create seven objects for each instance, one per object field,
        ''' before any caller sets them. Replacing one through its setter drops the object created
        ''' here.
        ''' </summary>
        Private mobjEmployee As New Employee
        ''' <summary>
        ''' Until it is set, this holds Date.MinValue, which is midnight on 1 January of year 1.
        ''' </summary>
        Private mAttDate As Date
        Private mobjEmployeeCategory As New Category
        Private mobjEmployeeShift As New Shift

        Private mobjEmployeeLeaveEntry As New LeaveEntry
        Private mobjEmployeeSpecialEntry As New SpecialEntry
        Private mobjEmployeeHoliday As New Holiday
        Private mobjEmployeeExtraHourshift As New ExtraHourshift

        Public Property objEmployee() As Employee
            Get
                Return mobjEmployee
            End Get
            Set(ByVal value As Employee)
                mobjEmployee = value
            End Set
        End Property
        ''' <summary>
        ''' ExtraHourshift is a class, so this getter hands out the stored reference, and changes
        ''' made through it show up in this record.
        ''' </summary>
        Public Property objEmployeeExtraHourshift() As ExtraHourshift
            Get
                Return mobjEmployeeExtraHourshift
            End Get
            Set(ByVal value As ExtraHourshift)
                mobjEmployeeExtraHourshift = value
            End Set
        End Property
        Public Property AttDate() As Date
            Get
                Return mAttDate
            End Get
            Set(ByVal value As Date)
                mAttDate = value
            End Set
        End Property
        Public Property objEmployeeHoliday() As Holiday
            Get
                Return mobjEmployeeHoliday
            End Get
            Set(ByVal value As Holiday)
                mobjEmployeeHoliday = value
            End Set
        End Property
        Public Property objEmployeeCategory() As Category
            Get
                Return mobjEmployeeCategory
            End Get
            Set(ByVal value As Category)
                mobjEmployeeCategory = value
            End Set
        End Property
        Public Property objEmployeeShift() As Shift
            Get
                Return mobjEmployeeShift
            End Get
            Set(ByVal value As Shift)
                mobjEmployeeShift = value
            End Set
        End Property
        Public Property objEmployeeLeaveEntry() As LeaveEntry
            Get
                Return mobjEmployeeLeaveEntry
            End Get
            Set(ByVal value As LeaveEntry)
                mobjEmployeeLeaveEntry = value
            End Set
        End Property
        Public Property objEmployeeSpecialEntry() As SpecialEntry
            Get
                Return mobjEmployeeSpecialEntry
            End Get
            Set(ByVal value As SpecialEntry)
                mobjEmployeeSpecialEntry = value
            End Set
        End Property
    End Class

End Namespace
