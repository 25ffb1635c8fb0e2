' Holds one deduction line, with ids that can tie it to a salary structure and to a pay slip, plus
' a type, an amount, remarks and a taxable flag. All of them are plain get/set properties.
Namespace Data.Master
Public Class DeductableDetails
    ''' <summary>
    ''' Two id pairs follow, one on the structure side and one on the pay-slip side. All four start
    ''' at 0, and the class does not require either pair to be set.
    ''' </summary>
    Private mSalaryStructureDeductionId As Integer
    Private mSalaryStructureId As Integer
    Private mPaySlipDeductionId As Integer
    Private mPaySlipRecordId As Integer
    Private mDeductionType As String
    ''' <summary>
    ''' The amount is text, not a number, so no arithmetic, rounding or range check happens here.
    ''' </summary>
    Private mAmount As String
    Private mRemarks As String
    ''' <summary>
    ''' The taxable flag is also a String rather than a Boolean, and it reads Nothing until set.
    ''' </summary>
    Private mIsTaxable As String

    Public Property SalaryStructureDeductionId() As Integer
        Get
            Return mSalaryStructureDeductionId
        End Get
        Set(ByVal value As Integer)
            mSalaryStructureDeductionId = value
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

    Public Property PaySlipDeductionId() As Integer
        Get
            Return mPaySlipDeductionId
        End Get
        Set(ByVal value As Integer)
            mPaySlipDeductionId = value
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

    Public Property DeductionType() As String
        Get
            Return mDeductionType
        End Get
        Set(ByVal value As String)
            mDeductionType = value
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

    Public Property Amount() As String
        Get
            Return mAmount
        End Get
        Set(ByVal value As String)
            mAmount = value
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
