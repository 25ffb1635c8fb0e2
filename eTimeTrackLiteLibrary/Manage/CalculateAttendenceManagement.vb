Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities
Namespace Manage
    ''' <summary>
    ''' Computes one stored attendance record per employee per day. CalculateEmployeeAttendance
    ''' drives the work. LoadGlobalDataSet reads every table once and LoadEmployeeDataSet narrows it
    ''' to one employee. For each day, LoadLocalDataSet narrows it to that day, then
    ''' IntialializeAttendanceLogs, ProcessAttendanceLogs and SaveAttendanceLog run in that order on
    ''' one AttendenceLogs object. Every member is Shared. State carried across calls lives only in
    ''' ContinousLateCount and in the data sets passed between methods.
    ''' </summary>
    Public Class CalculateAttendenceManagement
        Inherits DatabaseConnection

#Region "Calculate Employee Attendance"
        ''' <summary>
        ''' Running tally of late days for the continuous-late rule. CalculateEmployeeAttendance
        ''' resets it to 0. IntialializeAttendanceLogs adds one for each day whose previous day has
        ''' a stored LateBy above 0, and SaveAttendanceLog subtracts ContiousLateDays each time it
        ''' applies the penalty. Because it is Shared, every calculation running in the process
        ''' reads and writes the same counter.
        ''' </summary>
        Private Shared ContinousLateCount As Integer = 0
        Public Shared DiffLoadEmployeedataset As Integer = 0
        ''' <summary>
        ''' Recalculates attendance for one employee from FromDate to ToDate, both included. It
        ''' returns an empty string on success, or the message of the first exception; days before
        ''' the failure stay saved and later days are not processed. GlobalDataSet is ByRef: when
        ''' Nothing it is built here and handed back, so a caller looping over employees can pass it
        ''' again and skip the reload. With Recalculate False only days without a stored row are
        ''' computed. RandomCheckPurpose makes SaveAttendanceLog write punch directions to
        ''' DeviceLogs instead of saving the day.
        ''' </summary>
        Public Shared Function CalculateEmployeeAttendance(ByVal EmployeeId As Integer, ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByRef GlobalDataSet As DataSet, ByVal FilterExpression As String, Optional ByVal Recalculate As Boolean = True, Optional ByVal RandomCheckPurpose As Boolean = False) As String
            Dim ReturnString As String = ""
            ' Reset on every call so late days counted for one employee or range do not carry into
            ' the next call.
            ContinousLateCount = 0
            Try
                Dim EmployeeCode As String
                Dim objerror As ErrorObj
                ' Duplicate cleanup runs only on the first call of a batch, the one that also
                ' loads GlobalDataSet. It runs before the load because LoadGlobalDataSet puts a
                ' primary key on EmployeeId and AttendanceDate of the loaded attendance rows, and
                ' setting a key on rows that repeat a pair throws.
                If GlobalDataSet Is Nothing Then
                    Dim DatewiseFilterExpression = ""
                    objerror = New ErrorObj
                    ' With an empty prefix the helper returns " and AttendanceDate >= #from 00:00#
                    ' and AttendanceDate <= #to 23:59:59# ", so the delete covers every attendance
                    ' row in the requested days. The "AttendanceLogId > 0" head gives the leading
                    ' " and" something to join to. The device-log delete below builds its range
                    ' the same way on LogDate.
                    CalculateAttendenceManagement.DeleteDuplicateAttendanceLogs("AttendanceLogId > 0 " & CalculateAttendenceManagement.DatewiseFilterExpressionwithAttdate(DatewiseFilterExpression, FromDate, ToDate), objerror)
                    CalculateAttendenceManagement.DeleteDuplicateDeviceLogs("DeviceLogId > 0 " & CalculateAttendenceManagement.DatewiseFilterExpressionwithLogdate(DatewiseFilterExpression, FromDate, ToDate), objerror)
                    ' Both deletes share objerror, so a message from either one stops the
                    ' calculation before any data is loaded.
                    If objerror.Message <> "" Then
                        Return objerror.Message
                    End If
                End If
                ' Does nothing when GlobalDataSet already holds data. FilterExpression and the
                ' dates therefore take effect only on the call that first builds it, and later
                ' calls must fall within the employees and range of that first load.
                CalculateAttendenceManagement.LoadGlobalDataSet(GlobalDataSet, FromDate.ToString("yyyy-MM-dd"), ToDate.ToString("yyyy-MM-dd"), FilterExpression)
                Dim EmployeeDataSet = New DataSet()
                ' Copies this employee's rows into EmployeeDataSet and returns the device code
                ' used to match punch logs. An EmployeeId missing from the loaded employee table
                ' makes Rows(0) throw, and the Catch below turns that into the returned message.
                CalculateAttendenceManagement.LoadEmployeeDataSet(EmployeeId, GlobalDataSet, EmployeeDataSet, EmployeeCode)
                Dim PresentDate = FromDate
                Dim AttendanceDate As String
                ' Walks one calendar day at a time. The yyyy-MM-dd string built from each day is
                ' what every DataView filter below compares against.
                While PresentDate <= ToDate
                    AttendanceDate = PresentDate.ToString("yyyy-MM-dd")
                    ' Or, unlike OrElse, evaluates the existence check every time, but the result
                    ' only matters when Recalculate is False. In that case a day already present
                    ' in EmployeeDataSet is skipped, whether it was loaded or saved earlier in
                    ' this loop.
                    If Not CalculateAttendenceManagement.CheckAttendanceLogExists(AttendanceDate, EmployeeDataSet) Or Recalculate Then
                        Dim ObjAttendanceLog = New AttendenceLogs()
                        ObjAttendanceLog.EmployeeId = EmployeeId
                        ObjAttendanceLog.AttendanceDate = CDate(AttendanceDate)
                        ObjAttendanceLog.EmployeeCode = EmployeeCode
                        Dim LocalDataset = New DataSet()
                        ' The order matters. The day's local tables must exist before
                        ' IntialializeAttendanceLogs reads them. That method must set shift,
                        ' weekly off, holiday and leave before ProcessAttendanceLogs computes
                        ' punches and status. SaveAttendanceLog both writes the row and updates
                        ' EmployeeDataSet, so the next day's previous-day lookup sees this day's
                        ' result.
                        CalculateAttendenceManagement.LoadLocalDataSet(AttendanceDate, GlobalDataSet, EmployeeDataSet, LocalDataset, EmployeeCode)
                        CalculateAttendenceManagement.IntialializeAttendanceLogs(ObjAttendanceLog, GlobalDataSet, LocalDataset)
                        CalculateAttendenceManagement.ProcessAttendanceLogs(ObjAttendanceLog, GlobalDataSet, LocalDataset)
                        CalculateAttendenceManagement.SaveAttendanceLog(ObjAttendanceLog, EmployeeDataSet, RandomCheckPurpose)
                    End If
                    PresentDate = DateAdd(DateInterval.Day, 1, PresentDate)
                End While
            Catch ex As Exception
                ' Any failure inside the loop ends it; days already saved remain in the database.
                ReturnString = ex.Message
            End Try
            Return ReturnString
        End Function

        ''' <summary>
        ''' Builds the shared data set once from the database: shifts, devices, settings, employees,
        ''' punch logs, holidays, leave, special entries and earlier attendance. When GlobalDataSet
        ''' is already set the whole method is skipped. FilterExpression is raw SQL on view columns,
        ''' for example "EmployeeId = 7". It is reused on the leave, special-entry, attendance and
        ''' employee-shift queries, so its columns must exist in each of those sources.
        ''' </summary>
        Public Shared Sub LoadGlobalDataSet(ByRef GlobalDataSet As DataSet, ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String)
            If GlobalDataSet Is Nothing Then
                DatabaseConnection.setupDB()
                Dim DbCmd As New OleDb.OleDbCommand
                GlobalDataSet = New DataSet()
                ' These table names are the keys every later method uses to find the data,
                ' including "Employee&CategoryDetails". Renaming one means renaming every lookup
                ' that uses it.
                GlobalDataSet.Tables.Add("ShiftDetails")
                GlobalDataSet.Tables.Add("DeviceDetails")
                GlobalDataSet.Tables.Add("MasterSettings")
                GlobalDataSet.Tables.Add("Employee&CategoryDetails")
                GlobalDataSet.Tables.Add("LogRecords")
                GlobalDataSet.Tables.Add("HolidayDetails")
                GlobalDataSet.Tables.Add("LeaveEntriesDetails")
                GlobalDataSet.Tables.Add("SpecialEntriesDetails")
                GlobalDataSet.Tables.Add("AttendanceLogs")
                ' Shifts 1, 3 and 4 and inactive shifts are left out. The nearest-shift search in
                ' IntialializeAttendanceLogs can therefore never pick them, and a lookup of those
                ' ids in ShiftDetails finds no row.
                DbCmd.CommandText = "select * from Shifts where ShiftId not in (1,3,4) and RecordStatus=1 "
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("ShiftDetails"))
                DbCmd.CommandText = "select * from Devices "
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("DeviceDetails"))
                DbCmd.CommandText = "select * from MasterSettings "
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("MasterSettings"))
                ' The employee view is wrapped as a subquery so FilterExpression can reference its
                ' columns. Only employees that pass the filter and have RecordStatus 1 can later
                ' be calculated.
                DbCmd.CommandText = "select * from  ( " + DatabaseConnection.vw_EmployeeAndCategoryDetails + " )  a  where " + FilterExpression + " and RecordStatus=1"
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("Employee&CategoryDetails"))
                ' Punches are read through 23:59:59 of the day after ToDate. A day's punch window,
                ' as set by GetDayBeginAndEndTime, can run into the next day for night shifts.
                ' Only logs from devices of type 'Attendance' are read.
                DbCmd.CommandText = "select * from  ( " + DatabaseConnection.vw_LogRecords + " )  a where DeviceType='Attendance' and  LogDate >= #" + FromDate + " 00:00# and LogDate <= #" + DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") + " 23:59:59# "
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("LogRecords"))
                ' Holidays are read for the range only; company and holiday-group matching happens
                ' per day in IntialializeAttendanceLogs.
                DbCmd.CommandText = "select * from Holidays where HolidayDate  >= #" + FromDate + " # and HolidayDate  <= #" + ToDate + " # "
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("HolidayDetails"))
                ' The overlap helper keeps every leave or special entry whose FromDate to ToDate
                ' span touches the requested range, not only entries that start inside it.
                DbCmd.CommandText = "select * from  ( " + DatabaseConnection.vw_LeaveEntries + " )  a  where " + CalculateAttendenceManagement.DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, FromDate, ToDate)
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("LeaveEntriesDetails"))
                DbCmd.CommandText = "select * from  ( " + DatabaseConnection.vw_SpecialEntries + " )  a  where " + CalculateAttendenceManagement.DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, FromDate, ToDate)
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("SpecialEntriesDetails"))
                ' Attendance is read from the day before FromDate to the day after ToDate, because
                ' each day's calculation looks at the previous day's stored row. Only the columns
                ' needed by that lookup and by the in-memory copy kept by SaveAttendanceLog are
                ' selected.
                DbCmd.CommandText = "select AttendanceLogId, OverTimeE,OutTime, ShiftId, EmployeeId, AttendanceDate,Absent,LateBy,WeeklyOff,Holiday,Present  from  ( " + DatabaseConnection.vw_AttendanceLogs + " )  a where AttendanceDate >= #" + DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") + "# and AttendanceDate <= #" + DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") + "# and " + FilterExpression
                DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("AttendanceLogs"))

                ' Rotating-shift tables are loaded only when shifts are not fixed; in the fixed
                ' case GetEmployeeAssignedShift returns shift 2 and never touches them. The
                ' setting is read from the first MasterSettings row, so that table must not be
                ' empty.
                If Not CBool(GlobalDataSet.Tables("MasterSettings").Rows(0).Item("IsFixedShift")) Then
                    DbCmd.CommandText = "Select EmployeeId,ShiftId,FromDate,ToDate from  ( " + DatabaseConnection.vw_EmployeeShiftDetails + " ) a where " + CalculateAttendenceManagement.DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, FromDate, ToDate)
                    GlobalDataSet.Tables.Add("EmployeeShift")
                    DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("EmployeeShift"))
                    ' Department assignments are limited by date overlap only, not by the employee
                    ' filter. LoadEmployeeDataSet later picks the employee's company and
                    ' department.
                    DbCmd.CommandText = "Select DepartmentId,ShiftId,FromDate,ToDate,CompanyId from CompanyDepartmentShifts where " + CalculateAttendenceManagement.DatewiseFilterExpressionwithFromDateAndTodate("DepartmentId>0", FromDate, ToDate)
                    GlobalDataSet.Tables.Add("Departmentshift")
                    DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("Departmentshift"))
                    ' The calendar is read with a one-day margin on each side, so
                    ' GetDayBeginAndEndTime can find the shift for the day after ToDate.
                    DbCmd.CommandText = "Select * from  ShiftCalendarShifts  where ShiftDate  >= #" + DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") + " # and ShiftDate <= #" + DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") + "#"
                    GlobalDataSet.Tables.Add("ShiftCalendershift")
                    DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("ShiftCalendershift"))
                    DbCmd.CommandText = "Select * from  ShiftGroupShifts"
                    GlobalDataSet.Tables.Add("ShiftGroupShifts")
                    DatabaseConnection.MyTableFill(DbCmd, GlobalDataSet.Tables("ShiftGroupShifts"))
                    ' Keys are set after filling, and setting a key on rows that repeat its values
                    ' throws. The keys on LogRecords and AttendanceLogs therefore rely on no two
                    ' rows sharing a user and log time, or an employee and date.
                    GlobalDataSet.Tables("EmployeeShift").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("EmployeeShift").Columns("EmployeeId"), GlobalDataSet.Tables("EmployeeShift").Columns("ShiftId"), GlobalDataSet.Tables("EmployeeShift").Columns("FromDate"), GlobalDataSet.Tables("EmployeeShift").Columns("ToDate")}
                    GlobalDataSet.Tables("Departmentshift").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("Departmentshift").Columns("DepartmentId"), GlobalDataSet.Tables("Departmentshift").Columns("ShiftId"), GlobalDataSet.Tables("Departmentshift").Columns("FromDate"), GlobalDataSet.Tables("Departmentshift").Columns("ToDate")}
                End If
                GlobalDataSet.Tables("Employee&CategoryDetails").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("Employee&CategoryDetails").Columns("EmployeeId")}
                GlobalDataSet.Tables("LogRecords").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("LogRecords").Columns("UserId"), GlobalDataSet.Tables("LogRecords").Columns("LogDate")}
                GlobalDataSet.Tables("AttendanceLogs").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("AttendanceLogs").Columns("EmployeeId"), GlobalDataSet.Tables("AttendanceLogs").Columns("AttendanceDate")}
                GlobalDataSet.Tables("LeaveEntriesDetails").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("LeaveEntriesDetails").Columns("EmployeeId"), GlobalDataSet.Tables("LeaveEntriesDetails").Columns("FromDate"), GlobalDataSet.Tables("LeaveEntriesDetails").Columns("ToDate")}
                GlobalDataSet.Tables("SpecialEntriesDetails").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("SpecialEntriesDetails").Columns("EmployeeId"), GlobalDataSet.Tables("SpecialEntriesDetails").Columns("FromDate"), GlobalDataSet.Tables("SpecialEntriesDetails").Columns("ToDate")}
                DatabaseConnection.UnloadDB(False)
            End If
        End Sub

        ''' <summary>
        ''' Fills EmployeeDataSet with this employee's copies of the global tables. DataView.ToTable
        ''' makes the copies, so later per-day changes, such as the synthetic OD punches, never
        ''' reach GlobalDataSet. EmployeeDeviceCode is set from the employee row and is the key for
        ''' matching punch logs by UserId. Tables are added by name, so EmployeeDataSet must not
        ''' already hold them; CalculateEmployeeAttendance creates a new one per call.
        ''' </summary>
        Public Shared Sub LoadEmployeeDataSet(ByVal EmployeeId As Integer, ByVal GlobalDataset As DataSet, ByRef EmployeeDataSet As DataSet, ByRef EmployeeDeviceCode As String)
            Dim ViewFromGlobalDataSet As New DataView
            Dim TableHavingFilteredRecords As DataTable
            Dim EmployeeDepartment As String
            Dim EmployeeCompany As String
            TableHavingFilteredRecords = New DataTable 'Employee&CategoryDetails
            TableHavingFilteredRecords = New DataTable
            ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("Employee&CategoryDetails"), " EmployeeId = " & EmployeeId & " ", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "Employee&CategoryDetails"
            EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
            ' Rows(0) assumes the employee passed the global filter. The department and company
            ' ids are held as strings only to build the department-shift filter below.
            EmployeeDeviceCode = EmployeeDataSet.Tables("Employee&CategoryDetails").Rows(0).Item("EmployeeCodeInDevice")
            EmployeeDepartment = EmployeeDataSet.Tables("Employee&CategoryDetails").Rows(0).Item("DepartmentId")
            EmployeeCompany = EmployeeDataSet.Tables("Employee&CategoryDetails").Rows(0).Item("CompanyId")
            ' Holidays are copied whole, because they are not tied to one employee.
            ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("HolidayDetails"), "", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "HolidayDetails"
            EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
            TableHavingFilteredRecords = New DataTable
            ' Punches are linked to the employee through the device code, compared as a quoted
            ' string, not through EmployeeId.
            ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("LogRecords"), " UserId = '" & EmployeeDeviceCode & "'  ", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "LogRecords"
            EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
            TableHavingFilteredRecords = New DataTable
            ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("LeaveEntriesDetails"), " EmployeeId = " & EmployeeId & " ", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "LeaveEntriesDetails"
            EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
            TableHavingFilteredRecords = New DataTable
            ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("SpecialEntriesDetails"), " EmployeeId = " & EmployeeId & " ", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "SpecialEntriesDetails"
            EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
            TableHavingFilteredRecords = New DataTable
            ' The employee's stored attendance rows feed the previous-day lookup and the existence
            ' check. SaveAttendanceLog adds or updates rows in this copy as days are computed.
            ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("AttendanceLogs"), " EmployeeId = " & EmployeeId & " ", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "AttendanceLogs"
            EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
            If Not CBool(GlobalDataset.Tables("MasterSettings").Rows(0).Item("IsFixedShift")) Then
                TableHavingFilteredRecords = New DataTable
                ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("EmployeeShift"), " EmployeeId = " & EmployeeId, "", DataViewRowState.CurrentRows)
                TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
                TableHavingFilteredRecords.TableName = "EmployeeShift"
                EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
                TableHavingFilteredRecords = New DataTable
                ' Department shifts are matched on both company and department. The ids are
                ' inserted unquoted, so they must be numeric.
                ViewFromGlobalDataSet = New DataView(GlobalDataset.Tables("Departmentshift"), " CompanyId = " & EmployeeCompany & " and  DepartmentId = " & EmployeeDepartment, "", DataViewRowState.CurrentRows)
                TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
                TableHavingFilteredRecords.TableName = "Departmentshift"
                EmployeeDataSet.Tables.Add(TableHavingFilteredRecords)
            End If
        End Sub

        ''' <summary>
        ''' Narrows EmployeeDataSet to what one day needs: holidays on that date, punches from
        ''' midnight to the end of the following day, leave and special entries covering the date,
        ''' stored rows for the previous day and this day, and shift assignments covering the date.
        ''' An approved special entry also adds synthetic punches to the day's log copy here, so
        ''' later steps treat them like device punches.
        ''' </summary>
        Public Shared Sub LoadLocalDataSet(ByVal AttendanceDate As String, ByVal GlobalDataset As DataSet, ByVal EmployeeDataSet As DataSet, ByRef LocalDataset As DataSet, ByVal EmployeeDeviceCode As String)
            Dim ViewFromGlobalDataSet As New DataView
            Dim TableHavingFilteredRecords As DataTable
            TableHavingFilteredRecords = New DataTable
            TableHavingFilteredRecords = New DataTable 'Employee&CategoryDetails
            ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("Employee&CategoryDetails"), "", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "Employee&CategoryDetails"
            LocalDataset.Tables.Add(TableHavingFilteredRecords)
            ' The holiday date is matched exactly, so HolidayDate values must carry no time part.
            ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("HolidayDetails"), " HolidayDate=#" + AttendanceDate + "#", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "HolidayDetails"
            LocalDataset.Tables.Add(TableHavingFilteredRecords)
            TableHavingFilteredRecords = New DataTable
            ' For a date D the window runs from D 00:00 to D+1 23:59:59.
            ' IntialializeAttendanceLogs and GetPunchRecords narrow it further, using the previous
            ' day's out time and the shift window.
            ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("LogRecords"), "  LogDate >= #" + AttendanceDate + " 00:00# and LogDate <= #" + DateAdd(DateInterval.Day, 1, CDate(AttendanceDate)).ToString("yyyy-MM-dd") + " 23:59:59#", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "LogRecords"
            LocalDataset.Tables.Add(TableHavingFilteredRecords)
            TableHavingFilteredRecords = New DataTable
            ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("LeaveEntriesDetails"), " FromDate <= #" + AttendanceDate + "# and ToDate >= #" + AttendanceDate + " #", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "LeaveEntriesDetails"
            LocalDataset.Tables.Add(TableHavingFilteredRecords)
            TableHavingFilteredRecords = New DataTable
            ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("SpecialEntriesDetails"), " FromDate <= #" + AttendanceDate + " # and ToDate >= #" + AttendanceDate + "#", "", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "SpecialEntriesDetails"
            LocalDataset.Tables.Add(TableHavingFilteredRecords)
            ' Only the first matching special entry is used, and only when it is approved.
            If LocalDataset.Tables("SpecialEntriesDetails").Rows.Count > 0 Then
                If CBool(LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("IsApproved")) Then
                    Dim IndateSQL As String
                    ' BeginTime and EndTime are times of day joined to the attendance date. When
                    ' the end falls before the begin, as in 22:00 to 06:00, the out time moves to
                    ' 06:00 on the next day, which is still inside the log window above.
                    IndateSQL = CDate(AttendanceDate + " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("BeginTime")).ToString("yyyy-MM-dd HH:mm:ss")
                    Dim OutDateSQl As String
                    OutDateSQl = CDate(AttendanceDate + " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("EndTime")).ToString("yyyy-MM-dd HH:mm:ss")
                    If CDate(IndateSQL) > CDate(OutDateSQl) Then
                        OutDateSQl = DateAdd(DateInterval.Day, 1, CDate(OutDateSQl)).ToString("yyyy-MM-dd HH:mm:ss")
                    End If
                    Dim DView As DataView
                    Dim LogsDataRow As DataRow
                    ' A punch is added only when no log exists at exactly that second, so a real
                    ' punch at the same time is not doubled.
                    DView = New DataView(LocalDataset.Tables("LogRecords"), "logDate =#" & IndateSQL & "# ", "", DataViewRowState.CurrentRows)
                    If DView.Count = 0 Then
                        LogsDataRow = LocalDataset.Tables("LogRecords").NewRow()
                        LogsDataRow.BeginEdit()
                        LogsDataRow.Item("LogDate") = IndateSQL
                        LogsDataRow.Item("Direction") = "in"
                        ' DeviceSName "OD" and DeviceId 2 mark these rows, and they show as "(OD)"
                        ' in the punch text built by GetPunchRecords. They live only in this local
                        ' copy; nothing here writes them to the database.
                        LogsDataRow.Item("DeviceSName") = "OD"
                        LogsDataRow.Item("UserId") = EmployeeDeviceCode
                        LogsDataRow.Item("DeviceId") = 2
                        LogsDataRow.EndEdit()
                        LocalDataset.Tables("LogRecords").Rows.Add(LogsDataRow)
                    End If
                    Dim DView1 As DataView
                    Dim LogsDataRow1 As DataRow
                    DView1 = New DataView(LocalDataset.Tables("LogRecords"), "logDate =#" & OutDateSQl & "# ", "", DataViewRowState.CurrentRows)
                    If DView1.Count = 0 Then
                        LogsDataRow1 = LocalDataset.Tables("LogRecords").NewRow()
                        LogsDataRow1.BeginEdit()
                        LogsDataRow1.Item("LogDate") = OutDateSQl
                        LogsDataRow1.Item("Direction") = "out"
                        LogsDataRow1.Item("DeviceSName") = "OD"
                        LogsDataRow1.Item("UserId") = EmployeeDeviceCode
                        LogsDataRow1.Item("DeviceId") = 2
                        LogsDataRow1.EndEdit()
                        LocalDataset.Tables("LogRecords").Rows.Add(LogsDataRow1)
                    End If
                    ' A DBNull second begin time makes both second times empty strings in the
                    ' local copy. The Trim test below then reads an empty value instead of DBNull.
                    If IsDBNull(LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("BeginTime2")) Then
                        LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("BeginTime2") = ""
                        LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("EndTime2") = ""
                    End If
                    ' A second time window, handled exactly like the first, including the move to
                    ' the next day when it wraps past midnight.
                    If Trim(LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("BeginTime2")) <> "" Then
                        Dim INdateSQl2 As String
                        INdateSQl2 = CDate(AttendanceDate + " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("BeginTime2")).ToString("yyyy-MM-dd HH:mm:ss")
                        Dim OutDateSQL2 As String
                        OutDateSQL2 = CDate(AttendanceDate + " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("EndTime2")).ToString("yyyy-MM-dd HH:mm:ss")
                        If CDate(INdateSQl2) > CDate(OutDateSQL2) Then
                            OutDateSQL2 = DateAdd(DateInterval.Day, 1, CDate(OutDateSQL2)).ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        Dim DView2 As DataView
                        Dim LogsDataRow2 As DataRow
                        DView2 = New DataView(LocalDataset.Tables("LogRecords"), "logDate =#" & INdateSQl2 & "# ", "", DataViewRowState.CurrentRows)
                        If DView2.Count = 0 Then
                            LogsDataRow2 = LocalDataset.Tables("LogRecords").NewRow()
                            LogsDataRow2.BeginEdit()
                            LogsDataRow2.Item("LogDate") = INdateSQl2
                            LogsDataRow2.Item("Direction") = "in"
                            LogsDataRow2.Item("DeviceSName") = "OD"
                            LogsDataRow2.Item("UserId") = EmployeeDeviceCode
                            LogsDataRow2.Item("DeviceId") = 2
                            LogsDataRow2.EndEdit()
                            LocalDataset.Tables("LogRecords").Rows.Add(LogsDataRow2)
                        End If
                        Dim DView3 As DataView
                        Dim LogsDataRow3 As DataRow
                        DView3 = New DataView(LocalDataset.Tables("LogRecords"), "logDate =#" & OutDateSQL2 & "# ", "", DataViewRowState.CurrentRows)
                        If DView3.Count = 0 Then
                            LogsDataRow3 = LocalDataset.Tables("LogRecords").NewRow()
                            LogsDataRow3.BeginEdit()
                            LogsDataRow3.Item("LogDate") = OutDateSQL2
                            LogsDataRow3.Item("Direction") = "out"
                            LogsDataRow3.Item("DeviceSName") = "OD"
                            LogsDataRow3.Item("UserId") = EmployeeDeviceCode
                            LogsDataRow3.Item("DeviceId") = 2
                            LogsDataRow3.EndEdit()
                            LocalDataset.Tables("LogRecords").Rows.Add(LogsDataRow3)
                        End If
                    End If

                End If
            End If
            TableHavingFilteredRecords = New DataTable
            ' Sorted ascending, so the previous day's row comes before this day's.
            ' IntialializeAttendanceLogs filters by exact date and does not rely on position.
            ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("AttendanceLogs"), " AttendanceDate >= #" + DateAdd(DateInterval.Day, -1, CDate(AttendanceDate)).ToString("yyyy-MM-dd") + "# and AttendanceDate <= #" + AttendanceDate + "#", " AttendanceDate asc ", DataViewRowState.CurrentRows)
            TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
            TableHavingFilteredRecords.TableName = "AttendanceLogs"
            LocalDataset.Tables.Add(TableHavingFilteredRecords)
            If Not CBool(GlobalDataset.Tables("MasterSettings").Rows(0).Item("IsFixedShift")) Then
                TableHavingFilteredRecords = New DataTable
                ' Keeps assignments whose span includes the date. GetEmployeeAssignedShift uses a
                ' table only when it holds exactly one row.
                ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("EmployeeShift"), " FromDate <= #" + AttendanceDate + "# and ToDate >= #" + AttendanceDate + "#", "", DataViewRowState.CurrentRows)
                TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
                TableHavingFilteredRecords.TableName = "EmployeeShift"
                LocalDataset.Tables.Add(TableHavingFilteredRecords)
                TableHavingFilteredRecords = New DataTable
                ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("Departmentshift"), " FromDate <= #" + AttendanceDate + "# and ToDate >= #" + AttendanceDate + "#", "", DataViewRowState.CurrentRows)
                TableHavingFilteredRecords = ViewFromGlobalDataSet.ToTable()
                TableHavingFilteredRecords.TableName = "Departmentshift"
                LocalDataset.Tables.Add(TableHavingFilteredRecords)
            End If
        End Sub

        ''' <summary>
        ''' True when EmployeeDataSet already has a row for the date, whether loaded from the
        ''' database or added by SaveAttendanceLog earlier in the same run.
        ''' </summary>
        Public Shared Function CheckAttendanceLogExists(ByVal AttendanceDate As String, ByVal EmployeeDataSet As DataSet) As Boolean
            Dim ViewFromGlobalDataSet As DataView
            ViewFromGlobalDataSet = New DataView(EmployeeDataSet.Tables("AttendanceLogs"), " AttendanceDate = #" & AttendanceDate + "#", "", DataViewRowState.CurrentRows)
            If ViewFromGlobalDataSet.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function
        'IntialializeAttendanceLogs
        Public Shared Sub IntialializeAttendanceLogs(ByRef ObjAttendanceLog As AttendenceLogs, ByVal GlobalDataSet As DataSet, ByVal LocalDataset As DataSet)
            ' Prepares the day's record before punches are processed. It resets the record's
            ' fields, reads the previous day's stored row, finds the first in-punch and chooses
            ' the shift. It then sets the weekly off, holiday, special-off and leave flags from
            ' the local tables. ProcessAttendanceLogs depends on the FirstPunch and ShiftId set
            ' here.
            DatabaseConnection.setupDB()
            Dim CompanyId As Integer = LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("CompanyId")
            Dim HoliidayGroup = -1
            Dim ViewFromLocalDataSet As DataView
            Dim PreviousDayDate As DateTime
            Dim ShiftId As Integer
            Dim tmpI As Integer = 0
            Try
                ' A missing or null shift group is caught and leaves tmpI at 0, which later means
                ' choosing among all shifts. A missing holiday group leaves -1.
                tmpI = LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("ShiftGroupId")
            Catch ex As Exception

            End Try
            Try
                HoliidayGroup = LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("HolidayGroup")
            Catch ex As Exception
            End Try
            ObjAttendanceLog.EmployeeCode = LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("EmployeeCodeInDevice")
            ObjAttendanceLog.DOJ = CDate(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("DOJ"))

            ' With no leaving date, or one on or before 1900-01-01, DOR becomes year 3000. The
            ' DOJ-to-DOR check in SaveAttendanceLog then accepts every day after joining.
            ObjAttendanceLog.DOR = CDate("3000-01-01")
            If IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("DOR")) Then
                ObjAttendanceLog.DOR = CDate("3000-01-01")
            Else
                ObjAttendanceLog.DOR = CDate(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("DOR"))
                If ObjAttendanceLog.DOR <= CDate("1900-01-01") Then
                    ObjAttendanceLog.DOR = CDate("3000-01-01")
                End If
            End If
            ObjAttendanceLog.Duration = 0
            ' 1900-01-01 is the value the rest of the code tests for "no punch".
            ' ProcessAttendanceLogs skips punch handling when FirstPunch keeps it.
            ObjAttendanceLog.FirstPunch = CDate("1900-01-01")
            ObjAttendanceLog.InTime = CDate("1900-01-01")
            ObjAttendanceLog.OutTime = CDate("1900-01-01")
            ObjAttendanceLog.lastPunch = CDate("1900-01-01")
            ObjAttendanceLog.IsOnLeave = 0
            ObjAttendanceLog.IsonSpecialOff = 0
            ObjAttendanceLog.Holiday = 0
            ObjAttendanceLog.WeeklyOff = 0
            ShiftId = 0
            PreviousDayDate = DateAdd(DateInterval.Day, -1, ObjAttendanceLog.AttendanceDate)
            ' The day's first punch is searched only after this time, which defaults to the end of
            ' the previous day. If the previous day's stored OutTime is real, the search starts
            ' after it instead. A night-shift out punch already counted yesterday, say at 06:10
            ' today, is therefore not taken as today's first punch.
            Dim AttendanceEndTime = CDate(PreviousDayDate.ToString("yyyy-MM-dd") + " 23:59:59")
            ' -1 means no manually entered overtime. A stored OverTimeE read below replaces it,
            ' and SaveAttendanceLog then copies it into OverTime.
            ObjAttendanceLog.OverTimeE = -1
            ObjAttendanceLog.AttendanceLogId = 0
            ObjAttendanceLog.PrevdayIsAbsent = False
            ObjAttendanceLog.IsPreDayMarkAsAbsent = False
            ViewFromLocalDataSet = New DataView(LocalDataset.Tables("AttendanceLogs"), "AttendanceDate = #" & DateAdd(DateInterval.Day, -1, ObjAttendanceLog.AttendanceDate).ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows)
            If ViewFromLocalDataSet.Count > 0 Then
                ' The previous day's shift is kept so it can carry forward when no shift is
                ' assigned and auto shift is off.
                ShiftId = ViewFromLocalDataSet(0).Item("ShiftId")
                If CDate(ViewFromLocalDataSet(0).Item("OutTime")).ToString("yyyy-MM-dd") <> "1900-01-01" Then
                    AttendanceEndTime = CDate(ViewFromLocalDataSet(0).Item("OutTime"))
                End If
                ' CInt rounds half to even, so a stored Absent of 0.5 reads as 0 here and 0.75 as
                ' 1.
                If CInt(ViewFromLocalDataSet(0).Item("Absent")) = 1 Then
                    ObjAttendanceLog.PrevdayIsAbsent = True
                Else
                    ObjAttendanceLog.PrevdayIsAbsent = False
                End If
                ' The counter grows by one for each processed day whose previous day was late. It
                ' is only lowered in SaveAttendanceLog, when the penalty fires.
                If CInt(ViewFromLocalDataSet(0).Item("LateBY")) > 0 Then
                    ContinousLateCount = ContinousLateCount + 1
                End If
                ' Records that yesterday was a weekly off or holiday with no presence.
                ' SaveAttendanceLog may turn that run of days into absences if today ends absent.
                If (CInt(ViewFromLocalDataSet(0).Item("Weeklyoff")) = 1 Or CInt(ViewFromLocalDataSet(0).Item("Holiday")) = 1) And CDbl(ViewFromLocalDataSet(0).Item("present")) = 0 Then
                    ObjAttendanceLog.IsPreDayMarkAsAbsent = True
                Else
                    ObjAttendanceLog.IsPreDayMarkAsAbsent = False
                End If
            End If
            ' Takes the earliest punch with direction "in" or blank, after AttendanceEndTime and
            ' up to the end of the attendance date; out punches never become FirstPunch.
            ' FirstPunch drives the nearest-shift choice, LateBy and the start of the punch
            ' window.
            Dim ViewFromLocalDataSet1 = New DataView(LocalDataset.Tables("LogRecords"), "(logDate > #" & AttendanceEndTime.ToString("yyyy-MM-dd HH:mm:ss") & "# and logDate <= #" & CDate(ObjAttendanceLog.AttendanceDate & " 23:59:59 ").ToString("yyyy-MM-dd HH:mm") & "#) and (Direction='in' or Direction='' )", "LogDate asc", DataViewRowState.CurrentRows)
            If ViewFromLocalDataSet1.Count > 0 Then
                ObjAttendanceLog.FirstPunch = ViewFromLocalDataSet1(0).Item("Logdate")
            End If
            ' Gets the assigned shift for the date from the fixed setting, an employee or
            ' department assignment, or the shift calendar; 0 means none.
            ObjAttendanceLog.ShiftId = GetEmployeeAssignedShift(GlobalDataSet, LocalDataset, ObjAttendanceLog.AttendanceDate, ObjAttendanceLog.EmployeeId)
            ' Outside auto-shift mode, an unassigned day inherits the previous day's shift when
            ' that id is above 4.
            If Not CBool(GlobalDataSet.Tables("MasterSettings").Rows(0).Item("IsAutoShift")) Then
                If ObjAttendanceLog.ShiftId = 0 And ShiftId > 4 Then
                    ObjAttendanceLog.ShiftId = ShiftId
                End If
            End If
            ' A shift id of 1 by itself makes the day a weekly off. Otherwise DayOfWeek (0 for
            ' Sunday to 6) is compared first to WeeklyOff1, gated by SundayWeeklyOff, and then to
            ' WeeklyOff2, gated by SaturdayWeeklyOff. Because of ElseIf, a day matching WeeklyOff1
            ' is never tested against WeeklyOff2.
            If ObjAttendanceLog.ShiftId = 1 Then
                ObjAttendanceLog.WeeklyOff = 1
            ElseIf ObjAttendanceLog.AttendanceDate.DayOfWeek = LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("WeeklyOff1") Then
                If CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("SundayWeeklyOff")) = True Then
                    ObjAttendanceLog.WeeklyOff = 1
                End If

            ElseIf ObjAttendanceLog.AttendanceDate.DayOfWeek = LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("WeeklyOff2") Then
                If CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("SaturdayWeeklyOff")) = True Then
                    Dim whichSaturday As String = LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("whichSaturday")
                    Dim attendanceweek As String
                    ' CalculateWeekNumber's result is compared with labels such as "2nd".
                    ' whichSaturday may be "Every", one such label, "Alt(2,4)" or "Alt(1,3,5)".
                    ' For example, under "Alt(2,4)" a matching weekday in the 2nd or 4th week is
                    ' off, and one in the 3rd week is not.
                    attendanceweek = CommonFunctions.CalculateWeekNumber(ObjAttendanceLog.AttendanceDate)
                    If whichSaturday = "Every" Or whichSaturday = attendanceweek Then
                        ObjAttendanceLog.WeeklyOff = 1
                    ElseIf whichSaturday = "Alt(2,4)" Then
                        If attendanceweek = "2nd" Or attendanceweek = "4th" Then
                            ObjAttendanceLog.WeeklyOff = 1
                        End If
                    ElseIf whichSaturday = "Alt(1,3,5)" Then
                        If attendanceweek = "1st" Or attendanceweek = "3rd" Or attendanceweek = "5th" Then
                            ObjAttendanceLog.WeeklyOff = 1
                        End If
                    End If
                End If
            End If
            ' Holidays are checked only on days that are not weekly offs, and the first matching
            ' holiday row ends the search.
            If ObjAttendanceLog.WeeklyOff = 0 Then
                If LocalDataset.Tables("HolidayDetails").Rows.Count > 0 Then
                    Dim I As Integer = 0
                    While I < LocalDataset.Tables("HolidayDetails").Rows.Count
                        If Trim(LocalDataset.Tables("HolidayDetails").Rows(I).Item("HolidayGroups")) <> "" Then
                            ' HolidayGroups holds group numbers, and the lookarounds stop the
                            ' employee's group from matching inside a longer number. For "2,12",
                            ' group 2 matches; group 1 does not, because its only occurrence is
                            ' followed by a 2.
                            If System.Text.RegularExpressions.Regex.IsMatch(LocalDataset.Tables("HolidayDetails").Rows(I).Item("HolidayGroups").ToString, "(?<!\d)" & HoliidayGroup & "(?!\d)") Then
                                ObjAttendanceLog.Holiday = 1
                                Exit While
                            End If
                        ElseIf LocalDataset.Tables("HolidayDetails").Rows(I).Item("CompanyId") = CompanyId Or CInt(LocalDataset.Tables("HolidayDetails").Rows(I).Item("CompanyId")) = 0 Then
                            ObjAttendanceLog.Holiday = 1
                            Exit While
                        End If
                        I = I + 1
                    End While
                End If
            End If
            ' On a holiday or weekly off, an assigned id below 5 other than 2 is dropped, so the
            ' shift is picked from the first punch below. Or works on the 0/1 integer values here,
            ' so either flag triggers the reset.
            If (ObjAttendanceLog.Holiday Or ObjAttendanceLog.WeeklyOff) And ObjAttendanceLog.ShiftId < 5 And ObjAttendanceLog.ShiftId <> 2 Then
                ObjAttendanceLog.ShiftId = 0
            End If
            ' Picks the shift whose BeginTime on the attendance date is nearest to FirstPunch in
            ' minutes, earlier or later, and a tie keeps the earlier candidate. A first punch at
            ' 08:50 against shifts starting 09:00 and 14:00 gives 10 and 310 minutes, so the 09:00
            ' shift wins. With no first punch, FirstPunch holds the 1900 value, every distance
            ' exceeds the starting 1000000 minutes, and ShiftId stays 0.
            If ObjAttendanceLog.ShiftId = 0 Then
                Dim I As Integer = 0
                Dim MinDuration = 1000000
                Dim NearestDuration As Integer
                Dim ViewFromGLobalDataSet = New DataView()
                ' With a shift group, only that group's shifts are candidates, each looked up in
                ' ShiftDetails. Ids with no row there, such as 1, 3 and 4, are passed over.
                If tmpI <> 0 Then
                    ViewFromGLobalDataSet = New DataView(GlobalDataSet.Tables("ShiftGroupShifts"), "ShiftGroupId = " & tmpI, "", DataViewRowState.CurrentRows)
                End If
                If ViewFromGLobalDataSet.Count > 0 Then
                    While I <> ViewFromGLobalDataSet.Count
                        Dim DataView3 As DataView
                        DataView3 = New DataView(GlobalDataSet.Tables("ShiftDetails"), "ShiftId = " & CInt(ViewFromGLobalDataSet(I).Item("ShiftId")), "", DataViewRowState.CurrentRows)
                        If DataView3.Count = 1 Then
                            NearestDuration = Math.Abs(DateDiff(DateInterval.Minute, ObjAttendanceLog.FirstPunch, CDate(ObjAttendanceLog.AttendanceDate.ToString("yyyy-MM-dd") + " " + DataView3(0).Item("BeginTime"))))
                            If NearestDuration < MinDuration Then
                                ObjAttendanceLog.ShiftId = DataView3(0).Item("ShiftId")
                                MinDuration = NearestDuration
                            End If
                        End If
                        I = I + 1
                    End While
                Else
                    ' Without a group, every loaded shift is a candidate except shift 2.
                    While I <> GlobalDataSet.Tables("ShiftDetails").Rows.Count
                        NearestDuration = Math.Abs(DateDiff(DateInterval.Minute, ObjAttendanceLog.FirstPunch, CDate(ObjAttendanceLog.AttendanceDate.ToString("yyyy-MM-dd") + " " + GlobalDataSet.Tables("ShiftDetails").Rows(I).Item("BeginTime"))))
                        If NearestDuration < MinDuration Then
                            If Not GlobalDataSet.Tables("ShiftDetails").Rows(I).Item("ShiftId") = 2 Then
                                ObjAttendanceLog.ShiftId = CInt(GlobalDataSet.Tables("ShiftDetails").Rows(I).Item("ShiftId"))
                                MinDuration = NearestDuration
                            End If
                        End If
                        I = I + 1
                    End While
                End If
            End If
            ' An existing row for this day supplies any manual overtime and its id, so
            ' SaveAttendanceLog updates that row instead of inserting a new one.
            ViewFromLocalDataSet = New DataView(LocalDataset.Tables("AttendanceLogs"), "AttendanceDate = #" & ObjAttendanceLog.AttendanceDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows)
            If ViewFromLocalDataSet.Count > 0 Then
                ObjAttendanceLog.OverTimeE = ViewFromLocalDataSet(0).Item("OverTimeE")
                ObjAttendanceLog.AttendanceLogId = ViewFromLocalDataSet(0).Item("AttendanceLogId")
            End If
            ' IsonSpecialOff -1 is the integer form of True. CalculateStatus and SaveAttendanceLog
            ' test it as a Boolean.
            If LocalDataset.Tables("SpecialEntriesDetails").Rows.Count > 0 Then
                If CBool(LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("IsApproved")) Then
                    ObjAttendanceLog.IsonSpecialOff = -1
                    ObjAttendanceLog.SpecialOffType = LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("SpecialType")
                    ObjAttendanceLog.SpecialOffRemark = LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("Remarks")
                    ObjAttendanceLog.SpecialOffDuration = LocalDataset.Tables("SpecialEntriesDetails").Rows(0).Item("Duration")
                End If
            End If

            ' Only the first leave row is considered. LeaveStatus sets the fraction of a day:
            ' FullDay 1, HalfDay 0.5, QuarterDay 0.25, 3/4Day 0.75; any other value leaves
            ' LeaveDuration unchanged. An unapproved leave clears both fields.
            If LocalDataset.Tables("LeaveEntriesDetails").Rows.Count > 0 Then
                If CBool(LocalDataset.Tables("LeaveEntriesDetails").DefaultView.Item(0).Item("IsApproved")) = True Then
                    ObjAttendanceLog.IsOnLeave = -1
                    ObjAttendanceLog.LeaveType = LocalDataset.Tables("LeaveEntriesDetails").Rows(0).Item("LeaveTypeSName")
                    ObjAttendanceLog.LeaveRemarks = LocalDataset.Tables("LeaveEntriesDetails").Rows(0).Item("Remarks")
                    ObjAttendanceLog.LeaveTypeId = LocalDataset.Tables("LeaveEntriesDetails").Rows(0).Item("LeaveTypeId")
                    Dim LeaveStatus As String = LocalDataset.Tables("LeaveEntriesDetails").Rows(0).Item("LeaveStatus")
                    If LeaveStatus = "FullDay" Then
                        ObjAttendanceLog.LeaveDuration = 1
                    ElseIf LeaveStatus = "HalfDay" Then
                        ObjAttendanceLog.LeaveDuration = 0.5
                    ElseIf LeaveStatus = "QuarterDay" Then
                        ObjAttendanceLog.LeaveDuration = 0.25
                    ElseIf LeaveStatus = "3/4Day" Then
                        ObjAttendanceLog.LeaveDuration = 0.75
                    End If
                Else
                    ObjAttendanceLog.IsOnLeave = 0
                    ObjAttendanceLog.LeaveDuration = 0
                End If
            End If
            DatabaseConnection.UnloadDB(False)
        End Sub

        ''' <summary>
        ''' Turns the prepared record into figures. It loads the category rules and, when a first
        ''' punch exists, reads the shift, sets the punch window, pairs punches into Duration and
        ''' sets period statuses. On working days it also sets late and early minutes and overtime.
        ''' CalculateStatus then sets Present, Absent and the status text for every day, punched or
        ''' not.
        ''' </summary>
        Public Shared Sub ProcessAttendanceLogs(ByRef ObjAttendanceLog As AttendenceLogs, ByVal GlobalDataSet As DataSet, ByVal LocalDataset As DataSet)
            Dim objcategory As New Category
            Dim ObjShift As New Shift
            ObjShift.ShiftId = ObjAttendanceLog.ShiftId
            LoadCategoryDetails(LocalDataset, objcategory)
            ' These category flags are copied onto the record because SaveAttendanceLog applies
            ' the absence rules and has no category object.
            ObjAttendanceLog.IsMarkAsAbsentIfBothPreAndSuffixDayAbsent = objcategory.MarkWOandHAsBothDayAbsent
            ObjAttendanceLog.MarkWOandHAsAbsent = objcategory.MarkWOandHAsAbsent
            ObjAttendanceLog.MarkAsAbsentForContiousdays = objcategory.MarkAsAbsentForLate
            ' Yesterday's unworked-off-day flag only counts when the category enables that rule.
            If objcategory.MarkWOandHAsPreDayAbsent = False Then
                ObjAttendanceLog.IsPreDayMarkAsAbsent = False
            End If
            If objcategory.MarkAsAbsentForLate = True Then
                ObjAttendanceLog.ContiousLateDays = objcategory.ContiousLateDay
                ObjAttendanceLog.AbsentDayType = objcategory.AbsentDayType
            End If
            ' With no first punch, the day keeps Duration 0 and goes straight to CalculateStatus.
            ' It becomes absent unless a weekly-off, holiday or leave marker applies.
            If CDate(ObjAttendanceLog.FirstPunch) <> CDate("1900-01-01") Then
                Try
                    ' GetShiftDetails throws when ShiftId has no ShiftDetails row, for example 0.
                    ' The Catch leaves ObjShift with whatever was set before the failure, and
                    ' processing continues.
                    GetShiftDetails(GlobalDataSet, ObjAttendanceLog, ObjShift)
                    If ObjShift.IsPartialDayApplicable = True Then
                        ' On the shift's partial day, the category's P-prefixed limits replace the
                        ' normal ones and breaks are not deducted. The shift runs from
                        ' PartialDayBeginTime to PartialDayEndTime, ending on the next day when
                        ' the begin time compares greater than the end time, as in 20:00 to 02:00.
                        If ObjAttendanceLog.AttendanceDate.DayOfWeek = ObjShift.PartialDay Then
                            objcategory.CalculateHalfDay = objcategory.PCalculateHalfDay
                            objcategory.CalculateAbsentDay = objcategory.PCalculateAbsentDay
                            objcategory.DeductBreakHours = False
                            objcategory.AbsentDayMins = objcategory.PAbsentDayMins
                            objcategory.HalfDayMins = objcategory.PHalfDayMins
                            ObjShift.ShiftBeginDateTime = ObjAttendanceLog.AttendanceDate & " " & ObjShift.PartialDayBeginTime
                            If ObjShift.PartialDayBeginTime > ObjShift.PartialDayEndTime Then
                                ObjShift.ShiftEndDateTime = DateAdd(DateInterval.Day, 1, ObjAttendanceLog.AttendanceDate) & " " & ObjShift.PartialDayEndTime
                            Else
                                ObjShift.ShiftEndDateTime = ObjAttendanceLog.AttendanceDate & " " & ObjShift.PartialDayEndTime
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Dim i As Integer
                    i = 0
                End Try
                ' Provisional value; CalculateStatus recomputes Present from Duration.
                ObjAttendanceLog.Present = 1
                Dim PunchBeginDuration As Integer
                ' The shift's own lead time takes priority over the global setting whenever it is
                ' not 0.
                If ObjShift.PunchBeginDuration <> 0 Then
                    PunchBeginDuration = CInt(ObjShift.PunchBeginDuration)
                Else
                    PunchBeginDuration = CInt(GlobalDataSet.Tables("MasterSettings").Rows(0).Item("PunchBeginDuration"))
                End If
                Dim BeginTime As DateTime
                Dim EndTime As DateTime
                GetDayBeginAndEndTime(GlobalDataSet, LocalDataset, ObjAttendanceLog, BeginTime, EndTime, PunchBeginDuration, ObjShift)
                ' A nonzero shift punchEndDuration replaces the window end with the shift end plus
                ' that many minutes: an 18:00 end with 120 gives 20:00.
                If ObjShift.punchEndDuration <> 0 Then
                    EndTime = DateAdd(DateInterval.Minute, CInt(ObjShift.punchEndDuration), ObjShift.ShiftEndDateTime)
                End If
                Dim MinDiffBetweenTwoPunch As Integer
                MinDiffBetweenTwoPunch = CInt(GlobalDataSet.Tables("MasterSettings").Rows(0).Item("MinDiffBetweenTwoPunch"))
                ' Punches must be paired before period statuses are set. Both must happen before
                ' the shift adjustment and overtime, which read LogRecords, Duration, lastPunch
                ' and the before and after minutes.
                GetPunchRecords(LocalDataset, ObjAttendanceLog, BeginTime, EndTime, MinDiffBetweenTwoPunch, objcategory, ObjShift)
                CalcultatePeriodStatus(ObjAttendanceLog, ObjShift, objcategory)
                If ObjAttendanceLog.LogRecords.Count > 0 Then
                    ' On holidays and weekly offs no late, early or overtime split is made; the
                    ' whole Duration becomes overtime below.
                    If Not (ObjAttendanceLog.Holiday = 1 Or ObjAttendanceLog.WeeklyOff = 1) Then
                        AdjustDurationAccordingToShiftDetails(ObjAttendanceLog, ObjShift, objcategory)
                        CalculateOT(ObjAttendanceLog, ObjShift, objcategory)
                    End If
                End If
            End If
            CalculateStatus(ObjAttendanceLog, objcategory)
            ' Runs after CalculateStatus, so presence is judged on the full Duration before it
            ' moves to OverTime. Under "OT Not Applicable", Duration stays and OverTime is 0.
            If ObjAttendanceLog.Holiday = 1 Or ObjAttendanceLog.WeeklyOff = 1 Then
                Dim OTFormula As String
                OTFormula = objcategory.OvertimeFormula
                If OTFormula = "OT Not Applicable" Then
                    ObjAttendanceLog.OverTime = 0
                Else
                    ObjAttendanceLog.OverTime = ObjAttendanceLog.Duration
                    ObjAttendanceLog.Duration = 0
                End If
            End If
            ' A day that still has no shift is stored with id 3.
            If ObjAttendanceLog.ShiftId = 0 Then
                ObjAttendanceLog.ShiftId = 3
            End If
            ' OutTime moves to the last log in the window when that is later, including punches
            ' the minimum-gap rule dropped. The out device moves with it.
            If ObjAttendanceLog.OutTime < ObjAttendanceLog.LastLogRecord Then
                ObjAttendanceLog.OutTime = ObjAttendanceLog.LastLogRecord
                ObjAttendanceLog.OutDeviceId = ObjAttendanceLog.LastLogRecordDevice
            End If
        End Sub

        ''' <summary>
        ''' Returns 2 in fixed-shift mode. Otherwise a single employee assignment beats a single
        ''' department assignment, and a table holding two or more rows counts as none. When the
        ''' chosen shift is a shift calendar, the calendar row for the date gives the actual shift;
        ''' a missing or repeated row gives 0. The assignment tables come from LocalDataset, built
        ''' for the attendance date, so only the calendar lookup depends on AttendanceDate.
        ''' </summary>
        Public Shared Function GetEmployeeAssignedShift(ByVal GlobalDataSet As DataSet, ByVal LocalDataset As DataSet, ByVal AttendanceDate As String, ByVal EmployeeId As Integer) As Integer
            Dim CMDobj As New OleDb.OleDbCommand
            Dim ShiftId As Integer = 0
            If CBool(GlobalDataSet.Tables("MasterSettings").Rows(0).Item("IsFixedShift")) Then
                'FixedShift
                ShiftId = 2
            Else
                If LocalDataset.Tables("EmployeeShift").Rows.Count = 1 Then
                    ShiftId = CInt(LocalDataset.Tables("EmployeeShift").Rows(0).Item("ShiftId"))
                ElseIf LocalDataset.Tables("DepartmentShift").Rows.Count = 1 Then
                    ShiftId = CInt(LocalDataset.Tables("DepartmentShift").Rows(0).Item("ShiftId"))
                End If
                If ShiftId <> 0 Then
                    Dim DataView1 As DataView
                    Dim DataView2 As DataView
                    DataView1 = New DataView(GlobalDataSet.Tables("ShiftDetails"), "ShiftId = " & ShiftId & " and ShiftType='ShiftCalendar'", "", DataViewRowState.CurrentRows)
                    If DataView1.Count > 0 Then
                        DataView2 = New DataView(GlobalDataSet.Tables("ShiftCalendershift"), "ShiftDate = #" + CDate(AttendanceDate).ToString("yyyy-MM-dd") + "# and ShiftCalendarId=" & ShiftId, "", DataViewRowState.CurrentRows)
                        If DataView2.Count = 1 Then
                            ShiftId = DataView2(0).Item("ShiftId")
                        Else
                            ShiftId = 0
                        End If
                    End If
                End If

            End If
            Return ShiftId
        End Function

        ''' <summary>
        ''' Copies the category settings from the first employee row. A field converted outside Try
        ''' throws on a null value, which ends the calculation. The four fields in Try blocks fall
        ''' back instead: the partial-day half and absent limits to 0, early-going grace to the
        ''' normal grace, and MaxOT to 0, which CalculateOT reads as no cap.
        ''' </summary>
        Private Shared Sub LoadCategoryDetails(ByVal LocalDataset As DataSet, ByRef objCategory As Category)
            objCategory.CategoryFName = CStr(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("CategoryFName"))
            objCategory.CategorySName = CStr(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("CategorySName"))
            objCategory.ConsiderEarlyPunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("ConsiderEarlyPunch"))
            objCategory.ConsiderFirstLastPunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("ConsiderFirstLastPunch"))
            objCategory.ConsiderLatePunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("ConsiderLatePunch"))
            objCategory.DeductBreakHours = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("DeductBreakHours"))
            objCategory.GraceTime = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("GraceTime"))
            objCategory.HalfDayMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("HalfDayMins"))
            objCategory.AbsentDayMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("AbsentDayMins").ToString())
            objCategory.MinOT = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("MinOT"))
            objCategory.SaturdayWeeklyOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("SaturdayWeeklyOff"))
            objCategory.OvertimeFormula = CStr(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("OTFormula"))
            objCategory.SundayWeeklyOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("SundayWeeklyOff"))
            objCategory.WhichSaturday = CStr(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("WhichSaturday"))
            objCategory.CalculateHalfDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("CalculateHalfDay"))
            objCategory.CalculateAbsentDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("CalculateAbsentDay"))
            objCategory.TransferHPintoCompOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("TransferHPintoCompOff"))
            objCategory.TransferWOPintoCompOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("TransferWOPintoCompOff"))
            objCategory.ForMissedPunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("ForMissedPunch"))
            objCategory.MarkWOandHAsAbsent = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("MarkWOandHAsAbsent"))
            objCategory.MarkWOandHAsPreDayAbsent = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("MarkWOandHAsPreDayAbsent"))
            objCategory.MarkWOandHAsBothDayAbsent = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("MarkWOandHAsBothDayAbsent"))
            objCategory.MarkAsAbsentForLate = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("MarkAsAbsentForLate"))
            ' The late-penalty settings are read only when that rule is on.
            If objCategory.MarkAsAbsentForLate Then
                objCategory.ContiousLateDay = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("ContiousLateDay"))
                objCategory.AbsentDayType = CStr(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("AbsentDayType"))
            End If
            objCategory.PCalculateHalfDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("PCalculateHalfDay"))
            objCategory.PCalculateAbsentDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("PCalculateAbsentDay"))
            Try
                objCategory.PHalfDayMins = CStr(CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("PHalfDayMins")))
            Catch ex As Exception
                objCategory.PHalfDayMins = CStr(0)
            End Try
            Try
                objCategory.PAbsentDayMins = CStr(CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("PAbsentDayMins").ToString()))
            Catch ex As Exception
                objCategory.PAbsentDayMins = CStr(0)
            End Try
            Try
                objCategory.EarlyGoingGraceTime = CStr(CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("EarlyGoingGraceTime")))
            Catch ex As Exception
                objCategory.EarlyGoingGraceTime = objCategory.GraceTime
            End Try
            Try
                objCategory.MaxOT = CStr(CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0).Item("MaxOT")))
            Catch ex As Exception
                objCategory.MaxOT = 0
            End Try
        End Sub

        ''' <summary>
        ''' Reads the shift row into objShift and places its begin, end and break times on the
        ''' attendance date. Times are taken as HH:mm text. DataView1.Item(0) throws when the id has
        ''' no row, and ProcessAttendanceLogs catches that.
        ''' </summary>
        Private Shared Sub GetShiftDetails(ByVal GlobalDataset As DataSet, ByVal objAttendanceLog As AttendenceLogs, ByRef objShift As Shift)
            Dim DataView1 As DataView
            DataView1 = New DataView(GlobalDataset.Tables("ShiftDetails"), "shiftId = " & objShift.ShiftId, "", DataViewRowState.CurrentRows)
            objShift.ShiftBeginTime = CDate(DataView1.Item(0).Item("BeginTime")).ToString("HH:mm")
            objShift.ShiftEndTime = CDate(DataView1.Item(0).Item("EndTime")).ToString("HH:mm")
            objShift.Break1 = CBool(DataView1.Item(0).Item("Break1"))
            objShift.Break2 = CBool(DataView1.Item(0).Item("Break2"))
            objShift.punchEndDuration = CInt(DataView1.Item(0).Item("punchEndDuration"))
            objShift.PunchBeginDuration = CInt(DataView1.Item(0).Item("PunchBeginDuration"))
            objShift.ShiftBeginDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.ShiftBeginTime
            objShift.IsGraceTimeApplicable = CBool(DataView1.Item(0).Item("IsGraceTimeApplicable"))
            If objShift.IsGraceTimeApplicable Then
                objShift.GraceTime = CInt(DataView1.Item(0).Item("GraceTime"))
            End If
            objShift.IsPartialDayApplicable = CBool(DataView1.Item(0).Item("IsPartialDayApplicable"))
            If objShift.IsPartialDayApplicable Then
                objShift.PartialDay = CInt(DataView1.Item(0).Item("PartialDay"))
                objShift.PartialDayBeginTime = CStr(DataView1.Item(0).Item("PartialDayBeginTime"))
                objShift.PartialDayEndTime = CStr(DataView1.Item(0).Item("PartialDayEndTime"))
            End If
            ' An end time earlier than the begin time marks a shift that crosses midnight: 22:00
            ' to 06:00 ends at 06:00 on the next day.
            If objShift.ShiftBeginTime > objShift.ShiftEndTime Then
                objShift.ShiftEndDateTime = DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.ShiftEndTime
            Else
                objShift.ShiftEndDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.ShiftEndTime
            End If

            If objShift.Break1 Then
                objShift.Break1BeginTime = CDate(DataView1.Item(0).Item("Break1BeginTime")).ToString("HH:mm")
                objShift.Break1EndTime = CDate(DataView1.Item(0).Item("Break1EndTime")).ToString("HH:mm")
                ' A break that starts after the shift's begin time is placed on the attendance
                ' date, with its end moved to the next day if it wraps. A break at or before the
                ' begin time belongs to a night shift's hours after midnight: with a 22:00 shift,
                ' a 02:00 to 02:30 break falls wholly on the next day.
                If objShift.Break1BeginTime > objShift.ShiftBeginTime Then
                    If objShift.Break1BeginTime < objShift.Break1EndTime Then
                        objShift.Break1BeginDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.Break1BeginTime
                        objShift.Break1EndDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.Break1EndTime
                    Else
                        objShift.Break1BeginDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.Break1BeginTime
                        objShift.Break1EndDateTime = CStr(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate)) & " " & objShift.Break1EndTime
                    End If
                Else
                    objShift.Break1BeginDateTime = CStr(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate)) & " " & objShift.Break1BeginTime
                    objShift.Break1EndDateTime = CStr(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate)) & " " & objShift.Break1EndTime
                End If
            End If

            ' Second break, placed by the same rules as the first.
            If objShift.Break2 Then
                objShift.Break2BeginTime = CDate(DataView1.Item(0).Item("Break2BeginTime")).ToString("HH:mm")
                objShift.Break2EndTime = CDate(DataView1.Item(0).Item("Break2EndTime")).ToString("HH:mm")
                If objShift.Break2BeginTime > objShift.ShiftBeginTime Then
                    If objShift.Break2BeginTime < objShift.Break2EndTime Then
                        objShift.Break2BeginDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.Break2BeginTime
                        objShift.Break2EndDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.Break2EndTime
                    Else
                        objShift.Break2BeginDateTime = CStr(objAttendanceLog.AttendanceDate) & " " & objShift.Break2BeginTime
                        objShift.Break2EndDateTime = CStr(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate)) & " " & objShift.Break2EndTime
                    End If
                Else
                    objShift.Break2BeginDateTime = CStr(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate)) & " " & objShift.Break2BeginTime
                    objShift.Break2EndDateTime = CStr(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate)) & " " & objShift.Break2EndTime
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the day's accepted punch list in three passes over the logs between begintime and
        ''' Endtime. The passes collect every log, filter and orient them, then rebuild the
        ''' PunchRecords text with final directions. It then closes a trailing in punch, sets
        ''' InTime, OutTime and lastPunch, and sums Duration in minutes.
        ''' </summary>
        Private Shared Sub GetPunchRecords(ByRef LocalDataset As DataSet, ByRef objAttendanceLog As AttendenceLogs, ByVal begintime As DateTime, ByVal Endtime As DateTime, ByVal MinDiffBetweenTwoPunch As Integer, ByVal objCategory As Category, ByVal objShift As Shift)
            objAttendanceLog.LogRecords = New ArrayList()
            Dim DirectionToSet As String
            Dim LastOutTime As DateTime
            Dim Duration As Integer
            Dim ObjdataView1 As DataView
            Dim I, J As Integer
            Dim LastDirection As String = ""
            DirectionToSet = "out"
            Dim MinDifferenceBetweenPunch = MinDiffBetweenTwoPunch
            LastOutTime = CDate("1900-01-01")
            I = 0
            Dim i4 As Integer
            i4 = 0
            Dim StartDirection As String
            StartDirection = "out"
            Dim ListHavingAllLogs As ArrayList
            ListHavingAllLogs = New ArrayList
            ObjdataView1 = New DataView(LocalDataset.Tables("LogRecords"), " logDate >=#" & begintime.ToString("yyyy-MM-dd HH:mm") & "# and logDate <= #" & Endtime.ToString("yyyy-MM-dd HH:mm") & "#", "Logdate asc", DataViewRowState.CurrentRows)
            While I < ObjdataView1.Count
                ' A null direction becomes an empty string on the local log row itself, so the
                ' comparisons below never see DBNull.
                If IsDBNull(ObjdataView1.Item(I).Item("Direction")) Then
                    ObjdataView1.Item(I).Row.Item("Direction") = ""
                End If
                Dim PunchRecord As logs
                PunchRecord = New logs
                PunchRecord.LogDate = ObjdataView1.Item(I).Item("Logdate")
                PunchRecord.DeviceId = ObjdataView1.Item(I).Item("DeviceId")
                PunchRecord.Direction = ObjdataView1.Item(I).Item("Direction")
                PunchRecord.DeviceSName = ObjdataView1.Item(I).Item("DeviceSName")

                objAttendanceLog.PunchRecords = objAttendanceLog.PunchRecords & PunchRecord.LogDate.ToString("HH:mm") & ":" & PunchRecord.Direction & "(" & PunchRecord.DeviceSName & "),"
                ListHavingAllLogs.Add(PunchRecord)
                ' LastLogRecord ends as the latest log in the window, whatever its direction.
                ' ProcessAttendanceLogs uses it to extend OutTime.
                objAttendanceLog.LastLogRecord = ObjdataView1.Item(I).Item("Logdate")
                objAttendanceLog.LastLogRecordDevice = ObjdataView1.Item(I).Item("DeviceSName")
                I = I + 1
            End While
            I = 0
            LastOutTime = CDate("1900-01-01")
            ' Second pass: a first log marked "out" is skipped. Any punch within
            ' MinDiffBetweenTwoPunch minutes of the last accepted one is dropped, whatever its
            ' direction. With a 2-minute gap, 09:00, 09:01 and 09:05 keep 09:00 and 09:05. The
            ' first candidate is measured from the 1900 reset value, so it always passes.
            While I < ObjdataView1.Count
                'Punches of Direction in or '' are neglected if (a) the punch is at begin of period and Direction = out
                'or (b) Punches of Direction in or '' are neglected if the duration from last punch is less than MinDiffBetweenTwoPunch
                If Not (I = 0 And ObjdataView1(I).Item("Direction") = "out") Then
                    If Math.Abs(DateDiff(DateInterval.Second, LastOutTime, ObjdataView1(I).Item("Logdate"))) > (MinDifferenceBetweenPunch * 60) Then
                        Dim objPunchRecord As logs
                        objPunchRecord = New logs
                        objPunchRecord.LogDate = ObjdataView1(I).Item("Logdate")
                        objPunchRecord.DeviceId = ObjdataView1(I).Item("DeviceId")
                        objPunchRecord.Direction = ObjdataView1(I).Item("Direction")
                        objPunchRecord.DeviceSName = ObjdataView1(I).Item("DeviceSName")
                        LastOutTime = ObjdataView1(I).Item("Logdate")
                        ' Blank directions alternate, starting with in: a blank after an in
                        ' becomes out, otherwise in. Four blank punches at 09:00, 13:00, 14:00 and
                        ' 18:00 become in, out, in, out.
                        If Trim(objPunchRecord.Direction) = "" Then
                            If LastDirection = "in" Then
                                objPunchRecord.Direction = "out"
                            Else
                                objPunchRecord.Direction = "in"
                            End If
                        End If
                        LastDirection = objPunchRecord.Direction
                        objAttendanceLog.LogRecords.Add(objPunchRecord)
                        i4 = 0
                        ' The resolved direction is copied to the matching entry of the full list,
                        ' matched on device and exact time, so the rebuilt text shows it. Rejected
                        ' punches keep their raw direction.
                        While ListHavingAllLogs.Count > i4
                            If ListHavingAllLogs(i4).DeviceId = objPunchRecord.DeviceId And CDate(ListHavingAllLogs(i4).LogDate) = objPunchRecord.LogDate Then
                                ListHavingAllLogs(i4).Direction = objPunchRecord.Direction
                            End If
                            i4 = i4 + 1
                        End While
                    End If
                End If
                I = I + 1
            End While
            J = 0
            ' The text is rebuilt from scratch as "HH:mm:direction(device)," entries for every log
            ' in the window, rejected ones included.
            objAttendanceLog.PunchRecords = ""
            While ListHavingAllLogs.Count > J
                objAttendanceLog.PunchRecords = objAttendanceLog.PunchRecords & CDate(ListHavingAllLogs(J).LogDate).ToString("HH:mm") & ":" & ListHavingAllLogs(J).Direction & "(" & ListHavingAllLogs(J).DeviceSName & "),"
                J = J + 1
            End While
            Dim CheckIsFirstAndLastPunchInAndOut As Boolean
            CheckIsFirstAndLastPunchInAndOut = True
            Dim ForMissedPunch As Boolean
            ForMissedPunch = objCategory.ForMissedPunch
            If objAttendanceLog.LogRecords.Count > 0 Then
                ' InTime is the first accepted punch of the window, which starts at FirstPunch.
                objAttendanceLog.InTime = objAttendanceLog.LogRecords(0).LogDate
                objAttendanceLog.InDeviceId = objAttendanceLog.LogRecords(0).DeviceSName
            End If

            objAttendanceLog.IsMissedOutPunch = False
            ' Repeats until the last accepted punch is not "in". With ForMissedPunch False, a
            ' synthetic out marked "SE" is added at the shift end, or at Endtime when the last in
            ' is at or after the shift end. With ForMissedPunch True, the trailing in is removed
            ' instead, which may leave no punches. Under ConsiderFirstLastPunch with more than two
            ' punches, both modes instead drop the second-to-last punch and turn the last one into
            ' an out.
            While CheckIsFirstAndLastPunchInAndOut And objAttendanceLog.LogRecords.Count > 0
                If objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).Direction = "in" Then
                    objAttendanceLog.IsMissedOutPunch = True
                    If ForMissedPunch = False Then
                        Dim objPunchRecord As logs
                        objPunchRecord = New logs
                        ' Example: in 09:00, out 13:00, in 14:00 with an 18:00 shift end gets an
                        ' SE out at 18:00. Under ConsiderFirstLastPunch, the 13:00 out is removed
                        ' and 14:00 becomes the out.
                        If objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).LogDate >= objShift.ShiftEndDateTime Then
                            objPunchRecord.LogDate = Endtime
                        Else
                            objPunchRecord.LogDate = objShift.ShiftEndDateTime

                        End If
                        If objCategory.ConsiderFirstLastPunch = True And objAttendanceLog.LogRecords.Count > 2 Then
                            objAttendanceLog.LogRecords.RemoveAt(objAttendanceLog.LogRecords.Count - 2)
                            objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).Direction = "out"
                            objAttendanceLog.IsMissedOutPunch = False
                        Else
                            objPunchRecord.Direction = "out"
                            objPunchRecord.DeviceSName = "SE"
                            objAttendanceLog.LastLogRecord = objPunchRecord.LogDate
                            objAttendanceLog.LastLogRecordDevice = objPunchRecord.DeviceSName
                            objAttendanceLog.LogRecords.Add(objPunchRecord)
                            objAttendanceLog.PunchRecords = objAttendanceLog.PunchRecords & objPunchRecord.LogDate.ToString("HH:mm") & ":" & objPunchRecord.Direction & "(" & "SE" & "),"
                            CheckIsFirstAndLastPunchInAndOut = False
                        End If
                    Else
                        If objCategory.ConsiderFirstLastPunch = True And objAttendanceLog.LogRecords.Count > 2 Then
                            objAttendanceLog.LogRecords.RemoveAt(objAttendanceLog.LogRecords.Count - 2)
                            objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).Direction = "out"
                            objAttendanceLog.IsMissedOutPunch = False
                        Else
                            objAttendanceLog.LogRecords.RemoveAt(objAttendanceLog.LogRecords.Count - 1)
                        End If
                    End If
                Else
                    CheckIsFirstAndLastPunchInAndOut = False
                End If
            End While


            ' OutTime and lastPunch are the final accepted punch, synthetic or not.
            If objAttendanceLog.LogRecords.Count > 0 Then
                objAttendanceLog.OutTime = objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).LogDate
                objAttendanceLog.OutDeviceId = objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).DeviceSName
                objAttendanceLog.lastPunch = objAttendanceLog.OutTime
            End If
            Duration = objAttendanceLog.Duration
            If objAttendanceLog.LogRecords.Count > 0 Then
                ' First-to-last mode counts whole minutes between the first and last punch after
                ' cutting the seconds: 09:00:40 to 18:10:20 gives 550.
                If objCategory.ConsiderFirstLastPunch Then
                    Duration = Duration + Math.Abs(DateDiff(DateInterval.Minute, CDate(CDate(objAttendanceLog.LogRecords(0).LogDate).ToString("yyyy-MM-dd HH:mm")), CDate(CDate(objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).LogDate).ToString("yyyy-MM-dd HH:mm"))))
                Else
                    ' Pair mode starts from each in, skips any following ins, then runs through
                    ' the following outs to the last one. It adds the minutes from that first in
                    ' to that out. In 09:00, out 13:00, in 14:00, out 18:00 gives 240 plus 240,
                    ' which is 480. In 09:00, in 09:05, out 18:00 gives 540.
                    Dim I2 As Integer
                    Dim J2 As Integer
                    I2 = 0
                    While I2 < objAttendanceLog.LogRecords.Count
                        If objAttendanceLog.LogRecords(I2).direction = "in" Then
                            J2 = I2 + 1
                            While J2 < objAttendanceLog.LogRecords.Count - 1
                                If objAttendanceLog.LogRecords(J2).direction <> "in" Then
                                    Exit While
                                End If
                                J2 = J2 + 1
                            End While

                            While J2 < objAttendanceLog.LogRecords.Count - 1
                                If objAttendanceLog.LogRecords(J2).direction <> "out" Then
                                    J2 = J2 - 1
                                    Exit While
                                End If
                                J2 = J2 + 1
                            End While

                            'If Outpunch is Missed
                            If J2 = objAttendanceLog.LogRecords.Count Then
                                J2 = J2 - 1
                            End If
                            Duration = Duration + Math.Abs(DateDiff(DateInterval.Minute, CDate(CDate(objAttendanceLog.LogRecords(I2).LogDate).ToString("yyyy-MM-dd HH:mm")), CDate(CDate(objAttendanceLog.LogRecords(J2).LogDate).ToString("yyyy-MM-dd HH:mm"))))
                            I2 = J2
                        End If
                        I2 = I2 + 1
                    End While
                End If
            End If
            ' The total builds on the Duration that IntialializeAttendanceLogs reset to 0.
            objAttendanceLog.Duration = Duration
        End Sub

        ''' <summary>
        ''' Compares the day against the shift. It stores ShiftDuration and the minutes worked
        ''' before the shift begin and after the shift end, and subtracts break time when the
        ''' category asks for it. It also sets LateBy and EarlyBy. It is called only when LogRecords
        ''' is not empty, which the index-0 reads below rely on.
        ''' </summary>
        Private Shared Function AdjustDurationAccordingToShiftDetails(ByRef objAttendanceLog As AttendenceLogs, ByRef objshift As Shift, ByRef objCategory As Category) As Integer
            objAttendanceLog.ShiftId = objshift.ShiftId
            objAttendanceLog.ShiftDuration = Math.Abs(DateDiff(DateInterval.Minute, objshift.ShiftBeginDateTime, objshift.ShiftEndDateTime))
            Dim DurationBeforeShiftBegintime As Integer = 0
            Dim DurationAfterShiftEndtime As Integer = 0
            ' First-to-last mode uses only FirstPunch and lastPunch. With a 09:00 to 18:00 shift,
            ' a first punch at 08:30 and a last at 19:00 give 30 minutes before and 60 after. If
            ' all punches end before the shift begins, the whole span counts as before. Likewise,
            ' it all counts as after when the punches start after the shift ends.
            If CBool(objCategory.ConsiderFirstLastPunch) Then
                If objshift.ShiftBeginDateTime > objAttendanceLog.FirstPunch Then
                    DurationBeforeShiftBegintime = Math.Abs(DateDiff(DateInterval.Minute, objshift.ShiftBeginDateTime, objAttendanceLog.FirstPunch))
                    If objAttendanceLog.lastPunch < objshift.ShiftBeginDateTime Then
                        DurationBeforeShiftBegintime = Math.Abs(DateDiff(DateInterval.Minute, objAttendanceLog.lastPunch, objAttendanceLog.FirstPunch))
                    End If
                End If

                If objshift.ShiftEndDateTime < objAttendanceLog.lastPunch Then
                    DurationAfterShiftEndtime = Math.Abs(DateDiff(DateInterval.Minute, objshift.ShiftEndDateTime, objAttendanceLog.lastPunch))
                    If objAttendanceLog.FirstPunch > objshift.ShiftEndDateTime Then
                        DurationAfterShiftEndtime = Math.Abs(DateDiff(DateInterval.Minute, objAttendanceLog.FirstPunch, objAttendanceLog.lastPunch))
                    End If
                End If
            Else
                ' Pair mode splits LogRecords into punches before the shift begin and punches
                ' after the shift end. An open in at either boundary is closed with a synthetic SE
                ' punch, and each list is then paired as in GetPunchRecords. In 08:30, out 19:00
                ' with a 09:00 to 18:00 shift gives an out at 09:00 before (30 minutes) and an in
                ' at 18:00 after (60 minutes).
                Dim EmployeeAttendanceLogsI As Integer
                Dim ShiftDetailsI As Integer
                Dim BeforeBeginShiftChecklist As ArrayList
                Dim PunchDetailOfDiffShift As ArrayList
                EmployeeAttendanceLogsI = 0
                BeforeBeginShiftChecklist = New ArrayList
                PunchDetailOfDiffShift = New ArrayList
                While objAttendanceLog.LogRecords(EmployeeAttendanceLogsI).Logdate < objshift.ShiftBeginDateTime
                    BeforeBeginShiftChecklist.Add(objAttendanceLog.LogRecords(EmployeeAttendanceLogsI))
                    EmployeeAttendanceLogsI = EmployeeAttendanceLogsI + 1
                    If EmployeeAttendanceLogsI >= objAttendanceLog.LogRecords.Count Then
                        Exit While
                    End If
                End While
                If BeforeBeginShiftChecklist.Count > 0 Then
                    If BeforeBeginShiftChecklist(BeforeBeginShiftChecklist.Count - 1).direction = "in" Then
                        Dim tmpPunchRecord As logs
                        tmpPunchRecord = New logs
                        tmpPunchRecord.LogDate = objshift.ShiftBeginDateTime
                        tmpPunchRecord.DeviceId = 2
                        tmpPunchRecord.Direction = "out"
                        tmpPunchRecord.DeviceSName = "SE"
                        BeforeBeginShiftChecklist.Add(tmpPunchRecord)
                    End If
                End If
                ShiftDetailsI = 0
                ' Stops at the first punch after the shift end. When every punch falls within or
                ' before the shift, the index reaches Count and the after list stays empty.
                While objAttendanceLog.LogRecords(ShiftDetailsI).Logdate <= objshift.ShiftEndDateTime
                    ShiftDetailsI = ShiftDetailsI + 1
                    If ShiftDetailsI >= objAttendanceLog.LogRecords.Count Then
                        Exit While
                    End If
                End While
                EmployeeAttendanceLogsI = ShiftDetailsI
                ' When even the first punch is after the shift end, it is taken as is, with no
                ' synthetic in.
                If EmployeeAttendanceLogsI = 0 Then
                    PunchDetailOfDiffShift.Add(objAttendanceLog.LogRecords(EmployeeAttendanceLogsI))
                End If
                While EmployeeAttendanceLogsI < objAttendanceLog.LogRecords.Count
                    ' At the boundary, an in just before the first after-end punch means the
                    ' employee was still in at shift end. A synthetic in at the shift end
                    ' therefore starts the after-hours span.
                    If EmployeeAttendanceLogsI = ShiftDetailsI Then
                        If EmployeeAttendanceLogsI > 0 Then
                            If objAttendanceLog.LogRecords(EmployeeAttendanceLogsI - 1).direction = "in" Then
                                Dim tmpPunchRecord As logs
                                tmpPunchRecord = New logs
                                tmpPunchRecord.LogDate = objshift.ShiftEndDateTime
                                tmpPunchRecord.DeviceId = 2
                                tmpPunchRecord.Direction = "in"
                                tmpPunchRecord.DeviceSName = "SE"
                                PunchDetailOfDiffShift.Add(tmpPunchRecord)
                            End If
                            PunchDetailOfDiffShift.Add(objAttendanceLog.LogRecords(EmployeeAttendanceLogsI))
                        End If
                    Else
                        PunchDetailOfDiffShift.Add(objAttendanceLog.LogRecords(EmployeeAttendanceLogsI))
                    End If
                    EmployeeAttendanceLogsI = EmployeeAttendanceLogsI + 1
                End While
                If BeforeBeginShiftChecklist.Count > 0 Then
                    Dim I As Integer
                    Dim J As Integer
                    I = 0
                    While I < BeforeBeginShiftChecklist.Count
                        'so, that in punch begin with in
                        If BeforeBeginShiftChecklist(I).direction = "in" Then
                            J = I + 1
                            'look for an out punch
                            While J < BeforeBeginShiftChecklist.Count - 1
                                If BeforeBeginShiftChecklist(J).direction <> "in" Then
                                    Exit While
                                End If
                                J = J + 1
                            End While
                            'Then look for an out punc
                            While J < BeforeBeginShiftChecklist.Count - 1
                                If BeforeBeginShiftChecklist(J).direction <> "out" Then
                                    J = J - 1
                                    Exit While
                                End If
                                J = J + 1
                            End While
                            'If no out punch found
                            If J = BeforeBeginShiftChecklist.Count Then J = J - 1
                            'if out punch found then duration is calculated
                            DurationBeforeShiftBegintime = DurationBeforeShiftBegintime + Math.Abs(DateDiff(DateInterval.Minute, BeforeBeginShiftChecklist(I).logdate, BeforeBeginShiftChecklist(J).logdate))
                            I = J
                        End If
                        I = I + 1
                    End While
                End If
                If PunchDetailOfDiffShift.Count > 0 Then
                    Dim I As Integer
                    Dim J As Integer
                    I = 0
                    While I < PunchDetailOfDiffShift.Count
                        'so, that in punch begin with in
                        If PunchDetailOfDiffShift(I).direction = "in" Then
                            J = I + 1
                            'look for an out punch
                            While J < PunchDetailOfDiffShift.Count - 1
                                If PunchDetailOfDiffShift(J).direction <> "in" Then
                                    Exit While
                                End If
                                J = J + 1
                            End While
                            'Then look for an out punc
                            While J < PunchDetailOfDiffShift.Count - 1
                                If PunchDetailOfDiffShift(J).direction <> "out" Then
                                    J = J - 1
                                    Exit While
                                End If
                                J = J + 1
                            End While
                            'If no out punch found

                            If J = PunchDetailOfDiffShift.Count Then J = J - 1
                            'if out punch found then duration is calculated
                            DurationAfterShiftEndtime = DurationAfterShiftEndtime + Math.Abs(DateDiff(DateInterval.Minute, PunchDetailOfDiffShift(I).logdate, PunchDetailOfDiffShift(J).logdate))
                            I = J
                        End If
                        I = I + 1
                    End While
                End If
            End If
            objAttendanceLog.DurationBeforeShiftBegintime = DurationBeforeShiftBegintime
            objAttendanceLog.DurationAfterShiftEndtime = DurationAfterShiftEndtime
            ' Each break's full length is deducted whenever the last punch comes after the break
            ' ends, whether or not the employee punched out for it. A 13:00 to 13:30 break with a
            ' last punch at 18:00 cuts Duration by 30.
            If CBool(objCategory.DeductBreakHours) Then
                If objshift.Break1 Then
                    If objAttendanceLog.lastPunch > objshift.Break1EndDateTime Then
                        objAttendanceLog.Duration = objAttendanceLog.Duration - Math.Abs(DateDiff(DateInterval.Minute, objshift.Break1BeginDateTime, objshift.Break1EndDateTime))
                    End If
                End If
                If objshift.Break2 Then
                    If objAttendanceLog.lastPunch > objshift.Break2EndDateTime Then
                        objAttendanceLog.Duration = objAttendanceLog.Duration - Math.Abs(DateDiff(DateInterval.Minute, objshift.Break2BeginDateTime, objshift.Break2EndDateTime))
                    End If
                End If
            End If
            objAttendanceLog.LateBy = 0
            objAttendanceLog.EarlyBy = 0
            ' A shift-level grace replaces both the late and the early-going grace of the category
            ' for this day.
            If objshift.IsGraceTimeApplicable Then
                objCategory.GraceTime = objshift.GraceTime
                objCategory.EarlyGoingGraceTime = objshift.GraceTime
            End If
            ' A 09:00 shift begin with a first punch at 09:12 gives 12 minutes. With a grace of 10
            ' it stays 12; with 15 it becomes 0. Lateness is measured from FirstPunch, not InTime.
            If objAttendanceLog.FirstPunch > objshift.ShiftBeginDateTime Then
                objAttendanceLog.LateBy = Math.Abs(DateDiff(DateInterval.Minute, objAttendanceLog.FirstPunch, objshift.ShiftBeginDateTime))
                If objCategory.GraceTime >= objAttendanceLog.LateBy Then objAttendanceLog.LateBy = 0
            End If
            ' Early-going runs from lastPunch to the shift end and is cleared when it is within
            ' EarlyGoingGraceTime.
            If objAttendanceLog.lastPunch < objshift.ShiftEndDateTime Then
                objAttendanceLog.EarlyBy = Math.Abs(DateDiff(DateInterval.Minute, objAttendanceLog.lastPunch, objshift.ShiftEndDateTime))
                If objCategory.EarlyGoingGraceTime >= objAttendanceLog.EarlyBy Then objAttendanceLog.EarlyBy = 0
            End If
        End Function

        ''' <summary>
        ''' Sets the day's punch window. It starts at FirstPunch and by default ends
        ''' PunchBeginDuration minutes before the same shift starts on the next day: a 09:00 shift
        ''' with 60 minutes ends at 08:00 the next day. When the next day's assigned shift has a
        ''' ShiftDetails row, the window instead ends PunchBeginDuration minutes before that shift's
        ''' start, leaving the next day's early punches for that day.
        ''' </summary>
        Private Shared Sub GetDayBeginAndEndTime(ByVal GlobalDataset As DataSet, ByVal LocalDataset As DataSet, ByVal objAttendanceLog As AttendenceLogs, ByRef BeginTime As DateTime, ByRef EndTime As DateTime, ByVal PunchBeginDuration As Integer, ByVal ObjShift As Shift)
            BeginTime = objAttendanceLog.FirstPunch
            EndTime = DateAdd(DateInterval.Minute, CDbl(1440 - PunchBeginDuration), ObjShift.ShiftBeginDateTime)
            Dim ShiftId As Integer
            ' An id without a ShiftDetails row, such as 0, keeps the default end.
            ShiftId = GetEmployeeAssignedShift(GlobalDataset, LocalDataset, CStr(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate)), objAttendanceLog.EmployeeId)
            If ShiftId <> 0 Or ShiftId <> 1 Then
                Dim DataView1 As DataView
                Dim NextDayShiftBeginTime As DateTime
                Dim NextDayDate As DateTime
                DataView1 = New DataView(GlobalDataset.Tables("ShiftDetails"), "ShiftId= " & ShiftId, "", DataViewRowState.CurrentRows)
                If DataView1.Count > 0 Then
                    NextDayDate = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate))
                    NextDayShiftBeginTime = CDate(NextDayDate.ToString("yyyy-MM-dd") + " " + DataView1(0).Item("BeginTime"))
                    EndTime = DateAdd(DateInterval.Minute, CDbl(-1 * PunchBeginDuration), NextDayShiftBeginTime)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Computes overtime under the category's formula, matched by exact text; an unknown
        ''' formula gives 0. Duration loses the early and late minutes the category does not count.
        ''' It then loses the overtime itself when that reaches MinOT; below MinOT, overtime is 0
        ''' and Duration keeps it. A nonzero MaxOT caps OverTime only after that subtraction, so the
        ''' cap gives no minutes back to Duration.
        ''' </summary>
        Private Shared Sub CalculateOT(ByRef objAttendanceLog As AttendenceLogs, ByVal objshift As Shift, ByVal objCategory As Category)
            Dim OTFormula As String
            Dim OTDuration As Integer = 0
            OTFormula = objCategory.OvertimeFormula
            If OTFormula = "OT Not Applicable" Then
                OTDuration = 0
            ElseIf OTFormula = "Out Punch - Shift End Time" Then

                If CBool(objCategory.ConsiderLatePunch) Then
                    OTDuration = objAttendanceLog.DurationAfterShiftEndtime
                Else
                    OTDuration = 0
                End If
            ElseIf OTFormula = "Total Duration - Shift Hours" Then
                OTDuration = objAttendanceLog.Duration - objAttendanceLog.ShiftDuration
                If CBool(objCategory.ConsiderEarlyPunch) = False Then
                    OTDuration = OTDuration - objAttendanceLog.DurationBeforeShiftBegintime
                End If
                If CBool(objCategory.ConsiderLatePunch) = False Then
                    OTDuration = OTDuration - objAttendanceLog.DurationAfterShiftEndtime
                End If
            ElseIf OTFormula = "Early Coming + Late Going" Then
                If CBool(objCategory.ConsiderEarlyPunch) Then
                    OTDuration = objAttendanceLog.DurationBeforeShiftBegintime
                End If
                If CBool(objCategory.ConsiderLatePunch) Then
                    OTDuration = OTDuration + objAttendanceLog.DurationAfterShiftEndtime
                End If
            End If
            If CBool(objCategory.ConsiderEarlyPunch) = False Then
                objAttendanceLog.Duration = objAttendanceLog.Duration - objAttendanceLog.DurationBeforeShiftBegintime
            End If
            If CBool(objCategory.ConsiderLatePunch) = False Then
                objAttendanceLog.Duration = objAttendanceLog.Duration - objAttendanceLog.DurationAfterShiftEndtime
            End If
            If OTDuration < CInt(objCategory.MinOT) Then
                objAttendanceLog.OverTime = 0
            Else
                objAttendanceLog.OverTime = OTDuration
                objAttendanceLog.Duration = objAttendanceLog.Duration - OTDuration
            End If
            If CDbl(objCategory.MaxOT) <> 0 Then
                If objAttendanceLog.OverTime > CDbl(objCategory.MaxOT) Then
                    objAttendanceLog.OverTime = CInt(objCategory.MaxOT)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Derives Present, Absent, Status and StatusCode. Duration sets the base status: "P", "½P"
        ''' below HalfDayMins, or "A" below AbsentDayMins. Each limit applies only when its category
        ''' flag is on, and the absent test comes last, so it wins. A weekly off or holiday prefixes
        ''' the code with "WO" or "H", leave adds its type, and an approved special entry appends
        ''' its type in brackets. Duration 200 with limits of 240 and 120 gives ½P and Present 0.5.
        ''' </summary>
        Private Shared Sub CalculateStatus(ByRef objAttendenceLog As AttendenceLogs, ByVal objCateogry As Category)
            Dim JoinString As String = ""
            objAttendenceLog.StatusCode = ""
            objAttendenceLog.Status = ""
            Dim Status As String = "P"
            If objAttendenceLog.Duration > 0 Then
                objAttendenceLog.Status = "Present "
                objAttendenceLog.Present = 1
                If objCateogry.CalculateHalfDay Then
                    If objAttendenceLog.Duration < CDbl(objCateogry.HalfDayMins) Then
                        Status = "½P"
                        objAttendenceLog.Present = 0.5
                        objAttendenceLog.Status = " ½Present "
                    End If
                End If
                If objCateogry.CalculateAbsentDay Then
                    If objAttendenceLog.Duration < CDbl(objCateogry.AbsentDayMins) Then
                        Status = "A"
                        objAttendenceLog.Status = "Absent "
                        objAttendenceLog.Present = 0
                    End If
                End If
            Else
                Status = "A"
                objAttendenceLog.Present = 0
            End If

            'OD
            Dim tmpODSpecialType As String = ""
            ' IsonSpecialOff is an integer, -1 when set, and any nonzero value reads as True.
            If objAttendenceLog.IsonSpecialOff Then
                tmpODSpecialType = "(" & objAttendenceLog.SpecialOffType & ")"
                objAttendenceLog.Status = objAttendenceLog.Status & " On OD"
            End If
            If objAttendenceLog.WeeklyOff = 1 Then
                JoinString = "WO"
                objAttendenceLog.Status = "WeeklyOff " & objAttendenceLog.Status
            ElseIf objAttendenceLog.Holiday = 1 Then
                JoinString = "H"
                objAttendenceLog.Status = "Holiday " & objAttendenceLog.Status
            End If
            'Leave Entry
            If CBool(objAttendenceLog.IsOnLeave) And objAttendenceLog.LeaveDuration = 1 Then
                JoinString = objAttendenceLog.LeaveType
                objAttendenceLog.Status = objAttendenceLog.Status & " On Leave" & "(" & objAttendenceLog.LeaveType & ")"
                objAttendenceLog.WeeklyOff = 0
                objAttendenceLog.Holiday = 0
            ElseIf objAttendenceLog.LeaveDuration = 0.5 Then
                objAttendenceLog.Status = objAttendenceLog.Status & " On Leave" & "(½" & objAttendenceLog.LeaveType & ")"
                JoinString = JoinString & "½" & objAttendenceLog.LeaveType
            ElseIf objAttendenceLog.LeaveDuration = 0.25 Then
                objAttendenceLog.Status = objAttendenceLog.Status & " On Leave" & "(¼" & objAttendenceLog.LeaveType & ")"
                JoinString = JoinString & "¼" & objAttendenceLog.LeaveType
            ElseIf objAttendenceLog.LeaveDuration = 0.75 Then
                objAttendenceLog.Status = objAttendenceLog.Status & " On Leave" & "(¾" & objAttendenceLog.LeaveType & ")"
                JoinString = JoinString & "¾" & objAttendenceLog.LeaveType
            End If


            ' An absent day with a marker shows only the marker, such as "H" for an unworked
            ' holiday; without one it shows "A". A present day joins marker and status, such as
            ' "WOP".
            If Status = "A" Then
                If JoinString = "" Then
                    objAttendenceLog.StatusCode = Status & tmpODSpecialType
                    objAttendenceLog.Status = "Absent"
                    If tmpODSpecialType <> "" Then
                        objAttendenceLog.Status = objAttendenceLog.Status & " On OD"
                    End If
                Else
                    objAttendenceLog.StatusCode = JoinString & tmpODSpecialType
                End If
            Else
                objAttendenceLog.StatusCode = JoinString & Status & tmpODSpecialType
            End If

            ' Absent is the part of the day left after presence and leave, never below 0: Present
            ' 0.5 with a half-day leave gives 0. On weekly offs and holidays it is left unchanged.
            If Not (objAttendenceLog.WeeklyOff = 1 Or objAttendenceLog.Holiday = 1) Then
                objAttendenceLog.Absent = 1 - objAttendenceLog.Present - objAttendenceLog.LeaveDuration
            End If
            If objAttendenceLog.Absent <= 0 Then
                objAttendenceLog.Absent = 0
            End If
        End Sub

        ''' <summary>
        ''' Splits the shift into up to three periods at its breaks and grades each with
        ''' GetPeriodStatus. Each period ends one second before the next break starts. A 09:00 to
        ''' 18:00 shift with a 13:00 to 14:00 break gives 09:00 to 12:59:59 and 14:00 to 18:00.
        ''' Periods left at 1900 are skipped, so P2Status and P3Status are not set for shifts
        ''' without breaks.
        ''' </summary>
        Private Shared Sub CalcultatePeriodStatus(ByRef objAttendenceLogs As AttendenceLogs, ByVal objShift As Shift, ByVal objCategory As Category)
            Dim Period1StartTime As DateTime
            Dim Period1EndTime, Period2StartTime, Period2EndTime As DateTime
            Dim Period3StartTime, period3EndTime As DateTime
            Period1StartTime = CDate("1900-01-01")
            Period1EndTime = CDate("1900-01-01")
            Period2StartTime = CDate("1900-01-01")
            Period2EndTime = CDate("1900-01-01")
            Period3StartTime = CDate("1900-01-01")
            period3EndTime = CDate("1900-01-01")
            Period1StartTime = objShift.ShiftBeginDateTime
            Period1EndTime = objShift.ShiftEndDateTime
            If objShift.Break1 Then
                Period1EndTime = DateAdd(DateInterval.Second, -1, objShift.Break1BeginDateTime)
                Period2StartTime = objShift.Break1EndDateTime
                Period2EndTime = objShift.ShiftEndDateTime
                If objShift.Break2 Then
                    Period2EndTime = DateAdd(DateInterval.Second, -1, objShift.Break2BeginDateTime)
                    Period3StartTime = objShift.Break2EndDateTime
                    period3EndTime = objShift.ShiftEndDateTime
                End If
            End If
            If Period1StartTime <> CDate("1900-01-01") And Period1EndTime <> CDate("1900-01-01") Then
                objAttendenceLogs.P1Status = GetPeriodStatus(objAttendenceLogs, Period1StartTime, Period1EndTime, objCategory)
            End If
            If Period2StartTime <> CDate("1900-01-01") And Period2EndTime <> CDate("1900-01-01") Then
                objAttendenceLogs.P2Status = GetPeriodStatus(objAttendenceLogs, Period2StartTime, Period2EndTime, objCategory)
            End If
            If Period3StartTime <> CDate("1900-01-01") And period3EndTime <> CDate("1900-01-01") Then
                objAttendenceLogs.P3Status = GetPeriodStatus(objAttendenceLogs, Period3StartTime, period3EndTime, objCategory)
            End If
        End Sub

        ''' <summary>
        ''' Returns "A", "P" or "Lt" for one period. The in punch is the last punch at or before the
        ''' period start if that punch is an in; otherwise it is the first in inside the period. Any
        ''' in gives "P", which becomes "Lt" when the in is more than GraceTime minutes after the
        ''' start. For a period from 09:00 with a grace of 10: in at 08:55 or 09:08 gives P, 09:20
        ''' gives Lt, and no in gives A.
        ''' </summary>
        Private Shared Function GetPeriodStatus(ByVal objAttendenceLogs As AttendenceLogs, ByVal PeriodStartTime As DateTime, ByVal PeriodEndTime As DateTime, ByVal objCategory As Category) As String
            Dim tmpStatus As String
            tmpStatus = "A"
            Dim punchInTime As Integer = 0
            Dim logrecords As ArrayList
            Dim punchIn, PunchOut As DateTime
            logrecords = objAttendenceLogs.LogRecords
            Dim I As Integer = 0
            punchIn = CDate("1900-01-01")
            PunchOut = PeriodEndTime
            While I < logrecords.Count
                ' Each punch at or before the start overwrites punchIn, so an out after an earlier
                ' in resets it.
                If logrecords(I).LogDate <= PeriodStartTime Then
                    If logrecords(I).Direction = "in" Then
                        punchIn = logrecords(I).LogDate
                    Else
                        punchIn = CDate("1900-01-01")
                    End If
                End If
                I = I + 1
            End While
            If punchIn = CDate("1900-01-01") Then
                I = 0
                While I < logrecords.Count
                    If logrecords(I).LogDate > PeriodStartTime And logrecords(I).LogDate <= PeriodEndTime And logrecords(I).Direction = "in" Then
                        punchIn = logrecords(I).LogDate
                        Exit While
                    End If
                    I = I + 1
                End While
            End If
            I = 0
            While I < logrecords.Count
                If logrecords(I).LogDate > PeriodStartTime And logrecords(I).LogDate <= PeriodEndTime And logrecords(I).Direction = "out" Then
                    PunchOut = logrecords(I).LogDate
                End If
                I = I + 1
            End While
            If punchIn <> CDate("1900-01-01") Then
                tmpStatus = "P"
                If (punchIn > PeriodStartTime) And (Math.Abs(DateDiff(DateInterval.Minute, punchIn, PeriodStartTime)) > objCategory.GraceTime) Then
                    tmpStatus = "Lt"
                End If
            End If
            Return tmpStatus
        End Function

        ''' <summary>
        ''' Writes the day to the database and mirrors key columns into EmployeeDataSet. A negative
        ''' Duration is stored as 0, and a manual OverTimeE replaces OverTime. In random-check mode
        ''' it only stores each accepted punch's direction in DeviceLogs. Otherwise it applies the
        ''' absence rules, then inserts, updates or deletes the AttendanceLogs row. The backward
        ''' absence passes and the in-memory mirror run in both modes.
        ''' </summary>
        Private Shared Sub SaveAttendanceLog(ByVal objAttendenceLogs As AttendenceLogs, ByRef EmployeeDataSet As DataSet, ByVal RandomCheckPurpose As Boolean)
            DatabaseConnection.setupDB()
            Dim drv As DataRowView
            Dim dv As DataView
            Dim Dbcmd As New OleDb.OleDbCommand
            Dim i4 As Integer
            If objAttendenceLogs.Duration < 0 Then
                objAttendenceLogs.Duration = 0
            End If
            If objAttendenceLogs.OverTimeE <> -1 Then
                objAttendenceLogs.OverTime = objAttendenceLogs.OverTimeE
            End If
            'Update DeviceLogs
            If RandomCheckPurpose Then
                i4 = 0
                If objAttendenceLogs.LogRecords IsNot Nothing AndAlso objAttendenceLogs.LogRecords.Count > 0 Then
                    Dim tmpEmployeeCode As String
                    tmpEmployeeCode = objAttendenceLogs.EmployeeCode
                    While i4 < objAttendenceLogs.LogRecords.Count
                        Dbcmd.CommandText = "update DeviceLogs set AttDirection ='" & objAttendenceLogs.LogRecords(i4).direction & "' where UserId= '" + Replace(tmpEmployeeCode, "'", "''") + "' and LogDate= #" & CDate(objAttendenceLogs.LogRecords(i4).LogDate).ToString("yyyy-MM-dd HH:mm:ss") & "#"
                        DatabaseConnection.MyExecuteNonQuery(Dbcmd)
                        i4 = i4 + 1
                    End While
                End If
            Else
                Dim tmpAbsent As Boolean
                ' An unworked weekly off or holiday right after an absent day becomes an absence,
                ' unless the day has leave. The test mixes Booleans converted with CInt (-1) and
                ' the 0/1 flags using bitwise And, and the result is nonzero only when every part
                ' holds.
                If objAttendenceLogs.MarkWOandHAsAbsent Then
                    tmpAbsent = (CInt(objAttendenceLogs.PrevdayIsAbsent) And (objAttendenceLogs.Holiday Or objAttendenceLogs.WeeklyOff) And CInt(objAttendenceLogs.Present = 0) And Not CInt(objAttendenceLogs.IsOnLeave))
                    If tmpAbsent Then
                        objAttendenceLogs.Absent = 1
                        objAttendenceLogs.Status = "Absent"
                        objAttendenceLogs.StatusCode = "A"
                        objAttendenceLogs.Holiday = 0
                        objAttendenceLogs.WeeklyOff = 0
                    End If
                End If
                ' Applies when the late counter has reached ContiousLateDays on a fully present
                ' working day without leave. The day then loses half or all of its presence, per
                ' AbsentDayType, and the counter drops by ContiousLateDays. With a setting of 3,
                ' once three processed days have found their previous day late, the next fully
                ' present working day is penalised and the counter returns to 0.
                If objAttendenceLogs.MarkAsAbsentForContiousdays And objAttendenceLogs.Holiday = 0 And objAttendenceLogs.WeeklyOff = 0 And Not CBool(objAttendenceLogs.IsOnLeave) And ContinousLateCount >= objAttendenceLogs.ContiousLateDays And objAttendenceLogs.Present = 1 Then
                    If objAttendenceLogs.AbsentDayType = "Half Day" Then
                        objAttendenceLogs.Absent = objAttendenceLogs.Absent + 0.5
                        objAttendenceLogs.Present = objAttendenceLogs.Present - 0.5
                        objAttendenceLogs.Status = "½Present"
                        objAttendenceLogs.StatusCode = "½P"
                    ElseIf objAttendenceLogs.AbsentDayType = "Full Day" Then
                        objAttendenceLogs.Absent = 1
                        objAttendenceLogs.Present = 0
                        objAttendenceLogs.StatusCode = "A"
                        objAttendenceLogs.Status = "Absent"
                    End If
                    If objAttendenceLogs.IsonSpecialOff Then
                        objAttendenceLogs.Status = objAttendenceLogs.Status + "(On OD)"
                        objAttendenceLogs.StatusCode = objAttendenceLogs.StatusCode + "(OD)"
                    End If
                    objAttendenceLogs.Status = objAttendenceLogs.Status + "(Due to Continous Late)"
                    ContinousLateCount = ContinousLateCount - objAttendenceLogs.ContiousLateDays
                End If
                If objAttendenceLogs.IsOnLeave Then
                    objAttendenceLogs.EarlyBy = 0
                    objAttendenceLogs.LateBy = 0
                End If
                ' When the loaded data gave no id, the database is asked for an existing row for
                ' this employee and date. A row outside the loaded range is then updated rather
                ' than duplicated.
                If objAttendenceLogs.AttendanceLogId = 0 Then
                    Dim objerror As ErrorObj
                    objerror = New ErrorObj
                    objAttendenceLogs.AttendanceLogId = AttendenceManagement.GetAttLogIdByEmployeeIdAndAttDate(objAttendenceLogs.EmployeeId, objAttendenceLogs.AttendanceDate, objerror)
                End If
                ' Rows are written only between the joining and leaving dates; an existing row for
                ' a day outside them is deleted.
                If CBool(objAttendenceLogs.AttendanceLogId = 0) Then
                    If (objAttendenceLogs.AttendanceDate >= (objAttendenceLogs.DOJ) And (objAttendenceLogs.AttendanceDate <= objAttendenceLogs.DOR)) Then
                        Dbcmd.CommandText = "Insert into AttendanceLogs(AttendanceDate,EmployeeId,InTime,InDeviceId,OutTime,OutDeviceId,Duration,LateBy,EarlyBy,IsOnLeave,LeaveTypeId, LeaveType,LeaveDuration,LeaveRemarks,PunchRecords,ShiftId,Status,StatusCode,P1Status,P2Status,P3Status,IsonSpecialOff,SpecialOffType,SpecialOffRemark,SpecialOffDuration,OverTime,OverTimeE,Holiday,WeeklyOff,Absent,Present,MissedOutPunch) values( '" + objAttendenceLogs.AttendanceDate.ToString("yyyy-MM-dd") & "'," & objAttendenceLogs.EmployeeId & ",'" & objAttendenceLogs.InTime.ToString("yyyy-MM-dd HH:mm:ss") + "','" & Replace(objAttendenceLogs.InDeviceId, "'", "''") & "','" & objAttendenceLogs.OutTime.ToString("yyyy-MM-dd HH:mm:ss") + "','" & Replace(objAttendenceLogs.OutDeviceId, "'", "''") & "'," & objAttendenceLogs.Duration & "," & objAttendenceLogs.LateBy & "," & objAttendenceLogs.EarlyBy & "," & CInt(objAttendenceLogs.IsOnLeave) & "," & objAttendenceLogs.LeaveTypeId & ",'" & Replace(objAttendenceLogs.LeaveType, "'", "''") & "'," & objAttendenceLogs.LeaveDuration & ",'" & Replace(objAttendenceLogs.LeaveRemarks, "'", "''") & "','" & Replace(objAttendenceLogs.PunchRecords, "'", "''") & "'," & objAttendenceLogs.ShiftId & ",'" & Replace(objAttendenceLogs.Status, "'", "''") & "','" & Replace(objAttendenceLogs.StatusCode, "'", "''") & "','" & objAttendenceLogs.P1Status & "','" & objAttendenceLogs.P2Status & "','" & objAttendenceLogs.P3Status & "'," & CInt(objAttendenceLogs.IsonSpecialOff) & ",'" & Replace(objAttendenceLogs.SpecialOffType, "'", "''") & "','" & Replace(objAttendenceLogs.SpecialOffRemark, "'", "''") & "'," & objAttendenceLogs.SpecialOffDuration & "," & objAttendenceLogs.OverTime & "," & objAttendenceLogs.OverTimeE & "," & objAttendenceLogs.Holiday & "," & objAttendenceLogs.WeeklyOff & "," & objAttendenceLogs.Absent & "," & objAttendenceLogs.Present & "," & CInt(objAttendenceLogs.IsMissedOutPunch) & ")"
                        DatabaseConnection.MyExecuteNonQuery(Dbcmd)
                    End If
                Else
                    If (objAttendenceLogs.AttendanceDate >= (objAttendenceLogs.DOJ) And (objAttendenceLogs.AttendanceDate <= objAttendenceLogs.DOR)) Then
                        Dbcmd.CommandText = "Update AttendanceLogs set AttendanceDate='" & objAttendenceLogs.AttendanceDate.ToString("yyyy-MM-dd") & "',EmployeeId=" & objAttendenceLogs.EmployeeId & ",InTime='" & objAttendenceLogs.InTime.ToString("yyyy-MM-dd HH:mm:ss") + "',InDeviceId= '" & Replace(objAttendenceLogs.InDeviceId, "'", "''") & "',OutTime='" & objAttendenceLogs.OutTime.ToString("yyyy-MM-dd HH:mm:ss") + "',OutDeviceId='" & Replace(objAttendenceLogs.OutDeviceId, "'", "''") & "',Duration= " & objAttendenceLogs.Duration & ",LateBy=" & objAttendenceLogs.LateBy & ",EarlyBy=" & objAttendenceLogs.EarlyBy & ",IsOnLeave=" & CInt(objAttendenceLogs.IsOnLeave) & ", LeaveTypeId=" & objAttendenceLogs.LeaveTypeId & ",LeaveType='" & Replace(objAttendenceLogs.LeaveType, "'", "''") & "',LeaveDuration=" & objAttendenceLogs.LeaveDuration & ",LeaveRemarks='" & Replace(objAttendenceLogs.LeaveRemarks, "'", "''") & "',PunchRecords='" & Replace(objAttendenceLogs.PunchRecords, "'", "''") & "',ShiftId=" & objAttendenceLogs.ShiftId & ",Status='" & Replace(objAttendenceLogs.Status, "'", "''") & "',StatusCode='" & Replace(objAttendenceLogs.StatusCode, "'", "''") & "',P1Status='" & objAttendenceLogs.P1Status & "',P2Status='" & objAttendenceLogs.P2Status & "',P3Status='" & objAttendenceLogs.P3Status & "',IsonSpecialOff=" & CInt(objAttendenceLogs.IsonSpecialOff) & ",SpecialOffType='" & Replace(objAttendenceLogs.SpecialOffType, "'", "''") & "',SpecialOffRemark='" & Replace(objAttendenceLogs.SpecialOffRemark, "'", "''") & "',SpecialOffDuration=" & objAttendenceLogs.SpecialOffDuration & ",OverTime=" & objAttendenceLogs.OverTime & ",OverTimeE= " & objAttendenceLogs.OverTimeE & ",Holiday=" & objAttendenceLogs.Holiday & ",WeeklyOff=" & objAttendenceLogs.WeeklyOff & ",Absent=" & objAttendenceLogs.Absent & ",Present=" & objAttendenceLogs.Present & ",MissedOutPunch=" & CInt(objAttendenceLogs.IsMissedOutPunch) & "  where AttendanceLogId=" & objAttendenceLogs.AttendanceLogId
                        DatabaseConnection.MyExecuteNonQuery(Dbcmd)
                    Else
                        Dbcmd.CommandText = "Delete From AttendanceLogs  where AttendanceLogId=" & objAttendenceLogs.AttendanceLogId
                        DatabaseConnection.MyExecuteNonQuery(Dbcmd)
                    End If
                End If
            End If
            ' Applies when today has any absence on a working day without leave and yesterday was
            ' an unworked off day. It walks back one day at a time, marking each consecutive
            ' unworked weekly off or holiday as absent in the database. It stops at the first
            ' other day or at a missing row. An unworked Saturday and Sunday before an absent
            ' Monday both become A. The reader is closed before each update runs.
            If objAttendenceLogs.IsPreDayMarkAsAbsent And objAttendenceLogs.Absent > 0 And Not CBool(objAttendenceLogs.IsOnLeave) And objAttendenceLogs.WeeklyOff = 0 And objAttendenceLogs.Holiday = 0 Then
                Dim CheckDateValid As Boolean = True
                Dim PrevDay As DateTime = DateAdd(DateInterval.Day, -1, objAttendenceLogs.AttendanceDate)
                While CheckDateValid
                    Dbcmd.CommandText = "select AttendanceLogId,Weeklyoff,Present,Holiday From AttendanceLogs where AttendanceDate=#" & PrevDay.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objAttendenceLogs.EmployeeId
                    Dim dread As OleDb.OleDbDataReader
                    dread = DatabaseConnection.MyExecuteReader(Dbcmd)
                    If dread.Read Then
                        If (CInt(dread.Item("Weeklyoff")) = 1 Or CInt(dread.Item("Holiday")) = 1) And CDbl(dread.Item("Present")) = 0 Then
                            Dbcmd.CommandText = "Update AttendanceLogs set  Status='Absent' , StatusCode='A' , Absent=1 , Weeklyoff=0, Holiday=0 where AttendanceLogId=" + CStr(CInt(dread.Item("AttendanceLogId")))
                            dread.Close()
                            DatabaseConnection.MyExecuteNonQuery(Dbcmd)
                            PrevDay = DateAdd(DateInterval.Day, -1, PrevDay)
                        Else
                            CheckDateValid = False
                        End If
                    Else
                        CheckDateValid = False
                    End If
                    dread.Close()
                End While
            End If
            ' Used when the previous-day rule did not flag today and the weekly-off-after-absence
            ' rule is off. For a fully absent working day without leave, it collects the unworked
            ' weekly offs and holidays just before it. It marks them absent only if the day before
            ' them was also an unworked working day without leave. An absent Friday, unworked
            ' weekend and absent Monday turn the weekend into A; a present Friday leaves it alone.
            If objAttendenceLogs.IsMarkAsAbsentIfBothPreAndSuffixDayAbsent And Not objAttendenceLogs.IsPreDayMarkAsAbsent And Not objAttendenceLogs.MarkWOandHAsAbsent Then
                If objAttendenceLogs.Absent = 1 And Not CBool(objAttendenceLogs.IsOnLeave) And objAttendenceLogs.WeeklyOff = 0 And objAttendenceLogs.Holiday = 0 Then
                    Dim CheckDateValid As Boolean = True
                    Dim PrevDay As DateTime = DateAdd(DateInterval.Day, -1, objAttendenceLogs.AttendanceDate)
                    Dim AttendancelogId As String = ""
                    Dim DetectedAbsent As Boolean = False
                    While CheckDateValid
                        Dbcmd.CommandText = "select AttendanceLogId,Weeklyoff,Present,Holiday,IsOnLeave From AttendanceLogs where AttendanceDate=#" & PrevDay.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objAttendenceLogs.EmployeeId
                        Dim dread As OleDb.OleDbDataReader
                        dread = DatabaseConnection.MyExecuteReader(Dbcmd)
                        If dread.Read Then
                            If CInt(dread.Item("Weeklyoff")) = 1 Or CInt(dread.Item("Holiday")) = 1 Then
                                If CDbl(dread.Item("Present")) = 0 Then
                                    AttendancelogId = AttendancelogId & CStr(CInt(dread.Item("AttendanceLogId"))) & ","
                                    PrevDay = DateAdd(DateInterval.Day, -1, PrevDay)
                                Else
                                    CheckDateValid = False

                                End If
                            Else
                                CheckDateValid = False
                                If CDbl(dread.Item("Present")) = 0 And Not CBool(dread.Item("IsOnLeave")) Then
                                    DetectedAbsent = True
                                End If
                            End If
                        Else
                            CheckDateValid = False
                        End If
                        dread.Close()
                    End While
                    If Not AttendancelogId = "" And DetectedAbsent Then
                        ' Drops the trailing comma from the collected ids before they go into the
                        ' IN list.
                        AttendancelogId = AttendancelogId.Substring(0, AttendancelogId.Length - 1)
                        Dbcmd.CommandText = "Update AttendanceLogs set  Status='Absent' , StatusCode='A' , Absent=1 , Weeklyoff=0, Holiday=0 where AttendanceLogId in ( " + AttendancelogId + " )"
                        DatabaseConnection.MyExecuteNonQuery(Dbcmd)
                    End If
                End If
            End If
            ' Mirrors the saved values into EmployeeDataSet, adding a row when the date is new.
            ' The next day then reads this day as its previous day, and CheckAttendanceLogExists
            ' sees it. The mirror is updated even when the database write was skipped or was a
            ' delete.
            dv = New DataView(EmployeeDataSet.Tables("AttendanceLogs"), " AttendanceDate =#" + objAttendenceLogs.AttendanceDate.ToString("yyyy-MM-dd") + "#", "", DataViewRowState.CurrentRows)
            If dv.Count = 0 Then
                drv = dv.AddNew
            Else
                drv = dv(0)
            End If
            drv.BeginEdit()
            drv.Item("OutTime") = objAttendenceLogs.OutTime
            drv.Item("ShiftId") = objAttendenceLogs.ShiftId
            drv.Item("AttendanceDate") = objAttendenceLogs.AttendanceDate
            drv.Item("EmployeeId") = objAttendenceLogs.EmployeeId
            drv.Item("Absent") = objAttendenceLogs.Absent
            drv.Item("LateBy") = objAttendenceLogs.LateBy
            drv.Item("Holiday") = objAttendenceLogs.Holiday
            drv.Item("WeeklyOff") = objAttendenceLogs.WeeklyOff
            drv.Item("Present") = objAttendenceLogs.Present
            drv.EndEdit()
        End Sub

        ''' <summary>
        ''' Appends a date-overlap test on the FromDate and ToDate columns. FilterExpression must
        ''' already hold a condition, because the added text starts with " and". A row matches when
        ''' it starts inside the range, ends inside it, or covers it. For a range from day 10 to day
        ''' 20, a row from 12 to 25 matches the first part, 5 to 12 the second and 5 to 25 the
        ''' third; 1 to 5 matches none.
        ''' </summary>
        Public Shared Function DatewiseFilterExpressionwithFromDateAndTodate(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String) As String
            FilterExpression = FilterExpression + " and ((FromDate >= #" & FromDate & "# and "
            FilterExpression = FilterExpression + " FromDate <= #" & ToDate & "#) or "
            FilterExpression = FilterExpression + " (ToDate >= #" & FromDate & "# and "
            FilterExpression = FilterExpression + " ToDate <= #" & ToDate & "# ) or "
            FilterExpression = FilterExpression + " (FromDate <= #" & FromDate & "# and "
            FilterExpression = FilterExpression + " ToDate >= #" & ToDate & "# ))"
            Return FilterExpression
        End Function


        ''' <summary>
        ''' Appends a LogDate range from the start of FromDate to 23:59:59 of ToDate. Only the date
        ''' parts of the arguments are used, and the text joins FilterExpression with " and", as in
        ''' the other helpers.
        ''' </summary>
        Public Shared Function DatewiseFilterExpressionwithLogdate(ByVal FilterExpression As String, ByVal FromDate As DateTime, ByVal ToDate As DateTime) As String
            FilterExpression = FilterExpression + " and LogDate >= #" & FromDate.ToString("yyyy-MM-dd") & " 00:00# and "
            FilterExpression = FilterExpression + " LogDate <= #" & ToDate.ToString("yyyy-MM-dd") & " 23:59:59# "
            Return FilterExpression
        End Function

        ''' <summary>
        ''' Same as the LogDate helper, applied to AttendanceDate.
        ''' </summary>
        Public Shared Function DatewiseFilterExpressionwithAttdate(ByVal FilterExpression As String, ByVal FromDate As DateTime, ByVal ToDate As DateTime) As String
            FilterExpression = FilterExpression + " and AttendanceDate >= #" & FromDate.ToString("yyyy-MM-dd") & " 00:00# and "
            FilterExpression = FilterExpression + " AttendanceDate <= #" & ToDate.ToString("yyyy-MM-dd") & " 23:59:59# "
            Return FilterExpression
        End Function

        ''' <summary>
        ''' Removes repeated device logs for one user at one time within the filter. Each pass
        ''' deletes the lowest DeviceLogId of every repeated UserId and LogDate pair, and passes
        ''' repeat until one deletes nothing. Three copies therefore take two deleting passes and
        ''' keep the highest id. An error goes to objError.Message for the caller to check, and
        ''' UnloadDB runs in Finally either way.
        ''' </summary>
        Public Shared Sub DeleteDuplicateDeviceLogs(ByVal FilterExpression As String, ByVal objError As ErrorObj)
            Dim MoreRecords As Boolean
            Dim dr As OleDb.OleDbDataReader
            Dim cmd As OleDb.OleDbCommand
            Try
                DatabaseConnection.setupDB()
                MoreRecords = True
                While MoreRecords
                    cmd = New OleDb.OleDbCommand("delete FROM DeviceLogs WHERE DeviceLogId   in " & _
                                "(SELECT     Min(b.DeviceLogId) " & _
                                "FROM   (SELECT     UserId, LogDate " & _
                                "FROM(SELECT     COUNT(1) AS S, UserId, LogDate " & _
                                "FROM          DeviceLogs where " + FilterExpression + "  " & _
                                "GROUP BY UserId, LogDate  ) a " & _
                                "WHERE      S <> 1) a LEFT OUTER JOIN " & _
                                "DeviceLogs b ON a.UserId = b.UserId AND " & _
                                "a.LogDate = b.LogDate " & _
                                "GROUP BY b.UserId,b.LogDate)")
                    dr = DatabaseConnection.MyExecuteReader(cmd)
                    ' A DELETE run through a reader reports its deleted row count in
                    ' RecordsAffected; 0 means no repeats remain.
                    If dr.RecordsAffected = 0 Then
                        MoreRecords = False
                    End If
                    dr.Close()
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' The same repeated-delete loop for attendance rows sharing an EmployeeId and
        ''' AttendanceDate, keeping the highest AttendanceLogId of each pair.
        ''' </summary>
        Public Shared Sub DeleteDuplicateAttendanceLogs(ByVal FilterExpression As String, ByVal objError As ErrorObj)
            Dim MoreRecords As Boolean
            Dim dr As OleDb.OleDbDataReader
            Dim cmd As OleDb.OleDbCommand
            Try
                DatabaseConnection.setupDB()
                MoreRecords = True
                While MoreRecords
                    cmd = New OleDb.OleDbCommand("delete  FROM AttendanceLogs WHERE AttendanceLogId   in " & _
                    "(SELECT     Min(b.AttendanceLogId) " & _
                    "FROM   (SELECT     EmployeeId, AttendanceDate " & _
                    "FROM(SELECT     COUNT(1) AS S, EmployeeId, AttendanceDate " & _
                    "FROM          AttendanceLogs  where " + FilterExpression + " " & _
                    "GROUP BY EmployeeId, AttendanceDate  ) a " & _
                    "WHERE      S <> 1) a LEFT OUTER JOIN " & _
                    "AttendanceLogs b ON a.EmployeeId = b.EmployeeId AND " & _
                    "a.AttendanceDate = b.AttendanceDate " & _
                    "GROUP BY b.EmployeeId,b.AttendanceDate)")
                    dr = DatabaseConnection.MyExecuteReader(cmd)
                    If dr.RecordsAffected = 0 Then
                        MoreRecords = False
                    End If
                    dr.Close()
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB(False)
            End Try
        End Sub
#End Region

    End Class
End Namespace
