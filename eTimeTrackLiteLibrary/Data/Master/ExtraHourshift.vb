' Records extra work done by an employee, optionally on behalf of another employee, with a
' compensation flag, a compensated date, a multi-shift date and remarks. EmployeeId and
' OnBehalfEmployeeId are String properties over Integer fields, so their values pass through
' implicit conversion. The date properties are plain strings that are never parsed here.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Namespace Data.Master
    Public Class ExtraHourshift
        Private mExtraHourshiftId As Integer
        Private mEmployeeId As Integer
        Private mEmployeeName As String
        Private mEmployeeExtraWorkdate As String
        Private mCompensatedDate As String
        Private mOnBehalfEmployeeId As Integer
        Private mOnBehalfEmployeeName As String
        ''' <summary>
        ''' IsCompensated is an Integer rather than a Boolean, so it can hold values other than 0
        ''' and 1. It starts at 0.
        ''' </summary>
        Private mIsCompensated As Integer
        Private mMultiShiftdate As String
        Private mRemarks As String
        Public Property ExtraHourshiftId() As Integer
            Get
                Return mExtraHourshiftId
            End Get
            Set(ByVal value As Integer)
                mExtraHourshiftId = value
            End Set
        End Property
        ''' <summary>
        ''' Writing "15" stores 15, and reading gives back "15". Unset, it reads as "0", and
        ''' non-numeric text throws InvalidCastException on set.
        ''' </summary>
        Public Property EmployeeId() As String
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As String)
                mEmployeeId = value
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
        
        ''' <summary>
        ''' Held as text, so whatever date format the caller writes is returned unchanged. Any
        ''' comparison or date arithmetic needs a parse first.
        ''' </summary>
        Public Property CompensatedDate() As String
            Get
                Return mCompensatedDate
            End Get
            Set(ByVal value As String)
                mCompensatedDate = value
            End Set
        End Property
        Public Property MultiShiftdate() As String
            Get
                Return mMultiShiftdate
            End Get
            Set(ByVal value As String)
                mMultiShiftdate = value
            End Set
        End Property

        Public Property OnBehalfEmployeeName() As String
            Get
                Return mOnBehalfEmployeeName
            End Get
            Set(ByVal value As String)
                mOnBehalfEmployeeName = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same conversion as EmployeeId: "8" stores 8, and an unset value reads as "0".
        ''' </summary>
        Public Property OnBehalfEmployeeId() As String
            Get
                Return mOnBehalfEmployeeId
            End Get
            Set(ByVal value As String)
                mOnBehalfEmployeeId = value
            End Set
        End Property
        Public Property IsCompensated() As Integer
            Get
                Return mIsCompensated
            End Get
            Set(ByVal value As Integer)
                mIsCompensated = value
            End Set
        End Property
        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal value As String)
                mRemarks = value
            End Set
        End Property
    End Class
End Namespace
