Namespace Data.Master
''' <summary>
''' Plain holder for one payroll formula's name and value text. Both are stored as given, with no
''' parsing or checks, and stay Nothing until set.
''' </summary>
Public Class PayrollFormula
    Private mFormulaName As String
    Private mFormulaValue As String
    Public Property FormulaName() As String
        Get
            Return mFormulaName
        End Get
        Set(ByVal value As String)
            mFormulaName = value
        End Set
    End Property

    Public Property FormulaValue() As String
        Get
            Return mFormulaValue
        End Get
        Set(ByVal value As String)
            mFormulaValue = value
        End Set
    End Property

End Class
End Namespace
