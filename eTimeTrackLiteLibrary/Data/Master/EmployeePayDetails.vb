' Holds one employee's payment and statutory identity details, keyed by its own pay-detail id and
' by the employee id it belongs to. Every account, card, code and scheme value is a string, so
' leading zeros and letters survive exactly as given and no format is checked. Both ids start at 0
' and each string starts at Nothing until set.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Namespace Data.Master
    Public Class EmployeePayDetails
        Private mEmployeePayDetailId As Integer
        ''' <summary>
        ''' This is the only link back to the employee. The class keeps no employee object, so any
        ''' other employee data must be fetched separately by id.
        ''' </summary>
        Private mEmployeeId As Integer
        ''' <summary>
        ''' PaymentType is free text, and nothing here ties its value to whether the bank fields are
        ''' filled.
        ''' </summary>
        Private mPaymentType As String
        Private mPANCardNumber As String
        Private mBankName As String
        ''' <summary>
        ''' Kept as text so that an account number such as "000123456789" keeps its leading zeros,
        ''' which a numeric field would drop.
        ''' </summary>
        Private mBankAccountNumber As String
        Private mESICNumber As String
        Private mPFNumber As String
        ''' <summary>
        ''' Like the other identity numbers, this is stored without any length or pattern check.
        ''' </summary>
        Private mISCECode As String
        Private mPFScheme As String
        Public Property EmployeePayDetailId() As Integer
            Get
                Return mEmployeePayDetailId
            End Get
            Set(ByVal value As Integer)
                mEmployeePayDetailId = value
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
        Public Property PaymentType() As String
            Get
                Return mPaymentType
            End Get
            Set(ByVal value As String)
                mPaymentType = value
            End Set
        End Property
        Public Property PANCardNumber() As String
            Get
                Return mPANCardNumber
            End Get
            Set(ByVal value As String)
                mPANCardNumber = value
            End Set
        End Property
        Public Property BankName() As String
            Get
                Return mBankName
            End Get
            Set(ByVal value As String)
                mBankName = value
            End Set
        End Property
        Public Property BankAccountNumber() As String
            Get
                Return mBankAccountNumber
            End Get
            Set(ByVal value As String)
                mBankAccountNumber = value
            End Set
        End Property
        Public Property ESICNumber() As String
            Get
                Return mESICNumber
            End Get
            Set(ByVal value As String)
                mESICNumber = value
            End Set
        End Property
        Public Property PFNumber() As String
            Get
                Return mPFNumber
            End Get
            Set(ByVal value As String)
                mPFNumber = value
            End Set
        End Property
        Public Property ISCECode() As String
            Get
                Return mISCECode
            End Get
            Set(ByVal value As String)
                mISCECode = value
            End Set
        End Property
        Public Property PFScheme() As String
            Get
                Return mPFScheme
            End Get
            Set(ByVal value As String)
                mPFScheme = value
            End Set
        End Property
    End Class
End Namespace
