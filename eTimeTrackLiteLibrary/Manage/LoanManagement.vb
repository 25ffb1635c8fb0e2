#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
#End Region

Namespace Manage
''' <summary>
''' Holds shared methods that validate, store, delete and read loan rows in LoanDetails through the
''' connection helpers inherited from DatabaseConnection. Every database method calls setupDB inside
''' Try and UnloadDB in Finally. Methods report failure by setting objError.Message rather than
''' throwing, so callers must check that message after each call.
''' </summary>
Public Class LoanManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Validation runs before any connection is opened, and a non-empty message from ValidateLoan
    ''' ends the call at once. Numeric fields are converted with CDbl or CInt and joined into the
    ''' SQL text. LoanDate, LoanType and Remarks go in as positional ? placeholders. OleDb binds by
    ''' position rather than by name, so the three AddWithValue calls must stay in the same order as
    ''' the placeholders. A Nothing value is sent as an empty string.
    ''' </summary>
    Public Shared Sub AddLoan(ByRef objLoan As Data.Master.Loan, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateLoan(objLoan)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand("Insert into LoanDetails(EmployeeId,LoanDate,LoanType, LoanAmount,InterestRate, TotalAmount , Remarks,IsSalaryAdvance) values(" & objLoan.EmployeeId & ",?,?," & CDbl(objLoan.LoanAmount) & " ," & CDbl(objLoan.InterestRate) & " ," & CDbl(objLoan.TotalAmount) & ",?," & CInt(objLoan.IsSalaryAdvance) & ")")
            cmd.Parameters.AddWithValue("LoanDate", If(objLoan.LoanDate, ""))
            cmd.Parameters.AddWithValue("LoanType", If(objLoan.LoanType, ""))
            cmd.Parameters.AddWithValue("Remarks", If(objLoan.Remarks, ""))
            Call MyExecuteNonQuery(cmd)

            ' The highest LoanId is read back after the insert and stored on objLoan, which hands
            ' the new key to the caller through the ByRef argument. If no row is returned, LoanId
            ' keeps its previous value.
            cmd = New OleDbCommand("Select max(LoanId) From LoanDetails")
            Dim dr As OleDbDataReader = MyExecuteReader(cmd)
            If dr.Read() Then
                objLoan.LoanId = CInt(dr(0))
            End If
        Catch ex As Exception
            ' Any exception raised inside the Try, including a CDbl or CInt conversion failure
            ' while the command text is built, becomes the error message.
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same validation gate and the same placeholder order as AddLoan, with the order
    ''' LoanDate, LoanType, Remarks. The row to change is chosen by objLoan.LoanId.
    ''' </summary>
    Public Shared Sub UpdateLoan(ByRef objLoan As Data.Master.Loan, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateLoan(objLoan)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand("Update LoanDetails set EmployeeId=" & objLoan.EmployeeId & ",IsSalaryAdvance=" & CInt(objLoan.IsSalaryAdvance) & ", LoanDate=?,LoanType=?,LoanAmount=" & CDbl(objLoan.LoanAmount) & ",InterestRate=" & CDbl(objLoan.InterestRate) & ",TotalAmount=" & CDbl(objLoan.TotalAmount) & " , Remarks=? where LoanId =" & objLoan.LoanId)
            cmd.Parameters.AddWithValue("LoanDate", If(objLoan.LoanDate, ""))
            cmd.Parameters.AddWithValue("LoanType", If(objLoan.LoanType, ""))
            cmd.Parameters.AddWithValue("Remarks", If(objLoan.Remarks, ""))
            Call MyExecuteNonQuery(cmd)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Removes the loan row first and then its repayment rows in LoanRepayments, using two separate
    ''' statements. If the first statement throws, the second never runs.
    ''' </summary>
    Public Shared Sub DeleteLoan(ByRef LoanId As Integer, ByRef objError As Data.Common.ErrorObj)
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand("Delete from LoanDetails where LoanId=" & LoanId)
            Call MyExecuteNonQuery(cmd)
            cmd = New OleDbCommand("Delete from LoanRepayments where LoanId=" & LoanId)
            Call MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' FilterExpression and ObjCompanyIdList are pasted into the SQL text as they are. The caller
    ''' must therefore pass a comma-separated list of ids and a complete condition, for example
    ''' "1,2" and "EmployeeId=5". Only rows with RecordStatus=1 are returned, sorted by StringCode
    ''' and then NumericCode. If an error occurs, ObjDataview is left as it was passed in.
    ''' </summary>
    Public Shared Sub GetLoanListwithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand
            With cmd
                .CommandText = "select *  From ( " & vw_LoanDetails & " )  a where  CompanyId In(" & ObjCompanyIdList & ")and " & FilterExpression & " and RecordStatus=1 order by StringCode,NumericCode"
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
    ''' Fills the caller's object from the view row that matches ObjLoan.LoanId. Employee is built
    ''' as the code and the name joined by a colon, so code 12 gives "12:" followed by the name.
    ''' When no row matches, the object is left unchanged and no error is set. If a CStr or CDate
    ''' conversion fails partway through, the fields already assigned keep their new values.
    ''' </summary>
    Public Shared Sub GetLoanDetailsById(ByRef ObjLoan As Data.Master.Loan, ByRef objError As Data.Common.ErrorObj)
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand
            With cmd
                .CommandText = "select *  From ( " & vw_LoanDetails & " )  a where LoanId= " & ObjLoan.LoanId
            End With
            Dim dr As OleDbDataReader = MyExecuteReader(cmd)
            If dr.Read Then
                ObjLoan.EmployeeId = CStr(dr("EmployeeId"))
                ObjLoan.Employee = CStr(dr("EmployeeCode")) & ":" & CStr(dr("Employeename"))
                ObjLoan.LoanAmount = dr("LoanAmount")
                ObjLoan.LoanDate = CDate(dr("LoanDate"))
                ObjLoan.Remarks = dr("Remarks")
                ObjLoan.LoanType = dr("LoanType")
                ObjLoan.InterestRate = dr("InterestRate")
                ObjLoan.TotalAmount = dr("TotalAmount")
                ObjLoan.IsSalaryAdvance = dr("IsSalaryAdvance")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Appends to the caller's list without clearing it, adding each distinct non-empty loan type
    ''' in sorted order. On failure it stores ex.ToString(), which includes the stack trace, where
    ''' the other methods store only ex.Message.
    ''' </summary>
    Public Shared Sub GetLoanTypeList(ByVal LoanTypeList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Dim dr As OleDbDataReader
        Try
            Call setupDB()
            Dim cmd As New OleDbCommand("Select distinct LoanType from LoanDetails where LoanType <> '' order by LoanType ")
            dr = MyExecuteReader(cmd)
            Do While dr.Read()
                LoanTypeList.Add(CStr(dr("LoanType")))
            Loop
        Catch ex As Exception
            objError.Message = ex.ToString()
        Finally
             Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the message for the first check that fails, or "" when every check passes. The
    ''' checks run in this order: employee, then amount, then interest rate, then total. Each amount
    ''' is tested for emptiness before its numeric check, so "" and "abc" give different messages.
    ''' LoanDate and LoanType are not checked.
    ''' </summary>
    Public Shared Function ValidateLoan(ByVal objLoan As Data.Master.Loan) As String
        If objLoan.EmployeeId = 0 Then
            Return "Please Select Employee."
        End If
        If objLoan.LoanAmount = "" Then
            Return "Please enter Loan Amount ."
        End If
        If Not CommonFunctions.ValidateNumeric(objLoan.LoanAmount) Then
            Return "Loan Amount should be Numeric only."
        End If
        If objLoan.InterestRate = "" Then
            Return "Please enter Loan Interest Rate ."
        End If
        If Not CommonFunctions.ValidateNumeric(objLoan.InterestRate) Then
            Return "Loan Interest Rate should be Numeric only."
        End If
        If objLoan.TotalAmount = "" Then
            Return "Please enter Loan Total Amount ."
        End If
        If Not CommonFunctions.ValidateNumeric(objLoan.TotalAmount) Then
            Return "Loan Total Amount should be Numeric only."
        End If
        Return ""
    End Function
End Class
End Namespace
