Namespace Data.Master
''' <summary>
''' Records one loan against an employee. The class only stores the values it is given and performs
''' no calculation, so the loan, interest and total figures are not kept in step here.
''' </summary>
Public Class Loan
    Private mLoanId As Integer
    Private mEmployeeId As Integer
    ''' <summary>
    ''' Kept next to EmployeeId with no link between the two, so a change to the employee elsewhere
    ''' does not alter this string.
    ''' </summary>
    Private mEmployee As String
    Private mLoanDate As String
    Private mLoanType As String
    ''' <summary>
    ''' Amounts and rate are strings, so a caller must parse them before any arithmetic. For
    ''' example, setting LoanAmount to "1000" and InterestRate to "10" leaves TotalAmount exactly as
    ''' it was.
    ''' </summary>
    Private mLoanAmount As String
    Private mInterestRate As String
    Private mTotalAmount As String
    Private mIsSalaryAdvance As Boolean
    Private mRemarks As String
    Public Property LoanId() As Integer
        Get
            Return mLoanId
        End Get
        Set(ByVal value As Integer)
            mLoanId = value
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

    Public Property Employee() As String
        Get
            Return mEmployee
        End Get
        Set(ByVal value As String)
            mEmployee = value
        End Set
    End Property

    Public Property LoanDate() As String
        Get
            Return mLoanDate
        End Get
        Set(ByVal value As String)
            mLoanDate = value
        End Set
    End Property

    Public Property LoanType() As String
        Get
            Return mLoanType
        End Get
        Set(ByVal value As String)
            mLoanType = value
        End Set
    End Property

    Public Property LoanAmount() As String
        Get
            Return mLoanAmount
        End Get
        Set(ByVal value As String)
            mLoanAmount = value
        End Set
    End Property

    Public Property InterestRate() As String
        Get
            Return mInterestRate
        End Get
        Set(ByVal value As String)
            mInterestRate = value
        End Set
    End Property

    ''' <summary>
    ''' Whatever total the caller sets is returned unchanged; it is never recomputed from LoanAmount
    ''' and InterestRate.
    ''' </summary>
    Public Property TotalAmount() As String
        Get
            Return mTotalAmount
        End Get
        Set(ByVal value As String)
            mTotalAmount = value
        End Set
    End Property

    ''' <summary>
    ''' False until set.
    ''' </summary>
    Public Property IsSalaryAdvance() As Boolean
        Get
            Return mIsSalaryAdvance
        End Get
        Set(ByVal value As Boolean)
            mIsSalaryAdvance = value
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
