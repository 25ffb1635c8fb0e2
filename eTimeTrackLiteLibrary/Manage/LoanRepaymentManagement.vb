#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
#End Region
Namespace Manage
''' <summary>
''' Provides the same validate, write and read pattern as the loan methods, applied to
''' LoanRepayments rows, each of which is linked to a loan by LoanId. Errors come back in
''' objError.Message, and the connection is released in Finally.
''' </summary>
Public Class LoanRepaymentManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' Only TotalAmount is checked before the insert. RepaymentMonth, RepaymentYear and
    ''' IsAutoDeduct are converted with CInt while the SQL text is built, so a non-numeric month
    ''' throws inside the Try and comes back as the error message. Remarks is the single ?
    ''' parameter.
    ''' </summary>
    Public Shared Sub AddLoanRepayment(ByRef objLoanRepayment As Data.Master.LoanRepayment, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateLoanRepayment(objLoanRepayment)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand("Insert into LoanRepayments(LoanId,RepaymentMonth,RepaymentYear,TotalAmount,IsAutoDeduct,Remarks) values(" & objLoanRepayment.LoanId & "," & CInt(objLoanRepayment.RepaymentMonth) & "," & CInt(objLoanRepayment.RepaymentYear) & "," & CDbl(objLoanRepayment.TotalAmount) & "," & CInt(objLoanRepayment.IsAutoDeduct) & ",?)")
            cmd.Parameters.AddWithValue("Remarks", If(objLoanRepayment.Remarks, ""))
            Call MyExecuteNonQuery(cmd)

            ' The highest LoanRepaymentId is read back into the object so the caller learns the
            ' new key through the ByRef argument.
            cmd = New OleDbCommand("Select max(LoanRepaymentId) From LoanRepayments")
            Dim dr As OleDbDataReader = MyExecuteReader(cmd)
            If dr.Read() Then
                objLoanRepayment.LoanRepaymentId = CInt(dr(0))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()

        End Try
    End Sub
    Public Shared Sub UpdateLoanRepayment(ByRef objLoanRepayment As Data.Master.LoanRepayment, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateLoanRepayment(objLoanRepayment)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            Call setupDB()
            ' LoanId is written as well, so changing it moves the repayment to another loan. The
            ' row is chosen by LoanRepaymentId.
            Dim cmd As New OleDbCommand("Update LoanRepayments set LoanId=  " & objLoanRepayment.LoanId & ",RepaymentMonth=" & CInt(objLoanRepayment.RepaymentMonth) & ",RepaymentYear=" & CInt(objLoanRepayment.RepaymentYear) & ",TotalAmount=" & CDbl(objLoanRepayment.TotalAmount) & ",IsAutoDeduct=" & CInt(objLoanRepayment.IsAutoDeduct) & ",Remarks=? where LoanRepaymentId=" & objLoanRepayment.LoanRepaymentId)
            cmd.Parameters.AddWithValue("Remarks", If(objLoanRepayment.Remarks, ""))
            Call MyExecuteNonQuery(cmd)

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            Call UnloadDB()

        End Try
    End Sub
    ''' <summary>
    ''' Deletes one repayment row and leaves its parent loan untouched.
    ''' </summary>
    Public Shared Sub DeleteLoanRepayment(ByRef LoanRepaymentId As Integer, ByRef objError As Data.Common.ErrorObj)
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand("Delete from LoanRepayments where LoanRepaymentId=" & LoanRepaymentId)
            Call MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Reads raw table rows for a single loan, with no ordering and no RecordStatus filter. On
    ''' error, ObjDataview keeps the value it had.
    ''' </summary>
    Public Shared Sub GetLoanRepaymentsByLoanId(ByVal LoanId As Integer, ByRef ObjDataview As DataView, ByRef objError As Data.Common.ErrorObj)
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand
            With cmd
                .CommandText = "select * from LoanRepayments where LoanId=" & LoanId
            End With
            Dim ObjDataset As New DataSet
            MyFill(cmd, ObjDataset)
            ObjDataview = ObjDataset.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Copies fields from the row whose LoanRepaymentId matches the object's. When no row matches,
    ''' the object is left unchanged and no error is reported.
    ''' </summary>
    Public Shared Sub GetLoanRepaymentDetailsById(ByRef ObjLoanRepayment As Data.Master.LoanRepayment, ByRef objError As Data.Common.ErrorObj)
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand
            With cmd
                .CommandText = "select * from LoanRepayments where LoanRepaymentId= " & ObjLoanRepayment.LoanRepaymentId
            End With
            Dim dr As OleDbDataReader = MyExecuteReader(cmd)
            If dr.Read Then
                ObjLoanRepayment.LoanId = CStr(dr("LoanId"))
                ObjLoanRepayment.Remarks = dr("Remarks")
                ObjLoanRepayment.TotalAmount = CDbl(dr("TotalAmount"))
                ObjLoanRepayment.RepaymentMonth = dr("RepaymentMonth")
                ObjLoanRepayment.RepaymentYear = dr("RepaymentYear")
                ObjLoanRepayment.IsAutoDeduct = dr("IsAutoDeduct")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Checks TotalAmount only. An empty value gives the "enter" message, and a value that
    ''' CommonFunctions.ValidateNumeric rejects gives the "Numeric only" message. An empty result
    ''' means the repayment passed.
    ''' </summary>
    Public Shared Function ValidateLoanRepayment(ByVal objLoanRepayment As Data.Master.LoanRepayment) As String
        If objLoanRepayment.TotalAmount = "" Then
            Return "Please enter LoanRepayment Amount."
        End If
        If Not CommonFunctions.ValidateNumeric(objLoanRepayment.TotalAmount) Then
            Return "LoanRepayment Amount should be Numeric only."
        End If
        Return ""
    End Function
    ''' <summary>
    ''' FilterExpression forms the entire WHERE clause. It must not be empty, because the SQL text
    ''' would then end in "where" and fail. Unlike the loan list, no company or RecordStatus
    ''' restriction is added here.
    ''' </summary>
    Public Shared Sub GetLoanRepaymentsWithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand
            With cmd
                .CommandText = "select *  From ( " & vw_LoanRepayment & " )  a where " & FilterExpression
            End With
            Dim ObjDataset As New DataSet
            MyFill(cmd, ObjDataset)
            ObjDataview = ObjDataset.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
End Class
End Namespace
