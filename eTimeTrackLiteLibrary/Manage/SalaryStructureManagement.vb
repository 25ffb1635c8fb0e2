Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Imports System.Data.OleDb
Namespace Manage
    ''' <summary>
    ''' Stores and reads employee salary structures, plus the earning and deduction lines attached
    ''' to them, through OLE DB commands on the SalaryStructures, SalaryStructureEarnings and
    ''' SalaryStructureDeductions tables. Each method that touches the database calls setupDB at the
    ''' start of its Try and UnloadDB(False) in its Finally block. Failures are reported by writing
    ''' a message into the ErrorObj it receives or by returning a message string, not by throwing.
    ''' Add and update methods first run the matching Validate function, which can replace empty or
    ''' non-applicable amounts with 0, and only then build SQL, so validation must come before any
    ''' CDbl conversion. Inserts learn their new key by reading the table's maximum id afterwards,
    ''' and the import function chooses between adding a whole structure and updating single columns
    ''' of an existing one.
    ''' </summary>
    Public Class SalaryStructureManagement : Inherits DatabaseConnection
        ''' <summary>
        ''' Takes the object ByRef so the caller sees SalaryStructureId filled in after the insert;
        ''' ErrorObj carries either a validation message or the database exception text.
        ''' </summary>
        Public Shared Sub AddSalaryStructure(ByRef objSalaryStructure As SalaryStructure, ByRef objError As ErrorObj)
            ' Validation runs before setupDB, so a rejected structure never reaches the database
            ' here; it also writes 0 into empty optional amounts and non-applicable values, which
            ' the CDbl calls below rely on.
            objError.Message = ValidateSalaryStructure(objSalaryStructure)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                ' Numbers and flags are concatenated into the text while EffectiveDate and the two
                ' employer contributions use ? placeholders; CInt on a Boolean yields -1 for True
                ' and 0 for False, so an applicable flag is stored as -1. LOPPerHour is written
                ' into the LOP column.
                Dim cmd As New OleDbCommand("Insert into SalaryStructures(EmployeeId, EffectiveDate, Basic, HRA, DA, Conveyance , TDSApplicable, TDS , ESICApplicable,ESIC,ESICEmployerContribution,PFApplicable, PF,  PFEmployerContribution , PTApplicable, PT, OTApplicable, OTPerHour  , LOPApplicable , LOP,IsLOPFixed,IsPFFloating,IsESICFloating,IsPTFloating) values(" & objSalaryStructure.EmployeeId & ",?," & CDbl(objSalaryStructure.Basic) & "," & CDbl(objSalaryStructure.HRA) & "," & CDbl(objSalaryStructure.DA) & "," & CDbl(objSalaryStructure.Conveyance) & "," & CInt(objSalaryStructure.TDSApplicable) & "," & CDbl(objSalaryStructure.TDS) & "," & CInt(objSalaryStructure.ESICApplicable) & "," & CDbl(objSalaryStructure.ESIC) & ",?," & CInt(objSalaryStructure.PFApplicable) & "," & CDbl(objSalaryStructure.PF) & ",?," & CInt(objSalaryStructure.PTApplicable) & "," & CDbl(objSalaryStructure.PT) & "," & CInt(objSalaryStructure.OTApplicable) & "," & CDbl(objSalaryStructure.OTPerHour) & "," & CInt(objSalaryStructure.LOPApplicable) & "," & CDbl(objSalaryStructure.LOPPerHour) & "," & CInt(objSalaryStructure.IsLOPFixed) & "," & CInt(objSalaryStructure.IsPFFloating) & "," & CInt(objSalaryStructure.IsESICFloating) & "," & CInt(objSalaryStructure.IsPTFloating) & ")")
                ' OLE DB binds ? placeholders by position, not by name, so these three parameters
                ' must be added in the order the ? marks appear in the statement: EffectiveDate,
                ' ESICEmployerContribution, PFEmployerContribution.
                cmd.Parameters.AddWithValue("@EffectiveDate", objSalaryStructure.EffectiveDate)
                ' If() with two arguments substitutes an empty string when the contribution is
                ' Nothing, so a value is still supplied for its placeholder.
                cmd.Parameters.AddWithValue("@ESICEmployerContribution", If(objSalaryStructure.ESICEmployerContribution, ""))
                cmd.Parameters.AddWithValue("@PFEmployerContribution", If(objSalaryStructure.PFEmployerContribution, ""))
                MyExecuteNonQuery(cmd)

                ' Reads the highest SalaryStructureId after the insert and treats it as the key of
                ' the row just written; if the read returns no row, the object's id is left
                ' unchanged.
                Dim cmdScopeId As New OleDbCommand("Select max(SalaryStructureId) From SalaryStructures")
                Dim drScopeId As OleDbDataReader
                drScopeId = MyExecuteReader(cmdScopeId)
                If drScopeId.Read Then
                    objSalaryStructure.SalaryStructureId = drScopeId(0)
                End If
            Catch ex As Exception
                ' Only the message text is kept and the exception does not reach the caller, so
                ' callers must test objError.Message against an empty string.
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Same validation and parameter scheme as AddSalaryStructure, but the row is chosen by the
        ''' object's SalaryStructureId, which must already identify a stored row; an id that matches
        ''' nothing updates zero rows and sets no error.
        ''' </summary>
        Public Shared Sub UpdateSalaryStructure(ByRef objSalaryStructure As SalaryStructure, ByRef objError As ErrorObj)
            objError.Message = ValidateSalaryStructure(objSalaryStructure)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                Dim cmd As OleDbCommand
                setupDB()

                ' The ? placeholders appear in the order EffectiveDate, ESICEmployerContribution,
                ' PFEmployerContribution, matching the AddWithValue calls below; the SET column
                ' order differs from the insert, but only the placeholder order matters for
                ' binding.
                cmd = New OleDbCommand("Update SalaryStructures Set EmployeeId=" & objSalaryStructure.EmployeeId & ",EffectiveDate=?, Basic=" & CDbl(objSalaryStructure.Basic) & ", HRA=" & CDbl(objSalaryStructure.HRA) & ", DA=" & CDbl(objSalaryStructure.DA) & ", Conveyance=" & CDbl(objSalaryStructure.Conveyance) & ",TDSApplicable=" & CInt(objSalaryStructure.TDSApplicable) & ", TDS=" & CDbl(objSalaryStructure.TDS) & ",ESICApplicable=" & CInt(objSalaryStructure.ESICApplicable) & ", PF=" & CDbl(objSalaryStructure.PF) & ", PFApplicable=" & CInt(objSalaryStructure.PFApplicable) & ", ESIC=" & CDbl(objSalaryStructure.ESIC) & ",PTApplicable=" & CInt(objSalaryStructure.PTApplicable) & ",PT=" & CDbl(objSalaryStructure.PT) & ", OTApplicable=" & CInt(objSalaryStructure.OTApplicable) & ", OTPerHour= " & CDbl(objSalaryStructure.OTPerHour) & " ,ESICEmployerContribution=?, PFEmployerContribution=?,LOPApplicable =" & CInt(objSalaryStructure.LOPApplicable) & " , LOP = " & CDbl(objSalaryStructure.LOPPerHour) & ", IsLOPFixed = " & CInt(objSalaryStructure.IsLOPFixed) & " , IsPTFloating = " & CInt(objSalaryStructure.IsPTFloating) & " , IsPFFloating = " & CInt(objSalaryStructure.IsPFFloating) & " , IsESICFloating = " & CInt(objSalaryStructure.IsESICFloating) & " where SalaryStructureId=  " & objSalaryStructure.SalaryStructureId & "")
                cmd.Parameters.AddWithValue("@EffectiveDate", objSalaryStructure.EffectiveDate)
                cmd.Parameters.AddWithValue("@ESICEmployerContribution", If(objSalaryStructure.ESICEmployerContribution, ""))
                cmd.Parameters.AddWithValue("@PFEmployerContribution", If(objSalaryStructure.PFEmployerContribution, ""))
                MyExecuteNonQuery(cmd)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Removes the structure row and then every earning and deduction line with the same
        ''' SalaryStructureId, so no lines are left pointing at the deleted structure when all three
        ''' statements succeed. Nothing here wraps them in a transaction: an exception stops the
        ''' remaining deletes, and the statements already run stay applied.
        ''' </summary>
        Public Shared Sub DeleteSalaryStructure(ByRef SalaryStructureId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand("delete  From SalaryStructures where SalaryStructureId= " & SalaryStructureId & "")
                MyExecuteNonQuery(cmd)
                cmd = New OleDbCommand("delete  From  SalaryStructureEarnings where SalaryStructureId= " & SalaryStructureId & "")
                MyExecuteNonQuery(cmd)
                cmd = New OleDbCommand("delete  From SalaryStructureDeductions where SalaryStructureId= " & SalaryStructureId & "")
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Fills the caller's object in place from the row whose SalaryStructureId it already
        ''' carries; if no row matches, the object keeps its current values and no error is set.
        ''' </summary>
        Public Shared Sub GetSalaryStructureDetailsById(ByRef ObjSalaryStructure As SalaryStructure, ByRef objError As ErrorObj)

            Dim objDR As OleDbDataReader

            Dim objCommand As OleDbCommand
            Try
                setupDB()
                objCommand = New OleDbCommand
                objCommand.CommandText = "select * from SalaryStructures where SalaryStructureId= " & ObjSalaryStructure.SalaryStructureId

                objDR = MyExecuteReader(objCommand)

                If objDR.Read Then
                    ObjSalaryStructure.EmployeeId = objDR("EmployeeId")
                    ' The stored date is returned to the object as text in yyyy-MM-dd form rather
                    ' than as a Date.
                    ObjSalaryStructure.EffectiveDate = CDate(objDR("EffectiveDate")).ToString("yyyy-MM-dd")
                    ObjSalaryStructure.Basic = CDbl(objDR("Basic"))
                    ObjSalaryStructure.HRA = CDbl(objDR("HRA"))
                    ObjSalaryStructure.DA = CDbl(objDR("DA"))
                    ObjSalaryStructure.Conveyance = CDbl(objDR("Conveyance"))
                    ObjSalaryStructure.IsLOPFixed = objDR("IsLOPFixed")
                    ObjSalaryStructure.IsESICFloating = objDR("IsESICFloating")
                    ObjSalaryStructure.IsPFFloating = objDR("IsPFFloating")
                    ObjSalaryStructure.IsPTFloating = objDR("IsPTFloating")
                    ' Each optional amount is read only when its applicable flag is True;
                    ' otherwise the object's field is not touched, so a reused object may still
                    ' hold an amount from an earlier load.
                    ObjSalaryStructure.ESICApplicable = objDR("ESICApplicable")
                    If ObjSalaryStructure.ESICApplicable = True Then
                        ObjSalaryStructure.ESIC = CDbl(objDR("ESIC"))
                        ' ESIC and its employer contribution share the ESICApplicable flag, just
                        ' as PF and PFEmployerContribution share PFApplicable further down.
                        ObjSalaryStructure.ESICEmployerContribution = CDbl(objDR("ESICEmployerContribution"))
                    End If
                    ObjSalaryStructure.OTApplicable = objDR("OTApplicable")
                    If ObjSalaryStructure.OTApplicable = True Then
                        ObjSalaryStructure.OTPerHour = CDbl(objDR("OTPerHour"))
                    End If
                    ObjSalaryStructure.LOPApplicable = objDR("LOPApplicable")
                    If ObjSalaryStructure.LOPApplicable = True Then
                        ' The LOP column is read into LOPPerHour, mirroring how the insert and
                        ' update write it.
                        ObjSalaryStructure.LOPPerHour = CDbl(objDR("LOP"))
                    End If
                    ObjSalaryStructure.TDSApplicable = objDR("TDSApplicable")
                    If ObjSalaryStructure.TDSApplicable = True Then
                        ObjSalaryStructure.TDS = CDbl(objDR("TDS"))
                    End If
                    ObjSalaryStructure.PFApplicable = objDR("PFApplicable")
                    If ObjSalaryStructure.PFApplicable = True Then
                        ObjSalaryStructure.PF = CDbl(objDR("PF"))
                        ObjSalaryStructure.PFEmployerContribution = CDbl(objDR("PFEmployerContribution"))
                    End If
                    ObjSalaryStructure.PTApplicable = objDR("PTApplicable")
                    If ObjSalaryStructure.PTApplicable = True Then
                        ObjSalaryStructure.PT = CDbl(objDR("PT"))
                    End If
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' FilterExpression is inserted as a raw SQL condition and ObjCompanyIdList as the contents
        ''' of an IN list, for example "1,2,3", so both must already be valid SQL fragments; an
        ''' empty list or filter produces invalid SQL, and that error surfaces in objError.
        ''' </summary>
        Public Shared Sub GetSalaryStructureListwithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Dim Ds As DataSet
            Dim obj As OleDbCommand
            Try
                setupDB()
                obj = New OleDbCommand
                ' vw_SalaryStructure is wrapped as a derived table aliased a; only rows with
                ' RecordStatus=1 are kept, sorted by StringCode and then NumericCode.
                obj.CommandText = "select * from  ( " & vw_SalaryStructure & " )  a where  CompanyId In(" & ObjCompanyIdList & ") and " & FilterExpression & " and RecordStatus=1 order by StringCode,NumericCode"
                Ds = New DataSet
                MyFill(obj, Ds)
                ' The DataView is the default view of the first table the fill produces; if the
                ' fill throws, the caller's view reference is left as it was.
                ObjDataview = Ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns every structure of one employee straight from SalaryStructures, with no company,
        ''' RecordStatus or ordering condition.
        ''' </summary>
        Public Shared Sub GetSalaryStructureListByEmployeeId(ByRef ObjDataview As DataView, ByVal EmployeeId As Integer, ByRef objError As ErrorObj)
            Dim Ds As DataSet
            Dim obj As OleDbCommand
            Try
                setupDB()
                obj = New OleDbCommand
                obj.CommandText = "select * from  SalaryStructures where EmployeeId=" & EmployeeId
                Ds = New DataSet
                MyFill(obj, Ds)
                ObjDataview = Ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' ArrayList is a reference type, so names are appended to the caller's list even though it
        ''' is passed ByVal; existing entries are kept, and repeated calls add the names again.
        ''' </summary>
        Public Shared Sub GetBankNameFromSalaryStructure(ByVal BankName As ArrayList, ByRef objError As ErrorObj)
            Dim cmd As OleDbCommand
            Dim dr As OleDbDataReader
            Try
                setupDB()
                ' DISTINCT and the <> '' condition drop repeated and empty bank names, and ORDER
                ' BY returns them sorted.
                cmd = New OleDbCommand("Select distinct BankName from SalaryStructures where BankName <> '' order by BankName ")
                dr = MyExecuteReader(cmd)
                While (dr.Read)
                    BankName.Add(CStr(dr("BankName")))
                End While
            Catch ex As Exception
                ' Unlike most methods here, this stores ex.ToString, which includes the exception
                ' type and stack trace, not just the message.
                objError.Message = ex.ToString
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Checks fields in a fixed order and returns the first failure's message, or an empty
        ''' string once everything passes, including a duplicate-date check against the database.
        ''' Besides checking, it rewrites fields: empty optional amounts become 0 and amounts of
        ''' non-applicable items are forced to 0, so AddSalaryStructure and UpdateSalaryStructure
        ''' can convert every amount with CDbl.
        ''' </summary>
        Public Shared Function ValidateSalaryStructure(ByVal objSalaryStructure As SalaryStructure) As String
            Dim objDr As OleDbDataReader
            Dim objCom As OleDbCommand
            ' Basic is the only amount that is required regardless of any flag.
            If objSalaryStructure.Basic = "" Then
                Return "Please enter employee basic salary."
            End If
            If ValidateNumeric(objSalaryStructure.Basic) = False Then
                Return "Basic salary should be Numeric only."
            End If
            ' VB's And evaluates both sides, but the condition only fails for non-empty text, so
            ' an empty HRA passes here and becomes 0 on the next step. Example: HRA "" passes and
            ' becomes 0, while HRA "abc" returns the error.
            If ValidateNumeric(objSalaryStructure.HRA) = False And objSalaryStructure.HRA <> "" Then
                Return "HRA should be Numeric only."
            End If
            If objSalaryStructure.HRA = "" Then
                objSalaryStructure.HRA = 0
            End If
            If ValidateNumeric(objSalaryStructure.DA) = False And objSalaryStructure.DA <> "" Then
                Return "DA should be Numeric only."
            End If
            If objSalaryStructure.DA = "" Then
                objSalaryStructure.DA = 0
            End If
            If ValidateNumeric(objSalaryStructure.Conveyance) = False And objSalaryStructure.Conveyance <> "" Then
                Return "Conveyance should be Numeric only."
            End If
            If objSalaryStructure.Conveyance = "" Then
                objSalaryStructure.Conveyance = 0
            End If

            ' Each optional item follows the same pattern: when applicable, the value must be
            ' present and numeric; when not applicable, it is overwritten with 0 so an old value
            ' is never stored. Example: TDSApplicable False with TDS "500" ends with TDS 0.
            If objSalaryStructure.TDSApplicable = True Then

                If objSalaryStructure.TDS = "" Then
                    Return "Please enter TDS."
                End If



                If ValidateNumeric(objSalaryStructure.TDS) = False Then
                    Return "TDS should be Numeric only."
                End If
            Else
                objSalaryStructure.TDS = 0
            End If
            If objSalaryStructure.PTApplicable = True Then

                If objSalaryStructure.PT = "" Then
                    Return "Please enter PT."
                End If

                If ValidateNumeric(objSalaryStructure.PT) = False Then
                    Return "PT should be Numeric only."
                End If
            Else
                objSalaryStructure.PT = 0
            End If

            If objSalaryStructure.PFApplicable = True Then

                If objSalaryStructure.PF = "" Then
                    Return "Please enter PF."
                End If
                If ValidateNumeric(objSalaryStructure.PF) = False Then
                    Return "PF should be Numeric only."
                End If
                ' The employer contribution has no separate empty check; whether an empty string
                ' passes depends on ValidateNumeric.
                If ValidateNumeric(objSalaryStructure.PFEmployerContribution) = False Then
                    Return "PF Employer Contribution should be Numeric only."
                End If
            Else
                ' Both PF fields are zeroed together because they share PFApplicable.
                objSalaryStructure.PF = 0
                objSalaryStructure.PFEmployerContribution = 0
            End If

            If objSalaryStructure.ESICApplicable = True Then

                If objSalaryStructure.ESIC = "" Then
                    Return "Please enter ESIC."
                End If

                If ValidateNumeric(objSalaryStructure.ESIC) = False Then
                    Return "ESIC should be Numeric only."
                End If
                If ValidateNumeric(objSalaryStructure.ESICEmployerContribution) = False Then
                    Return "ESIC employer Contibution should be Numeric only."
                End If
            Else
                ' ESIC and its employer contribution are likewise zeroed as a pair when
                ' ESICApplicable is False.
                objSalaryStructure.ESIC = 0
                objSalaryStructure.ESICEmployerContribution = 0
            End If

            If objSalaryStructure.OTApplicable = True Then

                If objSalaryStructure.OTPerHour = "" Then
                    Return "Please enter OT Per Hour."
                End If
                If ValidateNumeric(objSalaryStructure.OTPerHour) = False Then
                    Return "OTPerHour should be Numeric only."
                End If
            Else
                objSalaryStructure.OTPerHour = 0
            End If

            If objSalaryStructure.LOPApplicable = True Then

                If objSalaryStructure.LOPPerHour = "" Then
                    Return "Please enter LOP Per Hour."
                End If

                If ValidateNumeric(objSalaryStructure.LOPPerHour) = False Then
                    Return "LOP should be Numeric only."
                End If
            Else
                objSalaryStructure.LOPPerHour = 0
            End If
            ' LTA is validated and defaulted to 0 like HRA, though none of the SQL statements in
            ' this class write an LTA column.
            If ValidateNumeric(objSalaryStructure.LTA) = False And objSalaryStructure.LTA <> "" Then
                Return "LTA should be Numeric only."
            End If
            If objSalaryStructure.LTA = "" Then
                objSalaryStructure.LTA = 0
            End If
            Try
                setupDB()
                ' Looks for another structure of the same employee with the same EffectiveDate;
                ' excluding the structure's own SalaryStructureId lets an update keep its date
                ' without matching itself.
                objCom = New OleDbCommand("Select SalaryStructureId From SalaryStructures Where EmployeeId=  " & objSalaryStructure.EmployeeId & " and EffectiveDate= ? and SalaryStructureId <> " & objSalaryStructure.SalaryStructureId & "")
                objCom.Parameters.AddWithValue("@EffectiveDate", objSalaryStructure.EffectiveDate)
                objDr = MyExecuteReader(objCom)
                ' Any matching row means the date is taken, so this check allows one structure per
                ' employee per effective date.
                If objDr.Read Then
                    Return "Salary Structure Already Exists for specified Month."
                End If
            Catch ex As Exception
                ' A database error is returned as the validation message, which Add and Update
                ' treat as a failure and stop on.
                Return ex.Message
            Finally
                ' Finally still runs after the Return statements above, so UnloadDB(False) is
                ' called on every exit from the Try.
                UnloadDB(False)
            End Try
            ' The empty string is the success value that Add and Update test for.
            Return ""
        End Function
        ''' <summary>
        ''' Validates type and amount, inserts the line with DeductionType and Remarks as positional
        ''' parameters, then stores the highest SalaryStructureDeductionId on the object as the new
        ''' key.
        ''' </summary>
        Public Shared Sub AddSalaryDeductable(ByRef objDeductableDetails As DeductableDetails, ByRef objError As ErrorObj)
            objError.Message = ValidateSalaryDeductionDetails(objDeductableDetails)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                ' Placeholder order is DeductionType then Remarks, matching the AddWithValue
                ' calls; IsTaxable is stored as -1 or 0 through CInt.
                Dim cmd As New OleDbCommand("Insert into SalaryStructureDeductions( SalaryStructureId, DeductionType, Amount, Remarks ,IsTaxable) values(" & objDeductableDetails.SalaryStructureId & ",?," & CDbl(objDeductableDetails.Amount) & ",?," & CInt(objDeductableDetails.IsTaxable) & ")")
                cmd.Parameters.AddWithValue("@DeductionType", objDeductableDetails.DeductionType)
                ' A Nothing remark is stored as an empty string.
                cmd.Parameters.AddWithValue("@Remarks", If(objDeductableDetails.Remarks, ""))
                MyExecuteNonQuery(cmd)
                Dim cmdScopeId As New OleDbCommand("Select max(SalaryStructureDeductionId) From SalaryStructureDeductions")
                Dim drScopeId As OleDbDataReader
                drScopeId = MyExecuteReader(cmdScopeId)
                If drScopeId.Read Then
                    objDeductableDetails.SalaryStructureDeductionId = drScopeId(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Updates the line chosen by SalaryStructureDeductionId; because SalaryStructureId is
        ''' written too, the line can also be moved to another structure.
        ''' </summary>
        Public Shared Sub UpdateSalaryDeductable(ByRef objDeductableDetails As DeductableDetails, ByRef objError As ErrorObj)
            objError.Message = ValidateSalaryDeductionDetails(objDeductableDetails)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try

                setupDB()
                Dim cmd As OleDbCommand
                cmd = New OleDbCommand("Update SalaryStructureDeductions Set SalaryStructureId=" & objDeductableDetails.SalaryStructureId & ",DeductionType=?, Amount=" & CDbl(objDeductableDetails.Amount) & ",Remarks=? ,IsTaxable=" & CInt(objDeductableDetails.IsTaxable) & " where SalaryStructureDeductionId=  " & objDeductableDetails.SalaryStructureDeductionId & "")
                cmd.Parameters.AddWithValue("@DeductionType", objDeductableDetails.DeductionType)
                cmd.Parameters.AddWithValue("@Remarks", If(objDeductableDetails.Remarks, ""))
                MyExecuteNonQuery(cmd)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Deletes one deduction line; its parent structure and the other lines are not touched.
        ''' </summary>
        Public Shared Sub DeleteSalaryDeductable(ByRef SalaryStructureDeductionId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand("delete  From SalaryStructureDeductions where SalaryStructureDeductionId= " & SalaryStructureDeductionId & "")
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns all deduction lines of one structure; the query has no ORDER BY, so their order
        ''' is whatever the database returns.
        ''' </summary>
        Public Shared Sub GetSalaryDeductableListBySalaryStructureId(ByRef ObjDataview As DataView, ByVal SalaryStructureId As Integer, ByRef objError As ErrorObj)
            Dim Ds As DataSet
            Dim obj As OleDbCommand
            Try
                setupDB()
                obj = New OleDbCommand
                obj.CommandText = "select * from  SalaryStructureDeductions where SalaryStructureId=" & SalaryStructureId
                Ds = New DataSet
                MyFill(obj, Ds)
                ObjDataview = Ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Fills the object in place from the deduction row with its SalaryStructureDeductionId; no
        ''' match leaves it unchanged and sets no error.
        ''' </summary>
        Public Shared Sub GetSalaryDeductableDetailsById(ByRef objDeductableDetails As DeductableDetails, ByRef objError As ErrorObj)
            Dim objDR As OleDbDataReader
            Dim objCommand As OleDbCommand
            Try
                setupDB()
                objCommand = New OleDbCommand
                objCommand.CommandText = "select * from SalaryStructureDeductions where SalaryStructureDeductionId= " & objDeductableDetails.SalaryStructureDeductionId
                objDR = MyExecuteReader(objCommand)
                If objDR.Read Then
                    ' Only SalaryStructureId and Amount are converted explicitly; the other fields
                    ' are assigned straight from the reader and rely on VB's implicit conversion.
                    objDeductableDetails.SalaryStructureId = CInt(objDR("SalaryStructureId"))
                    objDeductableDetails.DeductionType = objDR("DeductionType")
                    objDeductableDetails.Amount = CDbl(objDR("Amount"))
                    objDeductableDetails.Remarks = objDR("Remarks")
                    objDeductableDetails.IsTaxable = objDR("IsTaxable")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Mirrors AddSalaryDeductable for earning lines: validate, insert with EarningType and
        ''' Remarks as positional parameters, then take the maximum SalaryStructureEarningId as the
        ''' new key.
        ''' </summary>
        Public Shared Sub AddSalaryEarning(ByRef objEarningsDetails As EarningDetails, ByRef objError As ErrorObj)
            objError.Message = ValidateSalaryEarningDetails(objEarningsDetails)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                Dim cmd As New OleDbCommand("Insert into SalaryStructureEarnings( SalaryStructureId, EarningType, Amount,Remarks,IsTaxable ) values(" & objEarningsDetails.SalaryStructureId & ",?," & CDbl(objEarningsDetails.Amount) & ",?," & CInt(objEarningsDetails.IsTaxable) & ")")
                cmd.Parameters.AddWithValue("@EarningType", objEarningsDetails.EarningType)
                cmd.Parameters.AddWithValue("@Remarks", If(objEarningsDetails.Remarks, ""))
                MyExecuteNonQuery(cmd)
                Dim cmdScopeId As New OleDbCommand("Select max(SalaryStructureEarningId) From SalaryStructureEarnings")
                Dim drScopeId As OleDbDataReader
                drScopeId = MyExecuteReader(cmdScopeId)
                If drScopeId.Read Then
                    objEarningsDetails.SalaryStructureEarningId = drScopeId(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Mirrors UpdateSalaryDeductable, keyed on SalaryStructureEarningId, with the placeholders
        ''' in the order EarningType then Remarks.
        ''' </summary>
        Public Shared Sub UpdateSalaryEarnings(ByRef objEarningsDetails As EarningDetails, ByRef objError As ErrorObj)
            objError.Message = ValidateSalaryEarningDetails(objEarningsDetails)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try

                setupDB()
                Dim cmd As OleDbCommand
                cmd = New OleDbCommand("Update SalaryStructureEarnings Set SalaryStructureId=" & objEarningsDetails.SalaryStructureId & ",EarningType=?, Amount=" & CDbl(objEarningsDetails.Amount) & ",Remarks=?,IsTaxable=" & CInt(objEarningsDetails.IsTaxable) & " where SalaryStructureEarningId=  " & objEarningsDetails.SalaryStructureEarningId & "")
                cmd.Parameters.AddWithValue("@EarningType", objEarningsDetails.EarningType)
                cmd.Parameters.AddWithValue("@Remarks", If(objEarningsDetails.Remarks, ""))
                MyExecuteNonQuery(cmd)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Deletes a single earning line by its own id, leaving the structure and its other lines
        ''' in place.
        ''' </summary>
        Public Shared Sub DeleteSalaryEarning(ByRef SalaryStructureEarningId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand("delete  From SalaryStructureEarnings where SalaryStructureEarningId= " & SalaryStructureEarningId & "")
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns all earning lines of one structure, in no set order.
        ''' </summary>
        Public Shared Sub GetSalaryEarningListBySalaryStructureId(ByRef ObjDataview As DataView, ByVal SalaryStructureId As Integer, ByRef objError As ErrorObj)
            Dim Ds As DataSet
            Dim obj As OleDbCommand
            Try
                setupDB()
                obj = New OleDbCommand
                obj.CommandText = "select * from  SalaryStructureEarnings where SalaryStructureId=" & SalaryStructureId
                Ds = New DataSet
                MyFill(obj, Ds)
                ObjDataview = Ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Unlike the deduction version, this also copies the line's own id back and converts
        ''' IsTaxable explicitly with CBool.
        ''' </summary>
        Public Shared Sub GetSalaryEarningDetailsById(ByRef objEarningDetails As EarningDetails, ByRef objError As ErrorObj)
            Dim objDR As OleDbDataReader
            Dim objCommand As OleDbCommand
            Try
                setupDB()
                objCommand = New OleDbCommand
                objCommand.CommandText = "select * from SalaryStructureEarnings where SalaryStructureEarningId= " & objEarningDetails.SalaryStructureEarningId
                objDR = MyExecuteReader(objCommand)
                If objDR.Read Then
                    objEarningDetails.SalaryStructureId = CInt(objDR("SalaryStructureId"))
                    objEarningDetails.SalaryStructureEarningId = CInt(objDR("SalaryStructureEarningId"))
                    objEarningDetails.EarningType = objDR("EarningType")
                    objEarningDetails.Amount = CDbl(objDR("Amount"))
                    objEarningDetails.Remarks = objDR("Remarks")
                    objEarningDetails.IsTaxable = CBool(objDR("IsTaxable"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Collects the distinct, non-empty deduction types used in any structure, sorted, into the
        ''' caller's list; like the bank name lookup, it records ex.ToString on failure.
        ''' </summary>
        Public Shared Sub GetDeductionType(ByVal DeductionTypeList As ArrayList, ByRef objError As ErrorObj)

            Dim cmd As OleDbCommand
            Dim dr As OleDbDataReader
            Try
                setupDB()

                cmd = New OleDbCommand("Select distinct DeductionType from SalaryStructureDeductions where DeductionType <> '' order by DeductionType ")
                dr = MyExecuteReader(cmd)
                While (dr.Read)
                    DeductionTypeList.Add(CStr(dr("DeductionType")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Same as GetDeductionType, but reads earning types from SalaryStructureEarnings.
        ''' </summary>
        Public Shared Sub GetEarningType(ByVal EarningTypeList As ArrayList, ByRef objError As ErrorObj)

            Dim cmd As OleDbCommand
            Dim dr As OleDbDataReader
            Try
                setupDB()

                cmd = New OleDbCommand("Select distinct EarningType from SalaryStructureEarnings where EarningType <> '' order by EarningType ")
                dr = MyExecuteReader(cmd)
                While (dr.Read)
                    EarningTypeList.Add(CStr(dr("EarningType")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Only type and amount are checked, and an empty amount is rejected before the numeric
        ''' test, so Amount reaches CDbl in Add or Update only after ValidateNumeric has accepted
        ''' it; nothing is written back to the object.
        ''' </summary>
        Private Shared Function ValidateSalaryEarningDetails(ByRef objEarningDetails As EarningDetails) As String
            If objEarningDetails.EarningType = "" Then
                Return "Please enter Earning Type."
            End If
            If objEarningDetails.Amount = "" Then
                Return "Please enter Earning Amount."
            End If
            If ValidateNumeric(objEarningDetails.Amount) = False Then
                Return "Earning Amount should be Numeric only."
            End If

            Return ""
        End Function
        ''' <summary>
        ''' Same checks as ValidateSalaryEarningDetails, applied to deduction lines; it does not
        ''' touch the database.
        ''' </summary>
        Private Shared Function ValidateSalaryDeductionDetails(ByRef objDeductableDetails As DeductableDetails) As String
            If objDeductableDetails.DeductionType = "" Then
                Return "Please enter Deductable Type."
            End If
            If objDeductableDetails.Amount = "" Then
                Return "Please enter Deductable Amount."
            End If
            If ValidateNumeric(objDeductableDetails.Amount) = False Then
                Return "Deductable Amount should be Numeric only."
            End If

            Return ""
        End Function
        ''' <summary>
        ''' Selects a fixed list of export columns, in a fixed order, from the same derived query
        ''' and with the same FilterExpression and company-list rules as
        ''' GetSalaryStructureListwithFilterExpression; no RecordStatus condition is added here.
        ''' </summary>
        Public Shared Sub GetSalaryStructureListForExport(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Dim Ds As DataSet
            Dim obj As OleDbCommand
            Try
                setupDB()
                obj = New OleDbCommand
                obj.CommandText = "select EmployeeCode ,EffectiveDate, Basic, HRA, DA, Conveyance ,TDS,PF,PFEmployerContribution,ESIC,ESICEmployerContribution,PT,OTPerHour,LOP from  ( " & vw_SalaryStructure & " )  a where  CompanyId In(" & ObjCompanyIdList & ") and " & FilterExpression & "order by StringCode,NumericCode"
                Ds = New DataSet
                MyFill(obj, Ds)
                ObjDataview = Ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Imports one row of salary data: it maps the employee code to an id, then either adds a
        ''' full structure when none exists for that employee and effective date, or updates only
        ''' the supplied columns of the existing one. Returns an empty string on success, otherwise
        ''' a message.
        ''' </summary>
        Public Shared Function ImportEmployeeSalarySturuture(ByRef objSalaryStructure As SalaryStructure) As String

            Try
                setupDB()
                Dim objDR As OleDbDataReader
                Dim objError As New ErrorObj
                Dim objCom As OleDbCommand
                Dim objDRSalary As OleDbDataReader
                ' Reset to 0 so that a failed lookup leaves 0, which the check below treats as an
                ' unknown employee.
                objSalaryStructure.EmployeeId = 0
                objCom = New OleDbCommand("Select EmployeeId From Employees Where  EmployeeCode=  ?")
                ' The code is trimmed so that surrounding spaces in the imported text do not
                ' prevent a match.
                objCom.Parameters.AddWithValue("@EmployeeCode", Trim(objSalaryStructure.Employee))
                objDR = MyExecuteReader(objCom)
                If objDR.Read Then
                    objSalaryStructure.EmployeeId = objDR("EmployeeId")
                End If
                ' The reader is closed before the next command is executed, because an OLE DB
                ' connection generally allows only one open reader at a time.
                objDR.Close()
                If objSalaryStructure.EmployeeId <> 0 Then
                    objError.Message = ""
                    objCom = New OleDbCommand("Select SalaryStructureId From SalaryStructures Where  EmployeeId=  " & objSalaryStructure.EmployeeId & " and EffectiveDate=? ")
                    objCom.Parameters.AddWithValue("@EffectiveDate", objSalaryStructure.EffectiveDate)
                    objDRSalary = MyExecuteReader(objCom)
                    ' The id is taken only when a structure already exists for this exact employee
                    ' and date; otherwise SalaryStructureId keeps the value the caller set.
                    If objDRSalary.Read Then
                        objSalaryStructure.SalaryStructureId = objDRSalary("SalaryStructureId")
                    End If
                    objDRSalary.Close()
                    ' Clearing removes the EffectiveDate parameter, so the same command object can
                    ' be reused for the UPDATE statements below, which have no placeholders.
                    objCom.Parameters.Clear()


                    ' The add path is taken only when the caller passed SalaryStructureId as 0 and
                    ' no match was found. AddSalaryStructure then applies full validation,
                    ' including the duplicate-date check, and its message is returned directly.
                    If objSalaryStructure.SalaryStructureId = 0 Then
                        AddSalaryStructure(objSalaryStructure, objError)
                        Return (objError.Message)
                    End If


                    ' From here, an existing structure is patched column by column, and an amount
                    ' given as empty text keeps its stored value. Example: Basic "15000" with HRA
                    ' "" updates Basic only. These amounts do not pass through
                    ' ValidateSalaryStructure, so non-numeric text makes CDbl throw, the Catch
                    ' returns its message, and the updates already executed remain.
                    If objSalaryStructure.Basic <> "" Then
                        objCom.CommandText = "Update SalaryStructures set Basic=" & CDbl(objSalaryStructure.Basic) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.HRA <> "" Then
                        objCom.CommandText = "Update SalaryStructures set HRA=" & CDbl(objSalaryStructure.HRA) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.DA <> "" Then
                        objCom.CommandText = "Update SalaryStructures set DA=" & CDbl(objSalaryStructure.DA) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If

                    If objSalaryStructure.Conveyance <> "" Then

                        objCom.CommandText = "Update SalaryStructures set Conveyance=" & CDbl(objSalaryStructure.Conveyance) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)


                    End If

                    ' The applicable flags are written whatever the amounts, so an imported False
                    ' sets the column to 0, while the matching amount keeps its earlier value
                    ' unless it is also supplied.
                    objCom.CommandText = "Update SalaryStructures set ESICApplicable=" & CInt(objSalaryStructure.ESICApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(objCom)
                    objCom.CommandText = "Update SalaryStructures set LOPApplicable=" & CInt(objSalaryStructure.LOPApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(objCom)
                    objCom.CommandText = "Update SalaryStructures set PFApplicable=" & CInt(objSalaryStructure.PFApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(objCom)
                    objCom.CommandText = "Update SalaryStructures set PTApplicable=" & CInt(objSalaryStructure.PTApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(objCom)
                    objCom.CommandText = "Update SalaryStructures set TDSApplicable=" & CInt(objSalaryStructure.TDSApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(objCom)

                    objCom.CommandText = "Update SalaryStructures set OTApplicable=" & CInt(objSalaryStructure.OTApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(objCom)

                    If objSalaryStructure.ESIC <> "" Then
                        objCom.CommandText = "Update SalaryStructures set ESIC=" & CDbl(objSalaryStructure.ESIC) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If

                    If objSalaryStructure.ESICEmployerContribution <> "" Then
                        objCom.CommandText = "Update SalaryStructures set ESICEmployerContribution=" & CDbl(objSalaryStructure.ESICEmployerContribution) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.LOPPerHour <> "" Then
                        objCom.CommandText = "Update SalaryStructures set LOP=" & CDbl(objSalaryStructure.LOPPerHour) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.OTPerHour <> "" Then
                        objCom.CommandText = "Update SalaryStructures set OTPerHour=" & CDbl(objSalaryStructure.OTPerHour) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.PF <> "" Then
                        objCom.CommandText = "Update SalaryStructures set PF=" & CDbl(objSalaryStructure.PF) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.PFEmployerContribution <> "" Then
                        objCom.CommandText = "Update SalaryStructures set PFEmployerContribution=" & CDbl(objSalaryStructure.PFEmployerContribution) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.PT <> "" Then
                        objCom.CommandText = "Update SalaryStructures set PT=" & CDbl(objSalaryStructure.PT) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                    If objSalaryStructure.TDS <> "" Then
                        objCom.CommandText = "Update SalaryStructures set TDS=" & CDbl(objSalaryStructure.TDS) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                        MyExecuteNonQuery(objCom)
                    End If
                Else
                    ' Reached when no employee has the trimmed code; nothing is written in that
                    ' case.
                    Return ("Employee Code Does not exists.")
                End If
            Catch ex As Exception
                ' Any exception returns its message, and Finally still calls UnloadDB(False).
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""

        End Function
    End Class
End Namespace
