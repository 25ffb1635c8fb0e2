' Holds one earning line as a plain data record. It carries both salary-structure ids and pay-slip
' ids, along with the earning type, amount, taxable and reimbursement details, and remarks. Every
' property only stores and returns its backing field, so nothing is validated or converted here.
' Integers start at 0, IsReimbursementItem starts at False, and strings start at Nothing.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Namespace Data.Master
    Public Class EarningDetails
        Private mSalaryStructureEarningId As Integer
        Private mSalaryStructureId As Integer
        Private mPaySlipEarningId As Integer
        Private mPaySlipRecordId As Integer

        Private mEarningType As String
        ''' <summary>
        ''' Amount is kept as text, so no numeric parsing or rounding happens here. A value such as
        ''' "1500.50" comes back exactly as it was stored, and any arithmetic needs a conversion by
        ''' the caller.
        ''' </summary>
        Private mAmount As String
        Private mCompanyWebsite As String

        ''' <summary>
        ''' Starts as False, so a new record counts as not a reimbursement item until a caller sets
        ''' it.
        ''' </summary>
        Private mIsReimbursementItem As Boolean
        ''' <summary>
        ''' IsTaxable is a string rather than a Boolean, so it holds whatever text the caller stores
        ''' and starts as Nothing rather than False.
        ''' </summary>
        Private mIsTaxable As String
        Private mRemarks As String
        Public Property SalaryStructureEarningId() As Integer
            Get
                Return mSalaryStructureEarningId
            End Get
            Set(ByVal value As Integer)
                mSalaryStructureEarningId = value
            End Set
        End Property
        Public Property IsReimbursementItem() As Boolean
            Get
                Return mIsReimbursementItem
            End Get
            Set(ByVal value As Boolean)
                mIsReimbursementItem = value
            End Set
        End Property
        Public Property SalaryStructureId() As Integer
            Get
                Return mSalaryStructureId
            End Get
            Set(ByVal value As Integer)
                mSalaryStructureId = value
            End Set
        End Property
        Public Property PaySlipEarningId() As Integer
            Get
                Return mPaySlipEarningId
            End Get
            Set(ByVal value As Integer)
                mPaySlipEarningId = value
            End Set
        End Property
        Public Property PaySlipRecordId() As Integer
            Get
                Return mPaySlipRecordId
            End Get
            Set(ByVal value As Integer)
                mPaySlipRecordId = value
            End Set
        End Property

        Public Property IsTaxable() As String
            Get
                Return mIsTaxable
            End Get
            Set(ByVal value As String)
                mIsTaxable = value
            End Set
        End Property

        Public Property EarningType() As String
            Get
                Return mEarningType
            End Get
            Set(ByVal value As String)
                mEarningType = value
            End Set
        End Property
        Public Property Amount() As String
            Get
                Return mAmount
            End Get
            Set(ByVal Value As String)
                mAmount = Value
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
    End Class
End Namespace
