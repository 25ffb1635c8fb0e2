#Region "Imports"
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
#End Region
Namespace Manage
''' <summary>
''' Shift calendars are rows of the Shifts table whose ShiftType is 'ShiftCalendar', and their
''' ShiftId serves as the ShiftCalendarId, while the dates each calendar assigns to a shift live in
''' ShiftCalendarShifts. Every database method calls setupDB and then UnloadDB(False) in Finally, so
''' the unload runs on success, on an exception and on a Return inside Try. Errors go into
''' objError.Message instead of being thrown.
''' </summary>
Public Class ShiftCalendarManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Validation runs before any database work, so a rejected calendar returns with the validation
    ''' message and nothing is inserted. On success the new id is written back into
    ''' objShiftCalendar.ShiftCalendarId.
    ''' </summary>
    Public Shared Sub AddShiftCalendar(ByRef objShiftCalendar As Master.ShiftCalendar, ByRef objError As Data.Common.ErrorObj)
        objError.Message = ValidateShiftCalendar(objShiftCalendar)
        If (objError.Message <> "") Then Exit Sub

        Dim cmdData As OleDb.OleDbDataReader
        Dim cmdExe As OleDb.OleDbCommand
        Dim cmd As OleDb.OleDbCommand
        Try
            setupDB()
            ' OleDb binds ? placeholders by position, so the AddWithValue calls must stay in the
            ' same order as the column list.
            cmd = New OleDb.OleDbCommand("Insert into Shifts(ShiftFName,ShiftSName,ShiftType) values(?,?,?)")
            cmd.Parameters.AddWithValue("?", Trim(objShiftCalendar.ShiftCalendarFullName))
            cmd.Parameters.AddWithValue("?", Trim(objShiftCalendar.ShiftCalendarShortName))
            cmd.Parameters.AddWithValue("?", Trim(objShiftCalendar.ShiftType))
            MyExecuteNonQuery(cmd)
            ' The new row's id is taken as the highest ShiftId in the table. If the reader returns
            ' no row, the id on the object is left unchanged.
            cmdExe = New OleDb.OleDbCommand("Select max(ShiftId) From Shifts")
            cmdData = MyExecuteReader(cmdExe)

            If (cmdData.Read()) Then
                objShiftCalendar.ShiftCalendarId = cmdData.Item(0)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' This has the same validation gate as AddShiftCalendar. An id that matches no row changes
    ''' nothing and sets no message.
    ''' </summary>
    Public Shared Sub UpdateShiftCalendar(ByRef objShiftCalendar As Master.ShiftCalendar, ByRef objError As Data.Common.ErrorObj)
        Dim cmdExe As OleDb.OleDbCommand
        objError.Message = ValidateShiftCalendar(objShiftCalendar)
        If (objError.Message <> "") Then Exit Sub
        Try
            setupDB()
            ' Only the three values are parameters, bound in the order ShiftFName, ShiftSName,
            ' ShiftType. The id is appended as text to the where clause.
            cmdExe = New OleDb.OleDbCommand("Update Shifts set ShiftFName=?,ShiftSName=?,ShiftType=?" & " where ShiftId=" & objShiftCalendar.ShiftCalendarId.ToString)
            cmdExe.Parameters.AddWithValue("?", Trim(objShiftCalendar.ShiftCalendarFullName))
            cmdExe.Parameters.AddWithValue("?", Trim(objShiftCalendar.ShiftCalendarShortName))
            cmdExe.Parameters.AddWithValue("?", Trim(objShiftCalendar.ShiftType))
            MyExecuteNonQuery(cmdExe)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletion is refused, as a message rather than an exception, while any department shift or
    ''' employee shift still points at this ShiftId. Otherwise the Shifts row is kept but set to
    ''' RecordStatus=0, which hides it from the getters that filter on RecordStatus=1. Its dated
    ''' rows in ShiftCalendarShifts are removed outright.
    ''' </summary>
    Public Shared Sub DeleteShiftCalendarbyId(ByRef ShiftCalendarId As Integer, ByRef objError As Data.Common.ErrorObj)

        Dim cmdData As OleDb.OleDbDataReader
        Dim cmdExe1 As OleDb.OleDbCommand
        Dim cmdExe As OleDb.OleDbCommand
        Dim cmdExe2 As OleDb.OleDbCommand
        Try
            setupDB()
            cmdExe1 = New OleDb.OleDbCommand("select 1 as DepartmentShiftStatus From CompanyDepartmentShifts where ShiftId= " & ShiftCalendarId & "")
            cmdData = MyExecuteReader(cmdExe1)

            If (cmdData.Read()) Then
                objError.Message = "You Can't delete.Department Shift exists for selected ShiftCalendar."

            Else
                cmdExe2 = New OleDb.OleDbCommand("select 2 as EmployeeShiftStatus From EmployeeShift where ShiftId= " & ShiftCalendarId & "")
                cmdData = MyExecuteReader(cmdExe2)

                If (cmdData.Read()) Then
                    objError.Message = "You Can't delete as EmployeeShift exists for  selected Shift."
                Else

                    cmdExe = New OleDb.OleDbCommand("Update Shifts set RecordStatus=0 where ShiftId= " & ShiftCalendarId & "")
                    MyExecuteNonQuery(cmdExe)

                    Dim cmdExe12 As OleDb.OleDbCommand
                    cmdExe12 = New OleDb.OleDbCommand("Delete From ShiftCalendarShifts where ShiftCalendarId= " & ShiftCalendarId & "")
                    MyExecuteNonQuery(cmdExe12)
                End If
            End If

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' This removes one ShiftCalendarShifts row per date in Shiftdatelist, where every date must be
    ''' followed by a comma. For example, "d1,d2," splits into three parts, the loop runs while the
    ''' index is below 2, and d1 and d2 are deleted. An empty list splits into one part and deletes
    ''' nothing.
    ''' </summary>
    Public Shared Sub DeleteShiftCalendarShiftsbyId(ByVal objShiftCalendar As Master.ShiftCalendar, ByRef objError As Data.Common.ErrorObj)

        Dim daterecord As DateTime
        Dim cmdExe As OleDb.OleDbCommand
        Try
            setupDB()
            Dim strdatelist As String
            strdatelist = objShiftCalendar.Shiftdatelist
            Dim dateiteration As Integer = 0
            While (dateiteration < strdatelist.Split(",").Length - 1)
                ' CType converts the text using the current culture's date format. A part that
                ' cannot be converted throws, the loop stops there and the message lands in
                ' objError.
                daterecord = CType(strdatelist.Split(",")(dateiteration), Date)
                ' Writing the date as yyyy-MM-dd between # signs keeps the SQL literal independent
                ' of the culture used for parsing above.
                cmdExe = New OleDb.OleDbCommand("Delete  From ShiftCalendarShifts where ShiftCalendarId= " & objShiftCalendar.ShiftCalendarId.ToString & " and Shiftdate= #" & daterecord.ToString("yyyy-MM-dd") & "# ")
                MyExecuteNonQuery(cmdExe)
                dateiteration = dateiteration + 1
            End While
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' The result is the default view of the first table: active 'ShiftCalendar' rows sorted by
    ''' short name. On an exception, ObjDataview keeps whatever the caller passed in.
    ''' </summary>
    Public Shared Sub GetShiftCalendarDetails(ByRef ObjDataview As DataView, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim cmdExe As OleDb.OleDbCommand = New OleDb.OleDbCommand

            cmdExe.CommandText = "select * from Shifts where RecordStatus=1 and  ShiftType= 'ShiftCalendar' order by ShiftSName "

            Dim objDataSet As DataSet = New DataSet
            MyFill(cmdExe, objDataSet)
            ObjDataview = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Only the two names are filled, and only when an active row with this id exists. A missing or
    ''' inactive id leaves the object unchanged and objError empty. ShiftType is not checked here.
    ''' </summary>
    Public Shared Sub GetShiftCalendarDetailsById(ByRef objShiftCalendar As Master.ShiftCalendar, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim cmdData As OleDb.OleDbDataReader
            Dim cmdExe As OleDb.OleDbCommand = New OleDb.OleDbCommand

            cmdExe.CommandText = "select * from Shifts where RecordStatus = 1 and ShiftId= " & objShiftCalendar.ShiftCalendarId & " "
            cmdData = MyExecuteReader(cmdExe)
            If (cmdData.Read()) Then

                objShiftCalendar.ShiftCalendarFullName = cmdData.Item("ShiftFName")
                objShiftCalendar.ShiftCalendarShortName = cmdData.Item("ShiftSName")
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' This assigns objShiftCalendar.ShiftId to each date in Shiftdatelist, which uses the same
    ''' trailing-comma format as DeleteShiftCalendarShiftsbyId: "d1,d2," gives two dates.
    ''' </summary>
    Public Shared Sub AddShiftCalendarShifts(ByVal objShiftCalendar As Master.ShiftCalendar, ByRef objError As Data.Common.ErrorObj)

        Try
            setupDB()
            Dim daterecord As DateTime
            Dim CmdExe As OleDb.OleDbCommand
            Dim CmdExe1 As OleDb.OleDbCommand
            Dim CmdExe2 As OleDb.OleDbCommand
            Dim CmdData As OleDb.OleDbDataReader
            Dim dateiteration As Integer = 0
            Dim shiftdatelist As String

            shiftdatelist = objShiftCalendar.Shiftdatelist

            While (dateiteration < shiftdatelist.Split(",").Length - 1)

                daterecord = CType(shiftdatelist.Split(",")(dateiteration), Date)
                CmdExe1 = New OleDb.OleDbCommand("select 1 as CheckStatus from ShiftCalendarShifts where ShiftCalendarId=" & objShiftCalendar.ShiftCalendarId.ToString & " and  ShiftDate=#" & daterecord.ToString("yyyy-MM-dd") & "#")
                CmdData = MyExecuteReader(CmdExe1)

                ' Deleting before inserting makes each date a replace. Running the call again for
                ' a date that already has an entry leaves one row for it, carrying the new
                ' ShiftId.
                CmdExe = New OleDb.OleDbCommand("Delete  From ShiftCalendarShifts where ShiftCalendarId= " & objShiftCalendar.ShiftCalendarId.ToString & " and Shiftdate= #" & daterecord.ToString("yyyy-MM-dd") & "# ")
                MyExecuteNonQuery(CmdExe)

                CmdExe2 = New OleDb.OleDbCommand("Insert into ShiftCalendarShifts(ShiftCalendarId,ShiftId,ShiftDate) values('" & objShiftCalendar.ShiftCalendarId.ToString & "','" & objShiftCalendar.ShiftId.ToString & "','" & daterecord.ToString("yyyy-MM-dd") & "')")
                MyExecuteNonQuery(CmdExe2)

                dateiteration = dateiteration + 1
            End While

        Catch ex As Exception

            objError.Message = ex.Message

        Finally
            UnloadDB(False)

        End Try
    End Sub

    ''' <summary>
    ''' Rows come from vw_ShiftCalendarShifts, wrapped as a subquery named a and filtered on the
    ''' calendar id. A dsSet of Nothing makes the method return unfilled and without a message.
    ''' </summary>
    Public Shared Sub GetShiftCalendarshifts(ByVal ShiftcalendarId As Integer, ByRef dsSet As DataSet, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim cmdExe As OleDb.OleDbCommand = New OleDb.OleDbCommand
            Dim dadapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter

            cmdExe.CommandType = CommandType.Text
            cmdExe.CommandText = "select * from  ( " & vw_ShiftCalendarShifts & " )  a  where  ShiftCalendarId= " & ShiftcalendarId.ToString

            dadapter.SelectCommand = cmdExe
            If dsSet Is Nothing Then
                Exit Sub
            End If

            MyFill(cmdExe, dsSet)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' FilterExpression is placed after where as raw SQL, so it must be a complete condition over
    ''' the columns of vw_ShiftCalendarShifts. Only the first row is read, and with no row ShiftId
    ''' keeps its incoming value.
    ''' </summary>
    Public Shared Sub GetShiftCalendarshiftsWithFilterExpression(ByRef ShiftId As Integer, ByVal FilterExpression As String, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim cmdData As OleDb.OleDbDataReader
            Dim cmdExe As OleDb.OleDbCommand = New OleDb.OleDbCommand

            cmdExe.CommandText = "select * from  ( " & vw_ShiftCalendarShifts & " )  a  where  " & FilterExpression
            cmdData = MyExecuteReader(cmdExe)
            If (cmdData.Read()) Then
                ShiftId = (cmdData.Item("ShiftId"))
            End If
            cmdData.Close()

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' The function returns "" when the calendar may be saved; otherwise it returns the message of
    ''' the first failing rule. The rules are checked in order: full name blank, full name over 50
    ''' characters, short name empty, short name over 50, special characters in either name, then a
    ''' name clash. Lengths are measured on the untrimmed text.
    ''' </summary>
    Public Shared Function ValidateShiftCalendar(ByVal objShiftCalendar As Master.ShiftCalendar) As String
        If Trim(objShiftCalendar.ShiftCalendarFullName) = "" Then
            Return "Please enter Shift Calendar  Name."

        ElseIf Len(objShiftCalendar.ShiftCalendarFullName) > 50 Then
            Return "Please enter Shift Calendar Name with less than 50 characters."

        ElseIf objShiftCalendar.ShiftCalendarShortName = "" Then
            Return "Please enter Short Name."

        ElseIf Len(objShiftCalendar.ShiftCalendarShortName) > 50 Then
            Return "Please enter Short Name with less than 50 characters."
        ElseIf CommonFunctions.CheckSpecialCharacters(objShiftCalendar.ShiftCalendarFullName) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        ElseIf CommonFunctions.CheckSpecialCharacters(objShiftCalendar.ShiftCalendarShortName) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        Else
            Dim cmdData As OleDb.OleDbDataReader
            Dim cmdExe As OleDb.OleDbCommand
            Try
                setupDB()

                ' A clash is an active 'ShiftCalendar' row whose full or short name equals either
                ' trimmed name. The calendar's own id is skipped so that an update does not clash
                ' with itself.
                cmdExe = New OleDb.OleDbCommand("Select ShiftId From Shifts Where  RecordStatus=1  and ShiftType='ShiftCalendar' and (ShiftFName=  '" & Trim(objShiftCalendar.ShiftCalendarFullName) & "' or ShiftSName=  '" & Trim(objShiftCalendar.ShiftCalendarShortName) & "') and ShiftId <> " & objShiftCalendar.ShiftCalendarId & "")
                cmdData = MyExecuteReader(cmdExe)
                If (cmdData.Read()) Then
                    Return "Shift Calendar Name or Short Name already exists"
                End If

            Catch ex As Exception
                ' A database exception becomes the returned message, so Add and Update stop with
                ' it just as for a rule failure.
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End If
    End Function
End Class
End Namespace
