Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master.Reimbursement

Namespace Manage
    ''' <summary>
    ''' Adds, updates, deletes and reads rows of the Reimbursements table over OleDb, using
    ''' connection helpers inherited from DatabaseConnection. Each shared method calls setupDB
    ''' before its command and UnloadDB in a Finally block, so a connection is opened and released
    ''' within every call. Failures are not rethrown: the exception text is written into the
    ''' ErrorObj passed by reference, which callers must check afterwards. Add and Update run
    ''' ValidateReimbursement first and return with its message before any database work. Reads wrap
    ''' the vw_Reimbursement query as a subquery aliased a and filter on it.
    ''' </summary>
    Public Class ReimbursementManagement
        Inherits DatabaseConnection
        '--------------------------------------------------------------------------

        Public Shared Sub AddReimbursement( _
                        ByRef objReimbursement As Data.Master.Reimbursement, _
                        ByRef objError As ErrorObj)
            ' An empty string means validation passed; any other text is left in objError and the
            ' insert is skipped.
            objError.Message = ValidateReimbursement(objReimbursement)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                ' Employee id, amount and approval flag are concatenated into the SQL, and the
                ' date is formatted as yyyy-MM-dd. Reason and remarks use positional ? markers, so
                ' the AddWithValue calls below must stay in the same order as the markers.
                Dim ObjCmd As New OleDbCommand("Insert into Reimbursements(EmployeeId,ReimbursementDate,ReimbursementReason,ReimbursementAmount,IsApproved,Remarks) values(" & _
                                             objReimbursement.EmployeeId & ",'" & CDate(objReimbursement.ReimbursementDate).ToString("yyyy-MM-dd") & "',?," & _
                                             objReimbursement.ReimbursementAmount & "," & CInt(objReimbursement.IsApproved) & ",? )")
                ' If(x, "") substitutes an empty string when the reason or remarks is Nothing, so
                ' the column receives "" instead.
                ObjCmd.Parameters.AddWithValue("@ReimbursementReason", If(objReimbursement.ReimbursementReason, ""))
                ObjCmd.Parameters.AddWithValue("@Remarks", If(objReimbursement.Remarks, ""))
                MyExecuteNonQuery(ObjCmd)
                Dim ObjReader As OleDbDataReader
                ' The largest ReimbursementId is taken as the id of the row just inserted and
                ' written back into the ByRef object.
                Dim Objcmd1 As New OleDbCommand("Select max(ReimbursementId) From Reimbursements")
                ObjReader = MyExecuteReader(Objcmd1)
                If ObjReader.Read() Then
                    objReimbursement.ReimbursementId = ObjReader.Item(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB()
            End Try

        End Sub

        ''' <summary>
        ''' Overwrites every editable column of the row whose ReimbursementId matches, so that id
        ''' must already be set, for example by AddReimbursement or GetReimbursementDetailsById.
        ''' </summary>
        Public Shared Sub UpdateReimbursement( _
                        ByRef objReimbursement As Data.Master.Reimbursement, _
                        ByRef objError As ErrorObj)
            objError.Message = ValidateReimbursement(objReimbursement)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                Dim ObjCmd As New OleDbCommand("Update Reimbursements set EmployeeId=" & objReimbursement.EmployeeId & ",ReimbursementDate='" & CDate(objReimbursement.ReimbursementDate).ToString("yyyy-MM-dd") & "',ReimbursementReason= " & _
                                               "?,ReimbursementAmount=" & objReimbursement.ReimbursementAmount & ", IsApproved=" & CInt(objReimbursement.IsApproved) & ", Remarks=?" & _
                                                " where ReimbursementId=" & objReimbursement.ReimbursementId)
                ObjCmd.Parameters.AddWithValue("@ReimbursementReason", If(objReimbursement.ReimbursementReason, ""))
                ObjCmd.Parameters.AddWithValue("@Remarks", If(objReimbursement.Remarks, ""))
                MyExecuteNonQuery(ObjCmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try

        End Sub


        ''' <summary>
        ''' No validation is done here; the id goes straight into the Where clause.
        ''' </summary>
        Public Shared Sub DeleteReimbursement(ByRef ReimbursementId As Integer, _
                         ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjCmd As New OleDbCommand("Delete from Reimbursements where ReimbursementId=" & ReimbursementId)
                MyExecuteNonQuery(ObjCmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub



        Public Shared Sub GetReimbursementList(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjCmdData As New OleDbCommand
                ' FilterExpression is inserted between two "and" keywords, so it must be a
                ' complete condition. ObjCompanyIdList is placed inside In(), e.g. "1,2" gives
                ' In(1,2). Only rows with RecordStatus=1 are returned, ordered by StringCode then
                ' NumericCode.
                ObjCmdData.CommandText = _
                                "select * From ( " & vw_Reimbursement & " )  a where CompanyId In(" & ObjCompanyIdList & ")and " & FilterExpression & " and RecordStatus=1  order by StringCode,NumericCode"
                Dim ObjDs As New DataSet
                MyFill(ObjCmdData, ObjDs)
                ' If the query fails, ObjDataview keeps whatever value the caller passed in.
                ObjDataview = ObjDs.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Rows are appended to the caller's list without clearing it, so calling twice on the same
        ''' list adds each reason again.
        ''' </summary>
        Public Shared Sub GetReimbursementReasonList(ByVal ReimbursementReasonList As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjCmd As New OleDbCommand("Select distinct ReimbursementReason from Reimbursements order by ReimbursementReason ")
                Dim ObjReader As OleDbDataReader
                ObjReader = MyExecuteReader(ObjCmd)
                While ObjReader.Read()
                    ReimbursementReasonList.Add(CStr(ObjReader.Item("ReimbursementReason")))
                End While
            Catch ex As Exception
                ' ex.ToString is stored here, giving the exception type and stack trace, whereas
                ' the other methods store only ex.Message.
                objError.Message = ex.ToString

            Finally
                UnloadDB()
            End Try

        End Sub

        Public Shared Sub GetReimbursementDetailsById(ByRef ObjReimbursement As Data.Master.Reimbursement, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ObjReader As OleDbDataReader
                Dim ObjCmd As New OleDbCommand
                ' Looks up by the ReimbursementId already set on the object; if no row matches,
                ' the object is left unchanged and no error is set.
                ObjCmd.CommandText = "select * From ( " & vw_Reimbursement & " )  a where ReimbursementId= " & ObjReimbursement.ReimbursementId
                ObjReader = MyExecuteReader(ObjCmd)
                If ObjReader.Read() Then
                    ObjReimbursement.EmployeeId = CStr(ObjReader.Item("EmployeeId"))
                    ' The display value joins code and name with a colon, e.g. code E01 and name X
                    ' give "E01:X".
                    ObjReimbursement.Employee = CStr(ObjReader.Item("EmployeeCode")) & ":" & CStr(ObjReader.Item("Employeename"))
                    ObjReimbursement.ReimbursementReason = ObjReader.Item("ReimbursementReason")
                    ObjReimbursement.ReimbursementAmount = CDbl(ObjReader.Item("ReimbursementAmount"))
                    ObjReimbursement.ReimbursementDate = CDate(ObjReader.Item("ReimbursementDate"))
                    ObjReimbursement.Remarks = CStr(ObjReader.Item("Remarks"))
                    ObjReimbursement.IsApproved = CStr(ObjReader.Item("IsApproved"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try

        End Sub

        ''' <summary>
        ''' Checks run in order and the first failure's message is returned: an EmployeeId of 0
        ''' means no employee chosen, then an empty amount, then a non-numeric amount. An empty
        ''' string is returned when all checks pass.
        ''' </summary>
        Public Shared Function ValidateReimbursement(ByVal objReimbursement As Data.Master.Reimbursement) As String
            If objReimbursement.EmployeeId = 0 Then
                Return "Please Select Employee."
            ElseIf objReimbursement.ReimbursementAmount = "" Then
                Return "Please enter Reimbursement Amount ."
            ElseIf Not Utilities.CommonFunctions.ValidateNumeric(objReimbursement.ReimbursementAmount) Then
                Return "Please enter Reimbursement Amount should be Numeric only."
            End If
            Return ""
        End Function

    End Class
End Namespace
