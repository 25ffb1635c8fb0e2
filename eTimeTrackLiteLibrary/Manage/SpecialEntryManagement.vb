Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities
Namespace Manage
Public Class SpecialEntryManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Inserts one row per item in objSpecialEntry.EmployeeList, all sharing the same type, dates,
    ''' duration and times. Before each insert, CheckSpecialEntry reshapes that employee's existing
    ''' rows. After the loop, objSpecialEntry.SpecialEntryId is set from the table. Failure is
    ''' reported through objError.Message, not by throwing.
    ''' </summary>
    Public Shared Sub AddSpecialEntry(ByVal objSpecialEntry As SpecialEntry, ByRef objError As ErrorObj)
        Try
            ' Validation runs once for the whole batch because every employee gets the same
            ' values; a non-empty message leaves before any row is written.
            objError.Message = ValidateSpecialEntry(objSpecialEntry)
            If objError.Message <> "" Then Exit Sub
            setupDB()
            Dim i As Integer = 0
            ' The loop stops when i equals the count, so an empty EmployeeList inserts nothing but
            ' still runs the max query below.
            Do Until objSpecialEntry.EmployeeList.Count = i
                ' At i = 0, 100, 200 and so on, the connection is cycled with UnloadDB(True) and
                ' setupDB. For 250 employees that happens three times, the first straight after
                ' the setupDB above.
                If i Mod 100 = 0 Then
                    UnloadDB(True)
                    setupDB()
                End If

                ' EmployeeId is overwritten with the current item because CheckSpecialEntry reads
                ' EmployeeId, not the list; after the loop it holds the last employee.
                objSpecialEntry.EmployeeId = objSpecialEntry.EmployeeList(i)
                ' A message from CheckSpecialEntry stops the batch at employee i; rows already
                ' inserted for earlier employees are left in place by this method.
                objError.Message = CheckSpecialEntry(objSpecialEntry)
                If objError.Message <> "" Then Exit Sub

                ' The placeholders are positional, so the thirteen AddTextParameter calls below
                ' must stay in the same order as this column list.
                Dim cmd As New OleDbCommand("Insert into SpecialEntries(SpecialType,EmployeeId,SpecialEntryStatus,FromDate,ToDate,Duration,BeginTime,EndTime,BeginTime2,EndTime2,IsApproved,ApprovedBy,Remarks) values(?,?,?,?,?,?,?,?,?,?,?,?,?)")
                AddTextParameter(cmd, objSpecialEntry.SpecialType)
                AddTextParameter(cmd, objSpecialEntry.EmployeeList(i))
                AddTextParameter(cmd, objSpecialEntry.SpecialStatus)
                ' Dates are sent as yyyy-MM-dd text, the same form CheckSpecialEntry uses in its
                ' date literals.
                AddTextParameter(cmd, objSpecialEntry.FromDate.ToString("yyyy-MM-dd"))
                AddTextParameter(cmd, objSpecialEntry.ToDate.ToString("yyyy-MM-dd"))
                AddTextParameter(cmd, objSpecialEntry.Duration)
                AddTextParameter(cmd, objSpecialEntry.BeginTime)
                AddTextParameter(cmd, objSpecialEntry.EndTime)
                AddTextParameter(cmd, objSpecialEntry.BeginTime2)
                AddTextParameter(cmd, objSpecialEntry.EndTime2)
                AddTextParameter(cmd, objSpecialEntry.IsApproved)
                AddTextParameter(cmd, objSpecialEntry.ApprovedBy)
                AddTextParameter(cmd, objSpecialEntry.Remarks)
                MyExecuteNonQuery(cmd)
                i += 1
            Loop

            ' The id reported back is the table's largest SpecialEntryId, read once after all
            ' inserts, not one id per employee.
            Dim cmd1 As New OleDbCommand("Select max(SpecialEntryId) From SpecialEntries")
            Dim rs As OleDbDataReader = MyExecuteReader(cmd1)
            If rs.Read Then
                objSpecialEntry.SpecialEntryId = rs(0)
            End If
        Catch objException As Exception
            objError.Message = objException.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Validates, then lets CheckSpecialEntry reshape the employee's other rows before overwriting
    ''' all thirteen columns of the row with this SpecialEntryId. CheckSpecialEntry excludes that
    ''' id, so the row being edited is never trimmed or deleted by its own check.
    ''' </summary>
    Public Shared Sub UpdateSpecialEntryById(ByVal objSpecialEntry As SpecialEntry, ByRef objError As ErrorObj)
        Try
            objError.Message = ValidateSpecialEntry(objSpecialEntry)
            If objError.Message <> "" Then Exit Sub
            setupDB()
            objError.Message = CheckSpecialEntry(objSpecialEntry)
            If objError.Message <> "" Then Exit Sub

            ' Only the thirteen values are parameters; the id is appended as text, so the
            ' parameter count and order must match the column list exactly.
            Dim cmd As New OleDbCommand("Update SpecialEntries set SpecialType=?,EmployeeId=?,SpecialEntryStatus=?,FromDate=?,ToDate=?,Duration=? ,BeginTime =?,EndTime =?,BeginTime2 =?,EndTime2 =?,IsApproved=?,ApprovedBy=?,Remarks=? where SpecialEntryId=" & objSpecialEntry.SpecialEntryId)
            AddTextParameter(cmd, objSpecialEntry.SpecialType)
            AddTextParameter(cmd, objSpecialEntry.EmployeeId)
            AddTextParameter(cmd, objSpecialEntry.SpecialStatus)
            AddTextParameter(cmd, objSpecialEntry.FromDate.ToString("yyyy-MM-dd"))
            AddTextParameter(cmd, objSpecialEntry.ToDate.ToString("yyyy-MM-dd"))
            AddTextParameter(cmd, objSpecialEntry.Duration)
            AddTextParameter(cmd, objSpecialEntry.BeginTime)
            AddTextParameter(cmd, objSpecialEntry.EndTime)
            AddTextParameter(cmd, objSpecialEntry.BeginTime2)
            AddTextParameter(cmd, objSpecialEntry.EndTime2)
            AddTextParameter(cmd, objSpecialEntry.IsApproved)
            AddTextParameter(cmd, objSpecialEntry.ApprovedBy)
            AddTextParameter(cmd, objSpecialEntry.Remarks)
            MyExecuteNonQuery(cmd)
        Catch objException As Exception
            objError.Message = objException.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first failing message, or "" when everything passes, without touching the
    ''' database. The checks run in order: date range, duration, required first time pair, parseable
    ''' times, then overlap between the two pairs.
    ''' </summary>
    Public Shared Function ValidateSpecialEntry(ByVal objSpecialEntry As SpecialEntry) As String
        Dim Time1 As Date
        Dim Time2 As Date
        Dim Time3 As Date
        Dim Time4 As Date
        ' Equal dates pass, so a one-day entry is allowed.
        If objSpecialEntry.ToDate < objSpecialEntry.FromDate Then
            Return "ToDate Should be greater than FromDate."
        End If

        If objSpecialEntry.Duration = "" Then
            Return "Please enter Duration."
        Else
            If CommonFunctions.ValidateNumeric(objSpecialEntry.Duration) = False Then
                Return "Duration Should be Numeric only."
            End If

        End If


        ' A value that collapses to one space after removing " :" counts as missing; for example "
        ' : " becomes " ". A truly empty string is not caught here, but it fails CDate below.
        If objSpecialEntry.BeginTime.Replace(" :", "") = " " Then
            Return "Please enter Begin Time. "
        End If
        If objSpecialEntry.EndTime.Replace(" :", "") = " " Then
            Return "Please enter End Time. "
        End If
        Try
            ' The first CDate checks that the text parses on its own. The second anchors it to
            ' today, so Time1 to Time4 share one day and differ only by time of day; for example,
            ' "22:00" becomes today at 22:00.
            Time1 = CDate(objSpecialEntry.BeginTime)
            Time1 = CDate(Now.ToString("yyyy-MM-dd ") & objSpecialEntry.BeginTime)
        Catch objException As Exception
            Return "Please enter valid Begin Time1."

        End Try
        Try
            Time2 = CDate(objSpecialEntry.EndTime)
            Time2 = CDate(Now.ToString("yyyy-MM-dd ") & objSpecialEntry.EndTime)
        Catch objException As Exception
            Return "Please enter valid End Time1. "

        End Try
        ' The second pair is optional, so BeginTime2 is parsed only when it is non-blank.
        If Trim(objSpecialEntry.BeginTime2) <> "" Then
            Try
                Time3 = CDate(objSpecialEntry.BeginTime2)
                Time3 = CDate(Now.ToString("yyyy-MM-dd ") & objSpecialEntry.BeginTime2)
            Catch objException As Exception
                Return "Please enter valid Begin Time2."

            End Try
        End If
        ' EndTime2 is parsed when either second-pair field is filled, so a BeginTime2 without an
        ' EndTime2 fails here with the End Time2 message.
        If Trim(objSpecialEntry.BeginTime2) <> "" Or Trim(objSpecialEntry.EndTime2) <> "" Then
            Try
                Time4 = CDate(objSpecialEntry.EndTime2)
                Time4 = CDate(Now.ToString("yyyy-MM-dd ") & objSpecialEntry.EndTime2)
            Catch objException As Exception
                Return "Please enter valid End Time2. "
            End Try
        End If
        ' An overnight range moves its end to the next day. For example, 22:00 to 06:00 becomes
        ' today 22:00 to tomorrow 06:00, eight hours apart.
        If Time1 > Time2 Then
            Time2 = DateAdd(DateInterval.Day, 1, Time2)
        End If
        ' When both second-pair fields are blank, Time3 and Time4 keep their equal default values,
        ' so no shift happens and neither overlap test below can fire.
        If Time3 > Time4 Then
            Time4 = DateAdd(DateInterval.Day, 1, Time4)
        End If
        ' The comparisons are strict, so touching boundaries pass. For example, 09:00–13:00 with a
        ' second begin of 13:00 passes, but a second begin of 12:00 is rejected.
        If (Time3 < Time2) And (Time3 > Time1) Then
            Return "Begin Time2 should not be in between Begin time1 and End Time1 "
        End If
        ' This is the mirror test: the first begin may not fall strictly inside the second range.
        If (Time1 < Time4) And (Time1 > Time3) Then
            Return "Begin Time1 should not be in between Begin time2 and End Time2 "
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Issues one DELETE per id, with each id concatenated into the SQL; an empty list runs
    ''' nothing. On an exception a fresh ErrorObj is assigned to the ByRef argument, and deletions
    ''' that already ran stay done.
    ''' </summary>
    Public Shared Sub DeleteSpecialEntryById(ByVal arrSpecialEntryId As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim i As Integer = 0
            While arrSpecialEntryId.Count > i
                Dim cmd As New OleDbCommand("Delete From SpecialEntries where SpecialEntryId= " & arrSpecialEntryId(i) & "")
                MyExecuteNonQuery(cmd)
                i += 1
            End While
        Catch objException As Exception
            objError = New ErrorObj
            objError.Message = objException.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the passed object from the row matching its SpecialEntryId. If no row matches, the
    ''' object is left unchanged and no error is set.
    ''' </summary>
    Public Shared Sub GetSpecialEntryDetailsById(ByRef objSpecialEntry As SpecialEntry, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim objDr As OleDbDataReader
            Dim cmd As New OleDbCommand
            cmd.CommandText = "select * from SpecialEntries where SpecialEntryId= " & objSpecialEntry.SpecialEntryId & ""
            objDr = MyExecuteReader(cmd)

            If objDr.Read Then
                ' The stored value goes through CStr and then CDate before it is assigned.
                objSpecialEntry.FromDate = CDate(CStr(objDr("FromDate")))
                objSpecialEntry.ToDate = CDate(CStr(objDr("ToDate")))
                objSpecialEntry.EmployeeId = objDr("EmployeeId")
                objSpecialEntry.Remarks = objDr("Remarks")
                objSpecialEntry.SpecialType = objDr("SpecialType")
                objSpecialEntry.SpecialStatus = objDr("SpecialEntryStatus")
                objSpecialEntry.IsApproved = CInt(objDr("IsApproved"))
                objSpecialEntry.ApprovedBy = objDr("ApprovedBy")
                objSpecialEntry.Duration = objDr("Duration")
                objSpecialEntry.BeginTime = objDr("BeginTime")
                objSpecialEntry.EndTime = objDr("Endtime")
                objSpecialEntry.BeginTime2 = objDr("BeginTime2")
                objSpecialEntry.EndTime2 = objDr("Endtime2")
            End If

        Catch objException As Exception
            objError.Message = objException.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' The text of vw_SpecialEntries is wrapped as subquery a. ObjCompanyIdList is inserted
    ''' verbatim, so it must already be a valid IN list such as "1,2,3". The result is the default
    ''' view of the first table filled.
    ''' </summary>
    Public Shared Sub GetSpecialEntryDetails(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim cmd As New OleDbCommand
            cmd.CommandText = "select * from  ( " & vw_SpecialEntries & " )  a   where CompanyId In(" & ObjCompanyIdList & ")"
            Dim objDs As New DataSet
            MyFill(cmd, objDs)
            objdataview = objDs.Tables(0).DefaultView
        Catch objException As Exception
            objError.Message = objException.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' FilterExperession is inserted verbatim as an extra WHERE condition, so it must be a complete
    ''' condition. AscDesc is appended straight after StringCode, so it needs its leading space; the
    ''' default " asc" has one. FromDate and ToDate always sort descending.
    ''' </summary>
    Public Shared Sub GetSpecialEntryDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Try
            setupDB()
            Dim cmd As New OleDbCommand
            ' CInt(False) is 0, so when AccessI is False only rows whose CompanyIsVisible is not 0
            ' are returned; when True, no visibility filter applies.
            If AccessI = False Then
                cmd.CommandText = "select * from  ( " & vw_SpecialEntries & " )  a  where CompanyId In(" & ObjCompanyIdList & ") And CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession & " order by  FromDate Desc, Todate Desc,StringCode" & AscDesc & " ,NumericCode " & AscDesc
            Else
                cmd.CommandText = "select * from  ( " & vw_SpecialEntries & " )  a  where CompanyId In(" & ObjCompanyIdList & ") And " & FilterExperession & " order by FromDate Desc, Todate Desc, StringCode" & AscDesc & " ,NumericCode " & AscDesc
            End If
            Dim objDs As New DataSet
            MyFill(cmd, objDs)
            objdataview = objDs.Tables(0).DefaultView
        Catch objException As Exception
            objError.Message = objException.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Reshapes the same employee's other rows (SpecialEntryId not equal to this entry's) around
    ''' FromDate..ToDate in four passes. It returns "" or the exception text. It opens no connection
    ''' itself, so callers run setupDB first.
    ''' </summary>
    Public Shared Function CheckSpecialEntry(ByVal objSpecialEntry As SpecialEntry) As String
        Try
            Dim i As Integer = 0
            Dim cmdToDelete As OleDbCommand
            Dim ToDelete As OleDbDataReader
            Dim cmdFindGreat3 As OleDbCommand
            Dim cmdDelete As OleDbCommand
            Dim cmdUpdateToDate As OleDbCommand
            Dim Strnewdate As String
            Dim cmdUpdateFromDate As OleDbCommand


            ' Pass 1 deletes rows lying wholly inside the new range, bounds inclusive, but only
            ' rows of the same SpecialType. The later passes do not filter by type. EmployeeId is
            ' appended unquoted, while quotes in SpecialType are doubled.
            cmdToDelete = New OleDbCommand("Select SpecialEntryId From SpecialEntries " & "Where FromDate  >= #" & objSpecialEntry.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <=#" & objSpecialEntry.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objSpecialEntry.EmployeeId & " and SpecialType='" & Replace(objSpecialEntry.SpecialType, "'", "''") & "' and SpecialEntryId<>" & objSpecialEntry.SpecialEntryId & "")
            ToDelete = MyExecuteReader(cmdToDelete)
            While ToDelete.Read
                ' Each DELETE runs while the reader on the select above is still open.
                cmdDelete = New OleDbCommand("Delete From SpecialEntries Where SpecialEntryId=" & CInt(ToDelete("SpecialEntryId")))
                MyExecuteNonQuery(cmdDelete)
            End While
            ToDelete.Close()

            ' Pass 2 trims rows that start before FromDate and end inside the range by setting
            ' ToDate to FromDate minus one day. For example, existing days 1–10 against new days
            ' 5–15 become days 1–4, and an existing 1–5 also becomes 1–4.
            cmdToDelete = New OleDbCommand("Select SpecialEntryId From SpecialEntries " & "Where ToDate  >= #" & objSpecialEntry.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <#" & objSpecialEntry.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <= #" & objSpecialEntry.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objSpecialEntry.EmployeeId & " and SpecialEntryId<>" & objSpecialEntry.SpecialEntryId & "")
            ToDelete = MyExecuteReader(cmdToDelete)
            While ToDelete.Read
                cmdUpdateToDate = New OleDbCommand("Update SpecialEntries set ToDate= '" & DateAdd(DateInterval.Day, -1, objSpecialEntry.FromDate).ToString("yyyy-MM-dd") & "' Where SpecialEntryId=" & CInt(ToDelete("SpecialEntryId")))
                MyExecuteNonQuery(cmdUpdateToDate)
            End While
            ToDelete.Close()
            ' Pass 3 trims rows that start inside the range and end after ToDate by setting
            ' FromDate to ToDate plus one day. For example, existing days 12–20 against new days
            ' 5–15 become days 16–20.
            cmdToDelete = New OleDbCommand("Select SpecialEntryId From SpecialEntries " & "Where FromDate  >= #" & objSpecialEntry.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objSpecialEntry.ToDate.ToString("yyyy-MM-dd") & "# and ToDate  >#" & objSpecialEntry.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=" & objSpecialEntry.EmployeeId & " and SpecialEntryId<>" & objSpecialEntry.SpecialEntryId & "")
            ToDelete = MyExecuteReader(cmdToDelete)
            While ToDelete.Read

                cmdUpdateFromDate = New OleDbCommand("Update SpecialEntries set FromDate= '" & DateAdd(DateInterval.Day, 1, objSpecialEntry.ToDate).ToString("yyyy-MM-dd") & "' Where SpecialEntryId=" & CInt(ToDelete("SpecialEntryId")))
                MyExecuteNonQuery(cmdUpdateFromDate)
            End While
            ToDelete.Close()


            ' Pass 4 splits rows that extend past both ends of the new range. It inserts a copy
            ' from ToDate plus one day to the old end, then cuts the original to end at FromDate
            ' minus one. For example, existing days 1–30 against new days 10–15 become days 1–9
            ' and 16–30.
            cmdToDelete = New OleDbCommand("Select SpecialEntryId,ToDate,SpecialType,BeginTime,EndTime,EndTime2,BeginTime2,IsApproved,ApprovedBy,SpecialEntryStatus,Duration,Remarks From SpecialEntries" & " Where FromDate  < #" & objSpecialEntry.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  >#" & objSpecialEntry.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=" & objSpecialEntry.EmployeeId & " and SpecialEntryId<>" & objSpecialEntry.SpecialEntryId & "")
            ToDelete = MyExecuteReader(cmdToDelete)
            While ToDelete.Read


                Strnewdate = CDate(ToDelete("ToDate")).ToString("yyyy-MM-dd")
                cmdFindGreat3 = New OleDbCommand("Insert into SpecialEntries(SpecialType,EmployeeId,SpecialEntryStatus,FromDate,ToDate,Duration,BeginTime,EndTime,BeginTime2,EndTime2,IsApproved,ApprovedBy,Remarks) values(?,?,?,?,?,?,?,?,?,?,?,?,?)")
                AddTextParameter(cmdFindGreat3, ToDelete("SpecialType"))
                ' The new entry's EmployeeId equals the existing row's, because the WHERE clause
                ' matched on it.
                AddTextParameter(cmdFindGreat3, objSpecialEntry.EmployeeId)
                AddTextParameter(cmdFindGreat3, ToDelete("SpecialEntryStatus"))
                AddTextParameter(cmdFindGreat3, DateAdd(DateInterval.Day, 1, objSpecialEntry.ToDate).ToString("yyyy-MM-dd"))
                AddTextParameter(cmdFindGreat3, Strnewdate)
                AddTextParameter(cmdFindGreat3, ToDelete("Duration"))
                AddTextParameter(cmdFindGreat3, ToDelete("BeginTime"))
                AddTextParameter(cmdFindGreat3, ToDelete("EndTime"))
                AddTextParameter(cmdFindGreat3, ToDelete("BeginTime2"))
                AddTextParameter(cmdFindGreat3, ToDelete("EndTime2"))
                AddTextParameter(cmdFindGreat3, CInt(ToDelete("IsApproved")))
                AddTextParameter(cmdFindGreat3, ToDelete("ApprovedBy"))
                AddTextParameter(cmdFindGreat3, ToDelete("Remarks"))
                MyExecuteNonQuery(cmdFindGreat3)


                cmdUpdateToDate = New OleDbCommand("Update SpecialEntries set ToDate= '" & DateAdd(DateInterval.Day, -1, objSpecialEntry.FromDate).ToString("yyyy-MM-dd") & "' Where SpecialEntryId=" & CInt(ToDelete("SpecialEntryId")))
                MyExecuteNonQuery(cmdUpdateToDate)
            End While
            ToDelete.Close()



        Catch objException As Exception
            Return objException.Message
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' OleDb binds "?" parameters by position. Nothing and DBNull become an empty string, and every
    ''' other value goes through CStr, so all columns, including IsApproved and the dates, are sent
    ''' as text; for example, IsApproved 1 is sent as "1".
    ''' </summary>
    Private Shared Sub AddTextParameter(ByVal cmd As OleDbCommand, ByVal value As Object)
        If value Is Nothing OrElse IsDBNull(value) Then
            cmd.Parameters.AddWithValue("?", "")
        Else
            cmd.Parameters.AddWithValue("?", CStr(value))
        End If
    End Sub
End Class
End Namespace
