' Holds one reimbursement record as a plain set of settable properties, with no validation,
' computation or database access of its own. Each property reads and writes its own private field
' directly, so values stay exactly as assigned. Fields left unset keep the language defaults: 0
' for the two Integer ids, False for IsApproved, and Nothing for the strings.
Imports System.Data.SqlClient

Namespace Data.Master
#Region "Class Reimbursement ...."
    Public Class Reimbursement
#Region "Class Member Declarations"

        ''' <summary>
        ''' Both ids are plain Integers with no range check; 0 is what a new instance reports before
        ''' anything is assigned.
        ''' </summary>
        Private mReimbursementId, mEmployeeId As Integer

        ''' <summary>
        ''' The date and amount are kept as String rather than as date or number types, so any
        ''' parsing or formatting happens outside this class and an unparsable value is stored as
        ''' given.
        ''' </summary>
        Private mEmployee, mReimbursementDate, mReimbursementAmount, mReimbursementReason, mRemarks As String
        Private mIsApproved As Boolean
#End Region '******************** Class Member Declarations Over ********************************

#Region "Class Property Declarations"

        Public Property ReimbursementId() As Integer
            Get
                Return mReimbursementId
            End Get
            Set(ByVal Value As Integer)
                mReimbursementId = Value
            End Set
        End Property
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Integer)
                mEmployeeId = Value
            End Set
        End Property
        Public Property Employee() As String
            Get
                Return mEmployee
            End Get
            Set(ByVal Value As String)
                mEmployee = Value
            End Set
        End Property
        ''' <summary>
        ''' IsApproved is a Boolean here, while SpecialEntry keeps its approval as a String, so the
        ''' two are not interchangeable.
        ''' </summary>
        Public Property IsApproved() As Boolean
            Get
                Return mIsApproved
            End Get
            Set(ByVal Value As Boolean)
                mIsApproved = Value
            End Set
        End Property
        Public Property ReimbursementDate() As String
            Get
                Return mReimbursementDate
            End Get
            Set(ByVal Value As String)
                mReimbursementDate = Value
            End Set
        End Property
        Public Property ReimbursementAmount() As String
            Get
                Return mReimbursementAmount
            End Get
            Set(ByVal Value As String)
                mReimbursementAmount = Value
            End Set
        End Property
        Public Property ReimbursementReason() As String
            Get
                Return mReimbursementReason
            End Get
            Set(ByVal Value As String)
                mReimbursementReason = Value
            End Set
        End Property
        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal Value As String)
                mRemarks = Value
            End Set
        End Property
#End Region


    End Class
#End Region

End Namespace
