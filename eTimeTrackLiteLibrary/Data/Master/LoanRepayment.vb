Namespace Data.Master
''' <summary>
''' One repayment against a loan, linked only through LoanId. The class does not check that the loan
''' exists or that repayments stay within its total.
''' </summary>
Public Class LoanRepayment
    Private mLoanRepaymentId As Integer
    Private mLoanId As Integer
    ''' <summary>
    ''' Month and year are separate integers with no range check, so 0 or 13 is stored as readily as
    ''' 1 to 12. Both read 0 until assigned.
    ''' </summary>
    Private mRepaymentMonth As Integer
    Private mRepaymentYear As Integer
    Private mTotalAmount As String
    Private mIsAutoDeduct As Boolean
    Private mRemarks As String
    Public Property LoanRepaymentId() As Integer
        Get
            Return mLoanRepaymentId
        End Get
        Set(ByVal value As Integer)
            mLoanRepaymentId = value
        End Set
    End Property

    Public Property LoanId() As Integer
        Get
            Return mLoanId
        End Get
        Set(ByVal value As Integer)
            mLoanId = value
        End Set
    End Property

    Public Property RepaymentMonth() As Integer
        Get
            Return mRepaymentMonth
        End Get
        Set(ByVal value As Integer)
            mRepaymentMonth = value
        End Set
    End Property

    Public Property RepaymentYear() As Integer
        Get
            Return mRepaymentYear
        End Get
        Set(ByVal value As Integer)
            mRepaymentYear = value
        End Set
    End Property

    ''' <summary>
    ''' A string amount, so callers parse it when adding up repayments.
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
    ''' False unless a caller sets it.
    ''' </summary>
    Public Property IsAutoDeduct() As Boolean
        Get
            Return mIsAutoDeduct
        End Get
        Set(ByVal value As Boolean)
            mIsAutoDeduct = value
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
