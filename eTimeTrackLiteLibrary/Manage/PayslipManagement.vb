Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
Namespace Manage
''' <summary>
''' Stores, reads and lists payslip header records and the earning and deduction lines attached to
''' them, using an OLE DB database. Each public routine opens the connection with setupDB, runs its
''' commands through the inherited MyExecuteNonQuery, MyExecuteReader or MyFill helpers, and calls
''' UnloadDB(False) in a Finally block, so the connection is released on success and on failure.
''' Exceptions raised during the database work are caught, and their message is written into the
''' caller's ErrorObj; an empty message means the call succeeded. The add and update routines run a
''' validator first and return before opening the connection if it reports a problem. Earning and
''' deduction rows point at a payslip through PaySlipRecordId, so a payslip has to be added, and its
''' id read back, before lines can be attached to it.
''' </summary>
Public Class PayslipManagement
    Inherits DatabaseConnection
#Region "PayRoll Manage"
#Region "PayRoll Manage"
    ''' <summary>
    ''' ValidatePayslip runs before setupDB, so an invalid payslip never opens a connection. It may
    ''' also set blank HRA, DA and Conveyance to 0.
    ''' </summary>
    Public Shared Sub AddPayslip(ByRef objPayslip As Master.PaySlip, ByRef objError As Common.ErrorObj)
        objError.Message = ValidatePayslip(objPayslip)
        If objError.Message <> "" Then
            Exit Sub

        End If
        Try
            setupDB()
            ' Numeric fields are passed through CDbl and concatenated into the SQL text, while
            ' PaySlipDate and OTHours go through the two ? placeholders. OLE DB matches ? by
            ' position, not by name, so the AddWithValue calls below must stay in placeholder
            ' order: the date first, then the OT hours. CInt(True) is -1 in Visual Basic, so
            ' IsFreezed is stored as -1 or 0.
            Dim cmd As OleDbCommand = New OleDbCommand("Insert into PayslipRecords(EmployeeId,IsFreezed, PaySlipDate, Basic, HRA, DA, Conveyance, TDS,  PF, ESIC, PT,OTHours,OTPerHour,TotalOT,AbsentDays,LWOPDays,LOPPerDay,TotalLOP,PFEmployerContribution,ESICEmployerContribution) values(" & objPayslip.EmployeeId & "," & CInt(objPayslip.IsFreezed) & ",?," & CDbl(objPayslip.Basic) & "," & CDbl(objPayslip.HRA) & "," & CDbl(objPayslip.DA) & "," & CDbl(objPayslip.Conveyance) & "," & CDbl(objPayslip.TDS) & "," & CDbl(objPayslip.PF) & "," & CDbl(objPayslip.ESIC) & "," & CDbl(objPayslip.PT) & " , ?," & CDbl(objPayslip.OTPerHour) & "," & CDbl(objPayslip.TotalOT) & "," & CDbl(objPayslip.AbsentDays) & "," & CDbl(objPayslip.LWOPDays) & "," & CDbl(objPayslip.LOPPerDay) & "," & CDbl(objPayslip.TotalLOP) & "," & CDbl(objPayslip.PFEmployerContribution) & "," & CDbl(objPayslip.ESICEmployerContribution) & ")")
            ' If(x, "") supplies an empty string when the property is Nothing, so each placeholder
            ' always receives a value.
            cmd.Parameters.AddWithValue("@PaySlipDate", If(objPayslip.PaySlipDate, ""))
            cmd.Parameters.AddWithValue("@OTHours", If(objPayslip.OTHours, ""))
            MyExecuteNonQuery(cmd)
            ' The new record's id is read back as the largest PaySlipRecordId in the table, which
            ' relies on ids increasing with each insert. Writing it onto objPayslip lets the
            ' caller attach earnings and deductions next.
            Dim objOLEDB As New OleDbCommand("Select max(PaySlipRecordId) From PayslipRecords")
            Dim dr As OleDbDataReader = MyExecuteReader(objOLEDB)

            ' If the query returns no row, PaySlipRecordId keeps whatever value it had before the
            ' call.
            If dr.Read() Then
                objPayslip.PaySlipRecordId = dr(0)
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Overwrites every column of the row whose PaySlipRecordId matches, including EmployeeId and
    ''' IsFreezed. The caller therefore has to pass a fully loaded payslip; any field left unset
    ''' replaces the stored value.
    ''' </summary>
    Public Shared Sub UpdatePayslip(ByRef objPayslip As Master.PaySlip, ByRef objError As Common.ErrorObj)
        objError.Message = ValidatePayslip(objPayslip)
        If objError.Message <> "" Then
            Exit Sub

        End If
        Try
            setupDB()
            Dim cmd As OleDbCommand = New OleDbCommand("Update PayslipRecords Set EmployeeId=" & objPayslip.EmployeeId & ",IsFreezed=" & CInt(objPayslip.IsFreezed) & ",PaySlipDate=?, Basic=" & CDbl(objPayslip.Basic) & ", HRA=" & CDbl(objPayslip.HRA) & ", DA=" & CDbl(objPayslip.DA) & ", Conveyance=" & CDbl(objPayslip.Conveyance) & ", TDS=" & CDbl(objPayslip.TDS) & ", PF=" & CDbl(objPayslip.PF) & ", ESIC=" & CDbl(objPayslip.ESIC) & ",PT=" & CDbl(objPayslip.PT) & ", OTHours= ?, OTPerHour= " & CDbl(objPayslip.OTPerHour) & " , TotalOT= " & CDbl(objPayslip.TotalOT) & ", AbsentDays=" & CDbl(objPayslip.AbsentDays) & " , LWOPDays=" & CDbl(objPayslip.LWOPDays) & " , LOPPerDay=" & CDbl(objPayslip.LOPPerDay) & " , TotalLOP=" & CDbl(objPayslip.TotalLOP) & " , PFEmployerContribution=" & CDbl(objPayslip.PFEmployerContribution) & " , ESICEmployerContribution=" & CDbl(objPayslip.ESICEmployerContribution) & "  where PaySlipRecordId=  " & objPayslip.PaySlipRecordId)
            ' The parameter order must match the ? order in the SET list: PaySlipDate comes before
            ' OTHours.
            cmd.Parameters.AddWithValue("@PaySlipDate", If(objPayslip.PaySlipDate, ""))
            cmd.Parameters.AddWithValue("@OTHours", If(objPayslip.OTHours, ""))
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the header row first, then its earning rows, then its deduction rows, as three
    ''' separate statements. An exception in one statement skips the statements after it, and
    ''' deletes that already ran are not undone here.
    ''' </summary>
    Public Shared Sub DeletePayslip(ByRef PaySlipRecordId As Integer, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim cmd As OleDbCommand = New OleDbCommand("delete  From PayslipRecords where PaySlipRecordId= " & PaySlipRecordId & "")
            MyExecuteNonQuery(cmd)
            cmd = New OleDbCommand("delete  From PayslipEarnings where PaySlipRecordId= " & PaySlipRecordId & "")
            MyExecuteNonQuery(cmd)
            cmd = New OleDbCommand("delete  From PayslipDeductions where PaySlipRecordId= " & PaySlipRecordId & "")
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' The caller sets PaySlipRecordId beforehand, and the matching row from the vw_Payslip query
    ''' text, used as subquery a, fills the other fields. If no row matches, the object is left
    ''' unchanged and no error is set.
    ''' </summary>
    Public Shared Sub GetPayslipDetailsById(ByRef ObjPayslip As Master.PaySlip, ByRef objError As Common.ErrorObj)

        Try
            setupDB()
            Dim objOLEDB As New OleDbCommand
            objOLEDB.CommandText = "select * from ( " & vw_Payslip & " )  a where PayslipRecordId= " & ObjPayslip.PaySlipRecordId
            Dim dr As OleDbDataReader = MyExecuteReader(objOLEDB)

            If dr.Read() Then
                ' Employee is a display string of code and name joined by a colon; code E01 with
                ' name N gives "E01:N".
                ObjPayslip.Employee = CStr(dr("EmployeeCode")) & ":" & CStr(dr("EmployeeName"))
                ObjPayslip.EmployeeId = dr("EmployeeId")
                ObjPayslip.Basic = CDbl(dr("Basic"))
                ObjPayslip.HRA = CDbl(dr("HRA"))
                ObjPayslip.DA = CDbl(dr("DA"))
                ObjPayslip.Conveyance = CDbl(dr("Conveyance"))
                ' CDate and CDbl throw on a DBNull column. The catch then records the message, and
                ' the fields assigned before that point keep their new values.
                ObjPayslip.PaySlipDate = CDate(dr("PaySlipDate"))
                ObjPayslip.ESIC = CDbl(dr("ESIC"))
                ObjPayslip.TDS = CDbl(dr("TDS"))
                ObjPayslip.PF = CDbl(dr("PF"))
                ObjPayslip.PT = CDbl(dr("PT"))
                ' OTHours is copied without conversion, unlike the surrounding numeric fields.
                ObjPayslip.OTHours = dr("OTHours")
                ObjPayslip.OTPerHour = CDbl(dr("OTPerHour"))
                ObjPayslip.TotalOT = CDbl(dr("TotalOT"))
                ObjPayslip.LWOPDays = CDbl(dr("LWOPDays"))
                ObjPayslip.AbsentDays = CDbl(dr("AbsentDays"))
                ObjPayslip.LOPPerDay = CDbl(dr("LOPPerDay"))
                ObjPayslip.TotalLOP = CDbl(dr("TotalLOP"))
                ObjPayslip.IsFreezed = CBool(dr("IsFreezed"))
                ObjPayslip.PFEmployerContribution = CDbl(dr("PFEmployerContribution"))
                ObjPayslip.ESICEmployerContribution = CDbl(dr("ESICEmployerContribution"))

            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' ObjCompanyIdList is a comma-separated id list placed inside IN(...), and FilterExpression is
    ''' raw SQL condition text joined with "and". For example, "1,3" with "EmployeeId=5" selects
    ''' rows where CompanyId In(1,3) and EmployeeId=5. Only rows with RecordStatus=1 are returned,
    ''' sorted by StringCode and then NumericCode.
    ''' </summary>
    Public Shared Sub GetPayslipListwithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As Common.ErrorObj)

        Try
            Dim ds As DataSet
            Dim objOLEDB As OleDbCommand
            ' The inner Try records the error, and the outer Finally still releases the
            ' connection. If the fill fails, ObjDataview keeps the value the caller passed in.
            Try
                setupDB()
                objOLEDB = New OleDbCommand
                objOLEDB.CommandText = "select * from  ( " & vw_Payslip & " )  a where CompanyId In(" & ObjCompanyIdList & ")and " & FilterExpression & " and RecordStatus=1  order by StringCode,NumericCode"
                ds = New DataSet
                MyFill(objOLEDB, ds)
                ObjDataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure's message is returned. An empty string
    ''' means the payslip passed. Employee, Basic and AbsentDays are required; HRA, DA and
    ''' Conveyance are optional.
    ''' </summary>
    Public Shared Function ValidatePayslip(ByVal objPayslip As Master.PaySlip) As String
        ' An EmployeeId of 0 is treated as no employee selected.
        If objPayslip.EmployeeId = 0 Then
            Return ("Please Select Employee.")
        End If
        If objPayslip.Basic = "" Then
            Return ("Please enter employee basic salary.")
        End If
        If CommonFunctions.ValidateNumeric(objPayslip.Basic) = False Then
            Return ("Basic salary should be Numeric only.")
        End If

        If objPayslip.AbsentDays = "" Then
            Return ("Please enter Absent Days.")
        End If
        If CommonFunctions.ValidateNumeric(objPayslip.AbsentDays) = False Then
            Return ("AbsentDays  should be Numeric only.")
        End If
        ' And evaluates both sides, and the message appears only when the value is non-blank and
        ' non-numeric. "12a" is rejected, while "" falls through and is defaulted to 0 below.
        If CommonFunctions.ValidateNumeric(objPayslip.HRA) = False And objPayslip.HRA <> "" Then
            Return ("HRA should be Numeric only.")
        End If
        ' A blank value is replaced with 0 because the insert and update builders call CDbl on
        ' this field, and CDbl("") throws.
        If objPayslip.HRA = "" Then
            objPayslip.HRA = 0
        End If
        If CommonFunctions.ValidateNumeric(objPayslip.DA) = False And objPayslip.DA <> "" Then
            Return ("DA should be Numeric only.")
        End If
        If objPayslip.DA = "" Then
            objPayslip.DA = 0
        End If
        If CommonFunctions.ValidateNumeric(objPayslip.Conveyance) = False And objPayslip.Conveyance <> "" Then
            Return ("Conveyance should be Numeric only.")
        End If
        If objPayslip.Conveyance = "" Then
            objPayslip.Conveyance = 0
        End If



        Return ("")
    End Function
#End Region

#Region "PayRoll Manage"


#Region "PaySlip Deductions"
    ''' <summary>
    ''' Appends one deduction line. PaySlipRecordId must already hold the id of the payslip it
    ''' belongs to, for example the id that AddPayslip read back.
    ''' </summary>
    Public Shared Sub AddPaySlipDeductable(ByRef objDeductableDetails As Master.DeductableDetails, ByRef objError As Common.ErrorObj)
        objError.Message = ValidatePaySlipDeductionDetails(objDeductableDetails)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            ' DeductionType and Remarks go through the ? placeholders in that order, matching the
            ' AddWithValue calls. IsTaxable is stored as -1 or 0 through CInt.
            Dim cmd As OleDbCommand = New OleDbCommand("Insert into PaySlipDeductions( PaySlipRecordId, DeductionType, Amount, Remarks,IsTaxable ) values(" & objDeductableDetails.PaySlipRecordId & ",?," & CDbl(objDeductableDetails.Amount) & ",?," & CInt(objDeductableDetails.IsTaxable) & ")")
            cmd.Parameters.AddWithValue("@DeductionType", If(objDeductableDetails.DeductionType, ""))
            cmd.Parameters.AddWithValue("@Remarks", If(objDeductableDetails.Remarks, ""))
            MyExecuteNonQuery(cmd)

            ' As with payslips, the new line's id is taken as the table's largest
            ' PaySlipDeductionId and stored on the object for later updates or deletes.
            Dim objOLEDB As New OleDbCommand("Select max(PaySlipDeductionId) From PaySlipDeductions")
            Dim dr As OleDbDataReader = MyExecuteReader(objOLEDB)

            If dr.Read() Then
                objDeductableDetails.PaySlipDeductionId = dr(0)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites every column, including PaySlipRecordId, of the deduction selected by
    ''' PaySlipDeductionId, so the passed object can also move the line to another payslip.
    ''' </summary>
    Public Shared Sub UpdatePaySlipDeductable(ByRef objDeductableDetails As Master.DeductableDetails, ByRef objError As Common.ErrorObj)
        objError.Message = ValidatePaySlipDeductionDetails(objDeductableDetails)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            Dim cmd As OleDbCommand = New OleDbCommand("Update PaySlipDeductions Set PaySlipRecordId=" & objDeductableDetails.PaySlipRecordId & ",DeductionType=?, Amount=" & CDbl(objDeductableDetails.Amount) & ",Remarks=? ,IsTaxable=" & CInt(objDeductableDetails.IsTaxable) & " where PaySlipDeductionId=  " & objDeductableDetails.PaySlipDeductionId)
            cmd.Parameters.AddWithValue("@DeductionType", If(objDeductableDetails.DeductionType, ""))
            cmd.Parameters.AddWithValue("@Remarks", If(objDeductableDetails.Remarks, ""))
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes only the single deduction line; the parent payslip is not touched.
    ''' </summary>
    Public Shared Sub DeletePaySlipDeductable(ByRef PaySlipDeductionId As Integer, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim cmd As OleDbCommand = New OleDbCommand("delete  From PaySlipDeductions where PaySlipDeductionId= " & PaySlipDeductionId & "")
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the line whose PaySlipDeductionId is already set on the object. If no row matches, the
    ''' object is left unchanged and no error is set.
    ''' </summary>
    Public Shared Sub GetPayslipDeductableDetailsById(ByRef objDeductableDetails As Master.DeductableDetails, ByRef objError As Common.ErrorObj)

        Try
            setupDB()
            Dim objOLEDB As New OleDbCommand
            objOLEDB.CommandText = "select * from PaySlipDeductions where PaySlipDeductionId= " & objDeductableDetails.PaySlipDeductionId
            Dim dr As OleDbDataReader = MyExecuteReader(objOLEDB)

            If dr.Read() Then
                objDeductableDetails.PaySlipRecordId = dr("PaySlipRecordId")
                objDeductableDetails.DeductionType = dr("DeductionType")
                objDeductableDetails.Amount = CDbl(dr("Amount"))
                objDeductableDetails.Remarks = dr("Remarks")
                ' IsTaxable is assigned straight from the reader without a CBool conversion.
                objDeductableDetails.IsTaxable = dr("IsTaxable")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

#End Region
#Region "PaySlip Earnings"
    ''' <summary>
    ''' Adds an earning line the same way AddPaySlipDeductable adds a deduction. The earning type
    ''' and remarks are bound by position, and the new id is read back with max().
    ''' </summary>
    Public Shared Sub AddPaySlipEarning(ByRef objEarningsDetails As Master.EarningDetails, ByRef objError As Common.ErrorObj)
        objError.Message = ValidatePaySlipEarningDetails(objEarningsDetails)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            ' Placeholder order is EarningType, then Remarks. IsTaxable goes into the text as -1
            ' or 0.
            Dim cmd As OleDbCommand = New OleDbCommand("Insert into PaySlipEarnings( PaySlipRecordId, EarningType, Amount,Remarks,IsTaxable ) values(" & objEarningsDetails.PaySlipRecordId & ",?," & CDbl(objEarningsDetails.Amount) & ",?," & CInt(objEarningsDetails.IsTaxable) & ")")
            cmd.Parameters.AddWithValue("@EarningType", If(objEarningsDetails.EarningType, ""))
            cmd.Parameters.AddWithValue("@Remarks", If(objEarningsDetails.Remarks, ""))
            MyExecuteNonQuery(cmd)

            Dim objOLEDB As New OleDbCommand("Select max(PaySlipEarningId) From PaySlipEarnings")
            Dim dr As OleDbDataReader = MyExecuteReader(objOLEDB)

            If dr.Read() Then
                objEarningsDetails.PaySlipEarningId = dr(0)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces every column of the earning selected by PaySlipEarningId, including its
    ''' PaySlipRecordId.
    ''' </summary>
    Public Shared Sub UpdatePaySlipEarnings(ByRef objEarningsDetails As Master.EarningDetails, ByRef objError As Common.ErrorObj)
        objError.Message = ValidatePaySlipEarningDetails(objEarningsDetails)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            Dim cmd As OleDbCommand = New OleDbCommand("Update PaySlipEarnings Set PaySlipRecordId=" & objEarningsDetails.PaySlipRecordId & ",EarningType=?, Amount=" & CDbl(objEarningsDetails.Amount) & ",Remarks=? ,IsTaxable=" & CInt(objEarningsDetails.IsTaxable) & " where PaySlipEarningId=  " & objEarningsDetails.PaySlipEarningId)
            cmd.Parameters.AddWithValue("@EarningType", If(objEarningsDetails.EarningType, ""))
            cmd.Parameters.AddWithValue("@Remarks", If(objEarningsDetails.Remarks, ""))
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Removes one earning line by its id and leaves the payslip and its other lines in place.
    ''' </summary>
    Public Shared Sub DeletePaySlipEarning(ByRef PaySlipEarningId As Integer, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim cmd As OleDbCommand = New OleDbCommand("delete  From PaySlipEarnings where PaySlipEarningId= " & PaySlipEarningId & "")
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the object from the row whose PaySlipEarningId it already carries. A missing row
    ''' leaves the object as it was.
    ''' </summary>
    Public Shared Sub GetPaySlipEarningDetailsById(ByRef objEarningDetails As Master.EarningDetails, ByRef objError As Common.ErrorObj)

        Try
            setupDB()
            Dim objOLEDB As New OleDbCommand
            objOLEDB.CommandText = "select * from PaySlipEarnings where PaySlipEarningId= " & objEarningDetails.PaySlipEarningId
            Dim dr As OleDbDataReader = MyExecuteReader(objOLEDB)

            If dr.Read() Then
                objEarningDetails.PaySlipRecordId = dr("PaySlipRecordId")
                objEarningDetails.PaySlipEarningId = dr("PaySlipEarningId")
                objEarningDetails.EarningType = dr("EarningType")
                objEarningDetails.Amount = CDbl(dr("Amount"))
                objEarningDetails.Remarks = dr("Remarks")
                ' IsTaxable is converted with CBool here, so a stored -1 or 0 becomes True or
                ' False.
                objEarningDetails.IsTaxable = CBool(dr("IsTaxable"))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Requires a non-blank earning type and a non-blank numeric amount, checked in that order. The
    ''' first failing check's message is returned, and an empty string means valid.
    ''' </summary>
    Private Shared Function ValidatePaySlipEarningDetails(ByRef objEarningDetails As Master.EarningDetails) As String
        If objEarningDetails.EarningType = "" Then
            Return ("Please enter Earning Type.")
        End If
        If objEarningDetails.Amount = "" Then
            Return ("Please enter Earning Amount.")
        End If
        If CommonFunctions.ValidateNumeric(objEarningDetails.Amount) = False Then
            Return ("Earning Amount should be Numeric only.")
        End If
        Return ("")
    End Function
    ''' <summary>
    ''' Applies the same three checks as the earning validator, with messages that refer to
    ''' deductions.
    ''' </summary>
    Private Shared Function ValidatePaySlipDeductionDetails(ByRef objDeductableDetails As Master.DeductableDetails) As String
        If objDeductableDetails.DeductionType = "" Then
            Return ("Please enter Deductable Type.")
        End If
        If objDeductableDetails.Amount = "" Then
            Return ("Please enter Deductable Amount.")
        End If
        If CommonFunctions.ValidateNumeric(objDeductableDetails.Amount) = False Then
            Return ("Deductable Amount should be Numeric only.")
        End If
        Return ("")
    End Function

    ''' <summary>
    ''' Returns every earning row of one payslip as the DefaultView of the filled table, in no set
    ''' order. A payslip with no earnings gives an empty view.
    ''' </summary>
    Public Shared Sub GetPaySlipEarningListByPaySlipId(ByRef ObjDataview As DataView, ByVal PaySlipRecordId As Integer, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim objOLEDB As New OleDbCommand
            objOLEDB.CommandText = "select * from  PaySlipEarnings where PaySlipRecordId=" & PaySlipRecordId
            Dim ds As DataSet = New DataSet
            MyFill(objOLEDB, ds)
            ObjDataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the deduction rows of one payslip in the same way. An id with no deductions yields
    ''' an empty view rather than an error.
    ''' </summary>
    Public Shared Sub GetPaySlipDeductableListByPaySlipId(ByRef ObjDataview As DataView, ByVal PaySlipRecordId As Integer, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim objOLEDB As New OleDbCommand
            objOLEDB.CommandText = "select * from  PaySlipDeductions where PaySlipRecordId=" & PaySlipRecordId
            Dim ds As DataSet = New DataSet
            MyFill(objOLEDB, ds)
            ObjDataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Sets the freeze flag on several payslips in one statement. PaySlipRecordIdList is a
    ''' comma-separated id list; True with "4,7" runs IsFreezed=-1 where PaySlipRecordId in (4,7).
    ''' </summary>
    Public Shared Sub UpdatePayslipStatus(ByVal IsFreezed As Boolean, ByVal PaySlipRecordIdList As String, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim cmd As OleDbCommand = New OleDbCommand("Update PayslipRecords set IsFreezed=" & CInt(IsFreezed) & "  where PaySlipRecordId in (" & PaySlipRecordIdList & ")")
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub


#End Region

#End Region
End Class
End Namespace
