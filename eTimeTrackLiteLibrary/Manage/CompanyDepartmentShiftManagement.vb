Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Manage
Namespace Manage
''' <summary>
''' Keeps date-ranged shift assignments for each company department in the CompanyDepartmentShifts
''' table, using the inherited helpers setupDB, MyExecuteNonQuery, MyExecuteReader, MyFill and
''' UnloadDB. Adding or updating a row first calls ValidateCompanyDepartmentShift. That call checks
''' the date order, then reshapes any overlapping ranges for the same company and department so the
''' new range fits without overlap. Validation opens and closes its own connection, and it finishes
''' before the caller opens a second connection for the insert or update. The Sub methods report a
''' failure through objError.Message instead of throwing, and each one closes the connection in a
''' Finally block.
''' </summary>
Public Class CompanyDepartmentShiftManagement
    Inherits DatabaseConnection

#Region "Add functions"
    ''' <summary>
    ''' Inserts a new range and writes its generated id back into the passed object. Validation runs
    ''' first and can delete or trim other rows, and those changes stay even if the insert later
    ''' fails.
    ''' </summary>
    Public Shared Sub AddCompanyDepartmentShift(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)
        objError.Message = ValidateCompanyDepartmentShift(objCompanyDepartmentShift)
        ' An empty message means validation passed. Any other text, which is either the date-order
        ' message or a database error from CheckCompanyDepartmentShift, stops the insert.
        If (objError.Message <> "") Then
            Exit Sub
        End If
        Try
            Call setupDB()
            ' ShiftType is the only ? parameter, and the other values are written into the SQL
            ' text. Dates are formatted as yyyy-MM-dd, and LastModifiedDate gets the local time to
            ' the second.
            Dim cmd As New OleDb.OleDbCommand("Insert into CompanyDepartmentShifts(CompanyId,DepartmentId,FromDate,ToDate,ShiftId,ShiftType,LastModifiedDate) values('" & objCompanyDepartmentShift.CompanyId & "','" & objCompanyDepartmentShift.DepartmentId & "','" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "','" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "','" & objCompanyDepartmentShift.ShiftId & "',?,'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
            ' Appending "" turns Nothing into an empty string, so the parameter always receives a
            ' value.
            cmd.Parameters.AddWithValue("@ShiftType", objCompanyDepartmentShift.ShiftType & "")
            Call MyExecuteNonQuery(cmd)
            ' The inserted row is found again as the highest id with the same company, department
            ' and start date. Validation has already moved or removed other rows of this
            ' department that started on that date.
            Dim cmdMax As New OleDb.OleDbCommand("Select max(CompanyDepartmentShiftId) From CompanyDepartmentShifts where CompanyId=? and DepartmentId=? and FromDate=?")
            cmdMax.Parameters.AddWithValue("@CompanyId", objCompanyDepartmentShift.CompanyId)
            cmdMax.Parameters.AddWithValue("@DepartmentId", objCompanyDepartmentShift.DepartmentId)
            cmdMax.Parameters.AddWithValue("@FromDate", objCompanyDepartmentShift.FromDate.Date)
            Dim ObjDataReader As OleDbDataReader
            ObjDataReader = MyExecuteReader(cmdMax)
            ' If no row is read, CompanyDepartmentShiftId keeps whatever value it had.
            If (ObjDataReader.Read = True) Then
                objCompanyDepartmentShift.CompanyDepartmentShiftId = ObjDataReader(0)
            End If

            Exit Sub
        Catch ex As Exception
            objError.Message = ex.Message
            Exit Sub
        Finally
            Call UnloadDB()
        End Try

    End Sub
#End Region
#Region "Update"
    ''' <summary>
    ''' Rewrites every column of the row chosen by CompanyDepartmentShiftId. Validation skips this
    ''' id, so the row is not trimmed or deleted against its own new range.
    ''' </summary>
    Public Shared Sub UpdateCompanyDepartmentShift(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)
        objError.Message = ValidateCompanyDepartmentShift(objCompanyDepartmentShift)
        If (objError.Message <> "") Then
            Exit Sub
        End If

        Try
            Call setupDB()
            ' If no row has this id, the statement changes nothing and no error is set.
            Dim cmd As New OleDb.OleDbCommand("Update CompanyDepartmentShifts set CompanyId='" & objCompanyDepartmentShift.CompanyId & "',DepartmentId='" & objCompanyDepartmentShift.DepartmentId & "',FromDate='" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "',ToDate='" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "',ShiftId='" & objCompanyDepartmentShift.ShiftId & "',ShiftType=?,LastModifiedDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' where CompanyDepartmentShiftId=  " & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
            cmd.Parameters.AddWithValue("@ShiftType", objCompanyDepartmentShift.ShiftType & "")
            Call MyExecuteNonQuery(cmd)
            Exit Sub
        Catch ex As Exception
            objError.Message = ex.Message

            Exit Sub
        Finally
            Call UnloadDB()
        End Try
    End Sub
#End Region


#Region "Get Details"
    ''' <summary>
    ''' ObjCompanyIdList is placed inside IN(...) unchanged, so it must already be a comma-separated
    ''' id list such as "1,4". Rows come from the vw_CompanyDepartmentShifts query, used here as a
    ''' subquery, in ascending order of FromDate and then ToDate.
    ''' </summary>
    Public Shared Sub GetCompanyDepartmentShiftList(ByRef ObjDataview As DataView, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
        Dim ObjDataSet As DataSet
        Try
            Call setupDB()
            Dim cmd As New OleDb.OleDbCommand
            cmd.CommandText = "select * from  ( " & vw_CompanyDepartmentShifts & " )  a  where CompanyId In(" & ObjCompanyIdList & ") order by FromDate,ToDate "
            ObjDataSet = New DataSet
            Call MyFill(cmd, ObjDataSet)
            ObjDataview = ObjDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Fills the passed object from the row that matches its CompanyDepartmentShiftId. If no row
    ''' matches, the object is left as it was and no error is set.
    ''' </summary>
    Public Shared Sub GetCompanyDepartmentShiftDetailsById(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)
        Try
            Call setupDB()
            Dim ObjDataReader As OleDbDataReader
            Dim cmd As New OleDb.OleDbCommand
            cmd.CommandText = "select * from CompanyDepartmentShifts where CompanyDepartmentShiftId= " & objCompanyDepartmentShift.CompanyDepartmentShiftId & " "
            ObjDataReader = MyExecuteReader(cmd)
            If (ObjDataReader.Read = True) Then
                objCompanyDepartmentShift.DepartmentId = CInt(CStr(ObjDataReader.Item("DepartmentId")))
                objCompanyDepartmentShift.CompanyId = CInt(CStr(ObjDataReader.Item("CompanyId")))
                objCompanyDepartmentShift.FromDate = CDate(CStr(ObjDataReader.Item("FromDate")))
                objCompanyDepartmentShift.ToDate = CDate(CStr(ObjDataReader.Item("ToDate")))
                objCompanyDepartmentShift.ShiftId = CInt(CStr(ObjDataReader.Item("ShiftId")))
                objCompanyDepartmentShift.ShiftType = CStr(ObjDataReader.Item("ShiftType"))
                objCompanyDepartmentShift.ModifiedDate = CDate(CStr(ObjDataReader.Item("LastModifiedDate")))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Works like GetCompanyDepartmentShiftList, but adds FilterExperession as a raw SQL condition
    ''' and returns the newest ranges first. The filter is joined directly to "order by", so it must
    ''' end in a space or a closing parenthesis.
    ''' </summary>
    Public Shared Sub GetDepartmentDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As ErrorObj)
        Dim ObjDataSet As DataSet
        Try
            Call setupDB()
            Dim cmd As New OleDb.OleDbCommand
            cmd.CommandText = "select * from  ( " & vw_CompanyDepartmentShifts & " )  a  where CompanyId In(" & ObjCompanyIdList & ") and " & FilterExperession & "order by FromDate Desc,ToDate Desc"
            ObjDataSet = New DataSet
            Call MyFill(cmd, ObjDataSet)
            objdataview = ObjDataSet.Tables(0).DefaultView
        Catch ex As Exception

            objError.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' A range where ToDate equals FromDate passes, giving a one-day range. The validation is not
    ''' read-only, because the delegated check changes other rows.
    ''' </summary>
    Public Shared Function ValidateCompanyDepartmentShift(ByVal objCompanyDepartmentShift As CompanyDepartmentShift) As String
        If objCompanyDepartmentShift.ToDate < objCompanyDepartmentShift.FromDate Then
            Return "ToDate Should be greater than FromDate."
        End If

        Return CheckCompanyDepartmentShift(objCompanyDepartmentShift)
    End Function
    ''' <summary>
    ''' Clears the new range F..T for the same company and department in four passes, always
    ''' skipping the object's own id. The examples below use F = 10 Mar and T = 20 Mar. Each pass
    ''' works on the table as the earlier passes left it.
    ''' </summary>
    Public Shared Function CheckCompanyDepartmentShift(ByVal objCompanyDepartmentShift As CompanyDepartmentShift) As String
        Try
            Call setupDB()
            Dim ObjDatareader As OleDbDataReader
            Dim ObjmaxCompanyDepartmentShifId As Integer
            ObjmaxCompanyDepartmentShifId = 0
            'Which Shift is Inside the Current Range Delete it.
            Dim TempCmds1 As New OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where FromDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "# and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
            ' Pass one deletes any row lying wholly inside F..T, for example 12–15 Mar. Rows that
            ' start on F and end by T are removed here, so they do not reach the later passes.
            ObjDatareader = MyExecuteReader(TempCmds1)
            While (ObjDatareader.Read = True)
                Dim TempCmds2 As New OleDbCommand("Delete From CompanyDepartmentShifts Where CompanyDepartmentShiftId=" & CInt(ObjDatareader.Item("CompanyDepartmentShiftId")))
                MyExecuteNonQuery(TempCmds2)
            End While
            'Which Start Date are  Inside the Current Range change the Rang & Insert New Shift.
            Dim TempCmds As New OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where ToDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <= #" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "# and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & "and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
            ' Pass two catches rows that start on or before F and end inside the range. Each one
            ' is cut to end on F−1, so 1–15 Mar becomes 1–9 Mar.
            ObjDatareader = MyExecuteReader(TempCmds)

            While (ObjDatareader.Read = True)
                Dim TempCmds2 As New OleDbCommand("Update CompanyDepartmentShifts set ToDate= '" & (DateAdd(DateInterval.Day, -1, objCompanyDepartmentShift.FromDate)).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(ObjDatareader.Item("CompanyDepartmentShiftId")))
                MyExecuteNonQuery(TempCmds2)

            End While
            'Which End Date are  Inside the Current Range change the Rang & Insert New Shift.
            Dim TempCmds4 As New OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where FromDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "#  and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & "and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
            ' Pass three catches rows that start inside F..T and end after T. Each one is moved to
            ' start on T+1, so 15–31 Mar becomes 21–31 Mar.
            ObjDatareader = MyExecuteReader(TempCmds4)

            While (ObjDatareader.Read = True)
                Dim TempCmds5 As New OleDbCommand("Update CompanyDepartmentShifts set FromDate= '" & (DateAdd(DateInterval.Day, 1, objCompanyDepartmentShift.ToDate)).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(ObjDatareader.Item("CompanyDepartmentShiftId")))
                MyExecuteNonQuery(TempCmds5)

            End While
            ' Pass four catches rows that cover the whole range. Each one is split into two pieces
            ' with the same shift, so 1–31 Mar becomes 1–9 Mar plus a new row for 21–31 Mar.
            Dim TempCmds3 As New OleDbCommand("Select CompanyDepartmentShiftId,ToDate,ShiftId,ShiftType From CompanyDepartmentShifts Where FromDate  <= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  >=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "#  and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & "and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
            ObjDatareader = MyExecuteReader(TempCmds3)
            Dim td As String

            While (ObjDatareader.Read = True)
                ' td saves the row's original end date before the update below shortens that row.
                td = CDate(ObjDatareader.Item("ToDate")).ToString("yyyy-MM-dd")
                ' The new tail row copies ShiftId and ShiftType from the spanning row. Its
                ' LastModifiedDate holds only the date, unlike the other writes.
                Dim TempCmds6 As New OleDbCommand("Insert into CompanyDepartmentShifts(CompanyId,DepartmentId,FromDate,ToDate,ShiftId,ShiftType,LastModifiedDate) values('" & objCompanyDepartmentShift.CompanyId & "','" & objCompanyDepartmentShift.DepartmentId & "','" & (DateAdd(DateInterval.Day, 1, objCompanyDepartmentShift.ToDate)).ToString("yyyy-MM-dd") & "','" & td & "','" & ObjDatareader.Item("ShiftId") & "',?,'" & Now.ToString("yyyy-MM-dd") & "')")
                TempCmds6.Parameters.AddWithValue("@ShiftType", ObjDatareader.Item("ShiftType") & "")
                MyExecuteNonQuery(TempCmds6)

                ' The original row is trimmed only after its tail copy is inserted, so the tail
                ' still gets the old end date saved in td.
                Dim TempCmds5 As New OleDbCommand("Update CompanyDepartmentShifts set ToDate= '" & (DateAdd(DateInterval.Day, -1, objCompanyDepartmentShift.FromDate)).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(ObjDatareader.Item("CompanyDepartmentShiftId")))
                MyExecuteNonQuery(TempCmds5)
            End While
            ' An empty string tells callers the check succeeded. If an exception occurs, its
            ' message is returned instead, and the passes already run stay applied.
            Return ""

        Catch ex As Exception
            Return ex.Message
        Finally
            Call UnloadDB()
        End Try

    End Function

#Region "delete records"
    ''' <summary>
    ''' Deletes one row per list element, each with its own statement. An empty list does nothing.
    ''' Each element is placed into the SQL text as-is, so it must be a numeric id. On an error,
    ''' rows already deleted stay deleted and the remaining ids are skipped.
    ''' </summary>
    Public Shared Sub DeleteCompanyDepartmentShift(ByRef arrCompanyDepartmentShiftId As ArrayList, ByRef objError As ErrorObj)
        Try
            Call setupDB()
            Dim cnt As Integer
            Dim cmd As OleDb.OleDbCommand
            For cnt = 0 To arrCompanyDepartmentShiftId.Count - 1
                cmd = New OleDb.OleDbCommand("Delete  From CompanyDepartmentShifts where CompanyDepartmentShiftId= " & arrCompanyDepartmentShiftId(cnt) & "")
                Call MyExecuteNonQuery(cmd)
            Next
            Exit Sub
        Catch ex As Exception
            objError.Message = ex.Message
            Exit Sub
        Finally
            Call UnloadDB()
        End Try
    End Sub
#End Region

End Class
End Namespace
