Imports System.Web
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Configuration.ConfigurationSettings

Namespace Manage
''' <summary>
''' Shared routines that add, change, delete and read rows of the LeaveEntries table for one or many
''' employees. The add and update paths first reshape the same employee's other entries so that date
''' ranges do not overlap, then write the row. They inherit setupDB, UnloadDB and the MyExecute and
''' MyFill helpers from DatabaseConnection.
''' </summary>
Public Class LeaveEntryManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Values are bound to positional "?" placeholders, so the calls for one command must follow
    ''' the order of the "?" marks in its SQL. Concatenating with "" turns the value into text, and
    ''' Nothing becomes an empty string.
    ''' </summary>
    Private Shared Sub AddTextParameter(ByVal objOleDbCommand As OleDbCommand, ByVal Value As Object)
        Dim Text As String = "" & Value
        objOleDbCommand.Parameters.AddWithValue("?", Text)
    End Sub

    ''' <summary>
    ''' The days a leave of Days calendar days counts for: a half, a quarter or three quarters of them
    ''' for a HalfDay, QuarterDay or 3/4Day leave, all of them for any other status.
    ''' </summary>
    Private Shared Function LeaveDays(ByVal Days As Double, ByVal LeaveStatus As Object) As Double
        ' A 3-day QuarterDay leave counts 3 / 4 = 0.75 days, and a 4-day 3/4Day leave counts 3.
        If LeaveStatus = "HalfDay" Then
            Return Days / 2
        ElseIf LeaveStatus = "QuarterDay" Then
            Return Days / 4
        ElseIf LeaveStatus = "3/4Day" Then
            Return Days * 0.75
        End If
        Return Days
    End Function

    ''' <summary>
    ''' Applies one leave request to every id in EmployeeList. Ids whose balance is too low are
    ''' collected in NegativeBalanceEmployeeList instead of being inserted. A non-empty
    ''' objError.Message stops the whole loop, and rows already inserted for earlier employees
    ''' remain.
    ''' </summary>
    Public Shared Sub AddLeaveEntry(ByVal objLeaveEntry As LeaveEntry, ByRef NegativeBalanceEmployeeList As ArrayList, ByRef objError As ErrorObj)
        Try


            ' Only the date order is checked here. A failure returns before any database work is
            ' done.
            objError.Message = ValidateLeaveEntry(objLeaveEntry)

            If objError.Message <> "" Then Exit Sub

            setupDB()
            Dim noCounter As Integer

            For noCounter = 0 To objLeaveEntry.EmployeeList.Count - 1

                ' On the first pass and on every hundredth employee after it (0, 100, 200 and so
                ' on), the connection is unloaded and set up again.
                If noCounter Mod 100 = 0 Then
                    UnloadDB(True)
                    setupDB()
                End If

                ' The shared objLeaveEntry carries the current employee's id. CheckLeaveEntry
                ' reads EmployeeId, so this assignment must come before it. After the loop, the
                ' caller's object holds the last employee's id.
                objLeaveEntry.EmployeeId = objLeaveEntry.EmployeeList(noCounter)

                Dim objLeaveType As New LeaveType

                objLeaveType.LeaveTypeId = objLeaveEntry.LeaveTypeId

                LeaveTypeManagement.GetLeaveTypeDetailsById(objLeaveType, objError)

                Dim objSummaryDataView As New DataView
                Dim objEmployee As Employee

                Dim LeaveLimit As Double
                Dim LeaveTaken As Double

                ' The limit is looked up for the calendar year of FromDate. A result of -1 makes
                ' the code fall back to the leave type's own yearly limit below.
                LeaveLimit = EmployeeLeaveManagement.GetEmployeeLeaveLimitByLeaveTypeID(objLeaveEntry.EmployeeId, objLeaveEntry.LeaveTypeId, objLeaveEntry.FromDate.Year, objError)


                If LeaveLimit = -1 Then

                    ' A leave type limited to one gender gives its YearlyLimit only to matching
                    ' employees. Other employees get 0, so even a quarter day (0.25) fails the
                    ' balance check when negative balances are not allowed.
                    If objLeaveType.Gender <> "All" Then
                        objEmployee = New Employee

                        objEmployee.EmployeeId = objLeaveEntry.EmployeeId

                        EmployeeManagement.GetEmployeeDetailsById(objEmployee, objError)

                        If objLeaveType.Gender = objEmployee.Gender Then
                            LeaveLimit = objLeaveType.YearlyLimit
                        Else
                            LeaveLimit = 0
                        End If
                    Else
                        LeaveLimit = objLeaveType.YearlyLimit
                    End If

                End If

                Dim objLeaveSummary As New DataView
                LeaveTaken = 0

                ' When IsAllowNegativeBalance is 0, the request is compared against the remaining
                ' balance. Otherwise the Else branch inserts without looking at any limit.
                If objLeaveType.IsAllowNegativeBalance = 0 Then

                    EmployeeLeaveManagement.GetLeaveSummary(objLeaveEntry.EmployeeId, objLeaveEntry.FromDate.Year, objLeaveSummary, objError)

                    Dim Counter As Integer
                    Dim Leave As Double
                    For Counter = 0 To objLeaveSummary.Count - 1

                        If objLeaveType.LeaveTypeId = objLeaveSummary(Counter).Item("LeaveTypeId") Then
                            ' Days are counted inclusively, so an entry from day 10 to day 12
                            ' gives 2 + 1 = 3 days, and as HalfDay counts 1.5. Only summary rows
                            ' of the requested leave type are added up.
                            Leave = LeaveDays(DateDiff(DateInterval.Day, CDate(objLeaveSummary(Counter).Item("FromDate")), CDate(objLeaveSummary(Counter).Item("ToDate"))) + 1, objLeaveSummary(Counter).Item("LeaveStatus"))

                            LeaveTaken = Leave + LeaveTaken

                        End If
                    Next

                    ' The request itself is weighted the same way. Days 5 to 8 as QuarterDay give
                    ' (3 + 1) / 4 = 1.
                    Leave = LeaveDays(System.Math.Abs(DateDiff(DateInterval.Day, objLeaveEntry.FromDate, objLeaveEntry.ToDate)) + 1, objLeaveEntry.LeaveStatus)

                    ' Reaching the limit exactly is accepted. For example, with a limit of 12,
                    ' 10.5 days already taken and a 2-day request, 12.5 exceeds the limit and the
                    ' employee goes to the negative list.
                    If LeaveTaken + Leave <= LeaveLimit Then
                        ' Entries of this employee that overlap the new range are deleted, trimmed
                        ' or split before the insert. An error here stops processing of all
                        ' remaining employees.
                        objError.Message = CheckLeaveEntry(objLeaveEntry)


                        If objError.Message <> "" Then Exit Sub

                        ' The dates go into the SQL as yyyy-MM-dd literals. The other six values
                        ' are bound in the order of the "?" marks.
                        Dim ObjOleDbCommand As New OleDbCommand("Insert into LeaveEntries(LeaveTypeId,LeaveStatus,EmployeeId,FromDate,ToDate,IsApproved,ApprovedBy,Remarks) values(?,?,?,'" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "','" & objLeaveEntry.ToDate.ToString("yyyy-MM-dd") & "',?,?,?)")
                        AddTextParameter(ObjOleDbCommand, objLeaveEntry.LeaveTypeId)
                        AddTextParameter(ObjOleDbCommand, objLeaveEntry.LeaveStatus)
                        AddTextParameter(ObjOleDbCommand, objLeaveEntry.EmployeeList(noCounter))
                        AddTextParameter(ObjOleDbCommand, objLeaveEntry.IsApproved)
                        AddTextParameter(ObjOleDbCommand, objLeaveEntry.ApprovedBy)
                        AddTextParameter(ObjOleDbCommand, objLeaveEntry.Remarks)

                        MyExecuteNonQuery(ObjOleDbCommand)

                    Else

                        ' The list is the caller's own (ByRef) object. Employees added here get no
                        ' row.
                        NegativeBalanceEmployeeList.Add(objLeaveEntry.EmployeeId)

                    End If
                Else
                    objError.Message = CheckLeaveEntry(objLeaveEntry)

                    If objError.Message <> "" Then Exit Sub

                    Dim ObjOleDbCommand As New OleDbCommand("Insert into LeaveEntries(LeaveTypeId,LeaveStatus,EmployeeId,FromDate,ToDate,IsApproved,ApprovedBy,Remarks) values(?,?,?,'" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "','" & objLeaveEntry.ToDate.ToString("yyyy-MM-dd") & "',?,?,?)")
                    AddTextParameter(ObjOleDbCommand, objLeaveEntry.LeaveTypeId)
                    AddTextParameter(ObjOleDbCommand, objLeaveEntry.LeaveStatus)
                    AddTextParameter(ObjOleDbCommand, objLeaveEntry.EmployeeList(noCounter))
                    AddTextParameter(ObjOleDbCommand, objLeaveEntry.IsApproved)
                    AddTextParameter(ObjOleDbCommand, objLeaveEntry.ApprovedBy)
                    AddTextParameter(ObjOleDbCommand, objLeaveEntry.Remarks)

                    MyExecuteNonQuery(ObjOleDbCommand)
                End If


            Next

            ' The highest LeaveEntryId in the whole table is read back as the entry's id, or 0
            ' when the table is empty. It is read even when no row was inserted in this call.
            Dim ObjOleDbCommand1 As New OleDbCommand("Select max(LeaveEntryId) From LeaveEntries")


            Dim objOleDbDatareader As OleDbDataReader = MyExecuteReader(ObjOleDbCommand1)

            If (objOleDbDatareader.Read) Then
                If (IsDBNull(objOleDbDatareader(0))) Then
                    objLeaveEntry.LeaveEntryId = 0
                Else
                    objLeaveEntry.LeaveEntryId = objOleDbDatareader(0)
                End If
            End If
        Catch exp As Exception
            ' Any exception becomes the error message. Rows written before it stay in the table.
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Validates the dates, then lets CheckLeaveEntry reshape this employee's other entries, then
    ''' overwrites the row with LeaveEntryId. The row itself is excluded from the overlap passes by
    ''' the LeaveEntryId&lt;&gt; condition. Only EmployeeId is used here, not EmployeeList.
    ''' </summary>
    Public Shared Sub UpdateLeaveEntryById(ByVal objLeaveEntry As LeaveEntry, ByRef objError As ErrorObj)
        Try
            objError.Message = ValidateLeaveEntry(objLeaveEntry)

            If objError.Message <> "" Then Exit Sub

            setupDB()
            objError.Message = CheckLeaveEntry(objLeaveEntry)

            If objError.Message <> "" Then Exit Sub

            ' LeaveEntryId is concatenated as a number into the where clause. The six "?" values
            ' are bound in the order listed below.
            Dim ObjOleDbCommand As New OleDbCommand("Update LeaveEntries set LeaveTypeId=?,LeaveStatus=?,EmployeeId=?,FromDate='" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "',ToDate='" & objLeaveEntry.ToDate.ToString("yyyy-MM-dd") & "',IsApproved=?,ApprovedBy=?" & _
            ",Remarks=? where LeaveEntryId=" & objLeaveEntry.LeaveEntryId & "")
            AddTextParameter(ObjOleDbCommand, objLeaveEntry.LeaveTypeId)
            AddTextParameter(ObjOleDbCommand, objLeaveEntry.LeaveStatus)
            AddTextParameter(ObjOleDbCommand, objLeaveEntry.EmployeeId)
            AddTextParameter(ObjOleDbCommand, objLeaveEntry.IsApproved)
            AddTextParameter(ObjOleDbCommand, objLeaveEntry.ApprovedBy)
            AddTextParameter(ObjOleDbCommand, objLeaveEntry.Remarks)

            MyExecuteNonQuery(ObjOleDbCommand)
        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            UnloadDB()

        End Try
    End Sub


    ''' <summary>
    ''' Deletes each id in turn. A value that CInt cannot convert raises an error after earlier ids
    ''' are already deleted.
    ''' </summary>
    Public Shared Sub DeleteLeaveEntryById(ByVal arrLeaveEntryId As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim noCounter As Integer

            For noCounter = 0 To arrLeaveEntryId.Count - 1

                Dim ObjOleDbCommand As New OleDbCommand("Delete From LeaveEntries where LeaveEntryId= " & CInt(arrLeaveEntryId.Item(noCounter)) & "")

                MyExecuteNonQuery(ObjOleDbCommand)
            Next
        Catch exp As Exception
            ' A new ErrorObj is assigned, so this works even when the caller passed Nothing. The
            ' caller's variable then refers to the new object.
            objError = New ErrorObj
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' When no row matches, the entry is left unchanged and no error is set. A column conversion
    ''' that fails, such as CStr on a null column, ends in objError.Message.
    ''' </summary>
    Public Shared Sub GetLeaveEntryDetailsById(ByRef objLeaveEntry As LeaveEntry, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleDbCommand As New OleDbCommand

            objOleDbCommand.CommandText = "select * from LeaveEntries where LeaveEntryId= " & objLeaveEntry.LeaveEntryId & ""
            Dim objOleDbDatareader As OleDbDataReader = MyExecuteReader(objOleDbCommand)

            If (objOleDbDatareader.Read) Then
                objLeaveEntry.LeaveTypeId = CStr(objOleDbDatareader("LeaveTypeId"))
                objLeaveEntry.EmployeeId = CStr(objOleDbDatareader("EmployeeId"))
                objLeaveEntry.ApprovedBy = CStr(objOleDbDatareader("ApprovedBy"))
                objLeaveEntry.IsApproved = CBool(objOleDbDatareader("IsApproved"))
                objLeaveEntry.Remarks = CStr(objOleDbDatareader("Remarks"))
                objLeaveEntry.FromDate = CDate(objOleDbDatareader("FromDate"))
                objLeaveEntry.ToDate = CDate(objOleDbDatareader("ToDate"))
                objLeaveEntry.LeaveStatus = CStr(objOleDbDatareader("LeaveStatus"))
            End If
        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub GetLeaveEntryDetails(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim objOleDbCommand As New OleDbCommand
            ' vw_LeaveEntries is wrapped as subquery "a". ObjCompanyIdList is inserted verbatim
            ' inside IN(...), so it must already be a comma-separated list such as 1,2,3.
            objOleDbCommand.CommandText = "select * from  ( " & vw_LeaveEntries & " )  a  where " & "CompanyId In(" & ObjCompanyIdList & ")"
            Dim objDataset As New DataSet
            MyFill(objOleDbCommand, objDataset)
            objdataview = objDataset.Tables(0).DefaultView
        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Only rows with RecordStatus 1 are returned. When AccessI is False, rows whose
    ''' CompanyIsVisible equals CInt(False), which is 0, are excluded as well. FilterExperession is
    ''' inserted verbatim as a condition. AscDesc orders only StringCode and NumericCode and must
    ''' begin with a space, as the default " asc" does, because it is appended with no separator.
    ''' Dates always sort newest first.
    ''' </summary>
    Public Shared Sub GetLeaveEntryDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Try
            setupDB()
            Dim objOleDbCommand As New OleDbCommand
            If AccessI = False Then
                objOleDbCommand.CommandText = "select * from  ( " & vw_LeaveEntries & " )  a  where RecordStatus =1 and  CompanyId In(" & ObjCompanyIdList & ") And CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession & " order by FromDate Desc, Todate Desc, StringCode" & AscDesc & " ,NumericCode " & AscDesc
            Else
                objOleDbCommand.CommandText = "select * from  ( " & vw_LeaveEntries & " )  a  where RecordStatus =1 and CompanyId In(" & ObjCompanyIdList & ") And " & FilterExperession & " order by  FromDate Desc, Todate Desc,StringCode" & AscDesc & " ,NumericCode " & AscDesc


            End If
            Dim objDataset As New DataSet
            MyFill(objOleDbCommand, objDataset)
            objdataview = objDataset.Tables(0).DefaultView
        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' A one-day leave (ToDate equal to FromDate) passes. Only a reversed range is rejected.
    ''' </summary>
    Public Shared Function ValidateLeaveEntry(ByVal objLeaveEntry As LeaveEntry) As String


        If objLeaveEntry.ToDate < objLeaveEntry.FromDate Then
            Return ("ToDate Should be Greater Than FromDate.")
        End If

        Return ""
    End Function

    'Columns checked--------------LeaveEntryId,ToDate,FromDate,LeaveTypeId,LeaveStatus,IsApproved,ApprovedBy,Remarks,EmployeeId
    Public Shared Function CheckLeaveEntry(ByVal objLeaveEntry As LeaveEntry) As String
        Try
            Dim Counter As Integer
            Counter = 0
            ' Pass 1 deletes entries that lie wholly inside the new range. For a new range of days
            ' 10 to 15, an entry from 11 to 13 is deleted.
            Dim objOleDbCommand As New OleDbCommand("Select LeaveEntryId From LeaveEntries Where FromDate  >= #" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <=#" & objLeaveEntry.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=? and LeaveEntryId<>" & objLeaveEntry.LeaveEntryId & "")
            AddTextParameter(objOleDbCommand, objLeaveEntry.EmployeeId)
            Dim objOleDbDatareader As OleDbDataReader = MyExecuteReader(objOleDbCommand)

            Do While (objOleDbDatareader.Read())


                Dim objOleDbCommand1 As New OleDbCommand("Delete From LeaveEntries Where LeaveEntryId=" & CInt(objOleDbDatareader("LeaveEntryId")))

                MyExecuteNonQuery(objOleDbCommand1)

            Loop

            ' Pass 2 covers entries that begin on or before the new FromDate and end inside the
            ' range; fully contained ones are already gone. They end the day before the new leave,
            ' so an entry from 8 to 12 becomes 8 to 9.
            Dim objOleDbCommand2 As New OleDbCommand("Select LeaveEntryId From LeaveEntries Where ToDate  >= #" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <= #" & objLeaveEntry.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=? and LeaveEntryId<>" & objLeaveEntry.LeaveEntryId & "")
            AddTextParameter(objOleDbCommand2, objLeaveEntry.EmployeeId)
            Dim objOleDbDatareader1 As OleDbDataReader = MyExecuteReader(objOleDbCommand2)

            Do While (objOleDbDatareader1.Read())


                Dim objOleDbCommand1 As New OleDbCommand("Update LeaveEntries set ToDate= '" & DateAdd(DateInterval.Day, -1, objLeaveEntry.FromDate).ToString("yyyy-MM-dd") & "' Where LeaveEntryId=" & CInt(objOleDbDatareader1("LeaveEntryId")))

                MyExecuteNonQuery(objOleDbCommand1)

            Loop

            ' Pass 3 covers entries that begin inside the range. After pass 1 these all end after
            ' ToDate, so they start the day after it: an entry from 13 to 20 becomes 16 to 20.
            Dim objOleDbCommand3 As New OleDbCommand("Select LeaveEntryId From LeaveEntries Where FromDate  >= #" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objLeaveEntry.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=? and LeaveEntryId<>" & objLeaveEntry.LeaveEntryId & "")
            AddTextParameter(objOleDbCommand3, objLeaveEntry.EmployeeId)
            Dim objOleDbDatareader2 As OleDbDataReader = MyExecuteReader(objOleDbCommand3)

            Do While (objOleDbDatareader2.Read())


                Dim objOleDbCommand1 As New OleDbCommand("Update LeaveEntries set FromDate= '" & DateAdd(DateInterval.Day, 1, objLeaveEntry.ToDate).ToString("yyyy-MM-dd") & "' Where LeaveEntryId=" & CInt(objOleDbDatareader2("LeaveEntryId")))

                MyExecuteNonQuery(objOleDbCommand1)

            Loop


            Dim s As String
            ' Pass 4 covers entries that enclose the whole range. Passes 2 and 3 have already
            ' reshaped every entry that touches either end, so only those starting before FromDate
            ' and ending after ToDate remain.
            Dim objOleDbCommand4 As New OleDbCommand("Select LeaveEntryId,ToDate,LeaveTypeId,LeaveStatus,IsApproved,ApprovedBy,Remarks From LeaveEntries Where FromDate  <= #" & objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  >=#" & objLeaveEntry.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=? and LeaveEntryId<>" & objLeaveEntry.LeaveEntryId & "")
            AddTextParameter(objOleDbCommand4, objLeaveEntry.EmployeeId)
            Dim objOleDbDatareader3 As OleDbDataReader = MyExecuteReader(objOleDbCommand4)

            Do While (objOleDbDatareader3.Read())
                s = CDate(objOleDbDatareader3("ToDate")).ToString("yyyy-MM-dd")

                ' The tail half is inserted from the day after the new ToDate up to the old ToDate
                ' in s. It copies type, status, approval and remarks, so an entry from 5 to 25
                ' yields a new row from 16 to 25.
                Dim objOleDbCommand5 As New OleDbCommand("Insert into LeaveEntries(LeaveTypeId,LeaveStatus,EmployeeId,FromDate,ToDate,IsApproved,ApprovedBy,Remarks) values(?,?,?,'" & DateAdd(DateInterval.Day, 1, objLeaveEntry.ToDate).ToString("yyyy-MM-dd") & "','" & s & "','" & CInt(objOleDbDatareader3("IsApproved")) & "',?,?)")
                AddTextParameter(objOleDbCommand5, objOleDbDatareader3("LeaveTypeId"))
                AddTextParameter(objOleDbCommand5, objOleDbDatareader3("LeaveStatus"))
                AddTextParameter(objOleDbCommand5, objLeaveEntry.EmployeeId)
                AddTextParameter(objOleDbCommand5, objOleDbDatareader3("ApprovedBy"))
                AddTextParameter(objOleDbCommand5, objOleDbDatareader3("Remarks"))

                MyExecuteNonQuery(objOleDbCommand5)

                ' The head half keeps the original row, cut to end the day before the new
                ' FromDate, so the example becomes 5 to 9.
                Dim objOleDbCommand1 As New OleDbCommand("Update LeaveEntries set ToDate= '" & DateAdd(DateInterval.Day, -1, objLeaveEntry.FromDate).ToString("yyyy-MM-dd") & "' Where LeaveEntryId=" & CInt(objOleDbDatareader3("LeaveEntryId")))

                MyExecuteNonQuery(objOleDbCommand1)
            Loop


        Catch exp As Exception
            Return (exp.Message)

        Finally
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Lists the approved leave entries of one fiscal year and clips their dates to that year in
    ''' the returned view. The year starts on the month and day stored in MasterSettings.
    ''' </summary>
    Public Shared Sub GetLeaveSummary(ByVal Year As String, ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExpression As String, ByVal AccessI As Boolean, ByRef objError As ErrorObj)
        Dim FiscalYearEnd As DateTime
        Dim FiscalYearStart As DateTime
        Try

            'GetFiscalYear
            setupDB()



            Dim ObjOlecommand As New OleDbCommand("Select AttendanceYearStartMonth,AttendanceYearStartDate From MasterSettings")
            Dim objOleDBDatareader As OleDbDataReader = MyExecuteReader(ObjOlecommand)
            Dim Counter As Integer
            Counter = 0
            Dim objLeaveEntry As New LeaveEntry
            If objOleDBDatareader.Read Then

                ' With AttendanceYearStartMonth 4 and AttendanceYearStartDate 1, the year runs
                ' from Y-04-01 to the day before one year later, (Y+1)-03-31. Without a settings
                ' row, both bounds stay at the default DateTime value.
                FiscalYearStart = CDate(Year + "-" & objOleDBDatareader("AttendanceYearStartMonth") & "-" & objOleDBDatareader("AttendanceYearStartDate"))
                Dim Y As Date = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, FiscalYearStart))
                FiscalYearEnd = CDate(Y.ToString("yyyy-MM-dd"))
            End If

            ' "and" is appended with no leading space, so the caller's expression must be a
            ' complete condition ending with a space. IsApproved=-1 keeps only approved entries.
            ' An entry is kept when it starts or ends inside the fiscal year.
            FilterExpression = FilterExpression + "and IsApproved=-1 and (FromDate Between #" + FiscalYearStart.ToString("yyyy-MM-dd") + "# And #" + FiscalYearEnd.ToString("yyyy-MM-dd") + "# or ToDate  between #" + FiscalYearStart.ToString("yyyy-MM-dd") + "# And #" + FiscalYearEnd.ToString("yyyy-MM-dd") + "#)"

            GetLeaveEntryDetailsWithFilterExperession(objdataview, ObjCompanyIdList, AccessI, FilterExpression, objError)

            ' Dates are clipped only in the returned view, not in the table, so a leave crossing a
            ' boundary counts just its in-year days. An entry running from 3 days before the start
            ' to 2 days after it becomes the start to 2 days after, which is 3 inclusive days.
            While Counter <> objdataview.Count
                If objdataview(Counter).Item("FromDate") < FiscalYearStart Then

                    objdataview(Counter).Item("FromDate") = FiscalYearStart
                End If

                If objdataview(Counter).Item("ToDate") > FiscalYearEnd Then

                    objdataview(Counter).Item("ToDate") = FiscalYearEnd
                End If
                Counter = Counter + 1
            End While
        Catch exp As Exception
            ' Unlike the other methods, the full exception text is stored here, not just its
            ' message.
            objError.Message = exp.ToString
            Exit Sub
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Removes one day, LeaveDate, from the first of this employee's entries that covers it. A
    ''' single-day entry is deleted, the entry is shortened at either end, or it is split around the
    ''' day. It opens no connection itself, so the caller must have set one up.
    ''' </summary>
    Public Shared Sub DeleteEmployeeLeaveByEmployeeIdandDate(ByVal EmployeeId As Integer, ByVal LeaveDate As Date, ByRef objError As ErrorObj)
        Dim objOleDbCommand As New OleDbCommand
        objOleDbCommand.CommandText = "select * from LeaveEntries where EmployeeId= " & EmployeeId & " and FromDate <= #" & LeaveDate.ToString("yyyy-MM-dd") & "# and ToDate >= # " & LeaveDate.ToString("yyyy-MM-dd") & "#"
        Dim objOleDbDatareader As OleDbDataReader = MyExecuteReader(objOleDbCommand)
        Dim objLeaveEntry As New LeaveEntry
        If objOleDbDatareader.Read Then

            objLeaveEntry.LeaveEntryId = objOleDbDatareader("LeaveEntryId")
            objLeaveEntry.FromDate = objOleDbDatareader("FromDate")
            objLeaveEntry.ToDate = objOleDbDatareader("ToDate")
            objLeaveEntry.LeaveTypeId = objOleDbDatareader("LeaveTypeId")
            objLeaveEntry.LeaveStatus = objOleDbDatareader("LeaveStatus")
            objLeaveEntry.IsApproved = CInt(objOleDbDatareader("IsApproved"))
            objLeaveEntry.ApprovedBy = objOleDbDatareader("ApprovedBy")
            objLeaveEntry.Remarks = objOleDbDatareader("Remarks")
            objLeaveEntry.EmployeeId = EmployeeId

            ' Both sides are compared through yyyy-MM-dd text, so any time part of the stored
            ' dates is ignored.
            If (objLeaveEntry.ToDate.ToString("yyyy-MM-dd") = CDate(LeaveDate.ToString("yyyy-MM-dd"))) And (objLeaveEntry.FromDate.ToString("yyyy-MM-dd") = CDate(LeaveDate.ToString("yyyy-MM-dd"))) Then
                Dim objOleDbCommand4 As New OleDbCommand("Delete  From LeaveEntries where LeaveEntryId= " & objLeaveEntry.LeaveEntryId & "")
                MyExecuteNonQuery(objOleDbCommand4)
            Else
                If (objLeaveEntry.FromDate.ToString("yyyy-MM-dd") = CDate(LeaveDate.ToString("yyyy-MM-dd"))) Then
                    Dim objOleDbCommand1 As New OleDbCommand("Update LeaveEntries set FromDate= '" & DateAdd(DateInterval.Day, 1, LeaveDate).ToString("yyyy-MM-dd") & "' Where LeaveEntryId=" & objLeaveEntry.LeaveEntryId)
                    MyExecuteNonQuery(objOleDbCommand1)

                Else
                    If (objLeaveEntry.ToDate.ToString("yyyy-MM-dd") = CDate(LeaveDate.ToString("yyyy-MM-dd"))) Then
                        Dim objOleDbCommand1 As New OleDbCommand("Update LeaveEntries set ToDate= '" & DateAdd(DateInterval.Day, -1, LeaveDate).ToString("yyyy-MM-dd") & "' Where LeaveEntryId=" & objLeaveEntry.LeaveEntryId)
                        MyExecuteNonQuery(objOleDbCommand1)
                    Else
                        ' When the day lies strictly inside the entry, the original row keeps the
                        ' part after the day, and a copy is inserted for the part before it. For
                        ' an entry from 10 to 15 and day 12, the row becomes 13 to 15 and a new
                        ' row covers 10 to 11.
                        If (objLeaveEntry.FromDate.ToString("yyyy-MM-dd") < CDate(LeaveDate.ToString("yyyy-MM-dd"))) Then
                            Dim objOleDbCommand1 As New OleDbCommand("Update LeaveEntries set FromDate= '" & DateAdd(DateInterval.Day, 1, LeaveDate).ToString("yyyy-MM-dd") & "' Where LeaveEntryId=" & objLeaveEntry.LeaveEntryId)
                            MyExecuteNonQuery(objOleDbCommand1)
                            ' EmployeeId, the dates and IsApproved are embedded in the SQL text.
                            ' The four "?" marks take LeaveTypeId, LeaveStatus, ApprovedBy and
                            ' Remarks, in that order.
                            Dim objOleDbCommand2 As New OleDbCommand("Insert into LeaveEntries(LeaveTypeId,LeaveStatus,EmployeeId,FromDate,ToDate,IsApproved,ApprovedBy,Remarks) values(?,?,'" & _
                                                                     objLeaveEntry.EmployeeId & "','" & _
                                                                     objLeaveEntry.FromDate.ToString("yyyy-MM-dd") & "','" & _
                                                                     DateAdd(DateInterval.Day, -1, LeaveDate).ToString("yyyy-MM-dd") & "','" & _
                                                                     CInt(objLeaveEntry.IsApproved) & "',?,?)")
                            AddTextParameter(objOleDbCommand2, objLeaveEntry.LeaveTypeId)
                            AddTextParameter(objOleDbCommand2, objLeaveEntry.LeaveStatus)
                            AddTextParameter(objOleDbCommand2, objLeaveEntry.ApprovedBy)
                            AddTextParameter(objOleDbCommand2, objLeaveEntry.Remarks)
                            MyExecuteNonQuery(objOleDbCommand2)
                        End If
                    End If
                End If
            End If


        End If

    End Sub

End Class
End Namespace
