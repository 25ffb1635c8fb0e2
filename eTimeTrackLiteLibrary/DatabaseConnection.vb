' Reads database settings from Settings.txt beside the application, turns them into an OLE DB
' connection string for Access, SQL Server, Oracle or PostgreSQL, and keeps one shared connection
' that the query helpers at the end run their commands on. GetDBSettings reads back the line
' layouts that SaveDBSettings, SaveSqlDBSettings, SaveOracleDBSettings and
' SavePostgreSQLDBSettings write, with passwords passed through Encryption64 under one fixed key
' in both directions. setupDB opens the shared connection from those settings, and setupDB1 builds
' a separate unopened connection for its caller; both then fill the shared view SQL strings
' through setupviews. MyExecuteNonQuery, MyExecuteReader, MyFill and MyTableFill rewrite
' Access-style SQL for the active provider, bind the command to the shared connection and run it
' under one shared lock. The Test functions try a connection from caller-supplied values and
' return an empty string on success or the exception message on failure.
Imports System.IO
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.OleDb
Imports System.Data.Odbc

''' <summary>
''' Every member is Shared, so the class holds process-wide connection state; Protected members such
''' as GetDBSettings and setupDB1 are reachable from derived classes.
''' </summary>
Public Class DatabaseConnection

    ''' <summary>
    ''' Only setupDB1 locks on this object; the query helpers synchronize on the separate lock
    ''' field, so holding one does not block the other.
    ''' </summary>
    Public Shared objLock As New Object
    ''' <summary>
    ''' The single shared connection. setupDB opens it, the My* helpers bind each command to it, and
    ''' RefineQuery reads its Provider to pick rewrites. TestDB, TestSqlDB, TestOracleDB and
    ''' TestPostgreSQLDB each replace this field with their own test connection, so after one of
    ''' them runs the field no longer holds the connection setupDB opened.
    ''' </summary>
    Public Shared objOLEConnection As New OleDbConnection
    ''' <summary>
    ''' Shared command that UnloadDB disposes and KillOracleSessions uses, reassigning it to a new
    ''' command for each session it kills.
    ''' </summary>
    Public Shared objOleDBCommand As New OleDbCommand

    ''' <summary>
    ''' setupDB and setupDB1 set this to a fixed code string for the chosen provider; setupDB1 has
    ''' no Access case, so an Access setting leaves it unchanged there.
    ''' </summary>
    Public Shared DBTypeCode As String
    Public Shared LicenseKey As String

#Region "DB Setup Code"

    ''' <summary>
    ''' Opens the shared connection from Settings.txt unless it is already open, and in both cases
    ''' then refreshes the view SQL strings. Once the connection is open, repeated calls only reset
    ''' the views; a connection that is not open is given a freshly read connection string each
    ''' time.
    ''' </summary>
    Public Shared Sub setupDB()
        ' True means an already-open connection can be reused; any exception while reading State
        ' is ignored and leaves this False, so a new connection string is built.
        Dim NewConnected As Boolean = False
        Try
            If objOLEConnection.State = ConnectionState.Open Then
                NewConnected = True
            End If
        Catch ex As Exception

        End Try
        ' Only a connection that is not open gets its settings reread; an open one keeps its
        ' original connection string even if Settings.txt has changed since.
        If NewConnected = False Then
            Dim Provider As String
            Dim Server As String
            Dim Database As String
            Dim Authentication As String
            Dim IsPasswordProtected As Boolean
            Dim User As String
            Dim Password As String
            Dim Port As String
            Dim Service As String
            ' GetDBSettings fills only the outputs its provider's file layout has; the rest stay
            ' Nothing. For an Access setting, Server, User, Port and Service stay Nothing, and
            ' Password is set only when the file marks the database as password protected.
            GetDBSettings(Provider, Server, Database, Authentication, IsPasswordProtected, User, Password, Port, Service)
            Dim strConnString As String
            ' The provider name from the first line of Settings.txt picks the branch by exact
            ' text; a name matching no case leaves strConnString Nothing, and the Open below then
            ' has no connection string to use.
            Select Case Provider
                Case "MS Access"
                    ' Each branch records its own fixed code in DBTypeCode and replaces the
                    ' friendly provider name with the OLE DB provider string that goes into the
                    ' connection string.
                    DBTypeCode = "319"
                    Provider = "Microsoft.Jet.OLEDB.4.0"
                    ' An empty database line falls back to eTimeTrackLite1.mdb in the
                    ' application's directory.
                    If Database = "" Then
                        Database = My.Application.Info.DirectoryPath + "\eTimeTrackLite1.mdb"
                    End If
                    ' The Jet database password is appended only when the settings file flags the
                    ' database as protected; otherwise the string names just the provider and the
                    ' file.
                    If IsPasswordProtected = True Then
                        strConnString = "Provider=" & Provider & ";Data Source=" & Database & ";Jet OLEDB:Database password=" & Password
                    Else
                        strConnString = "Provider=" & Provider & ";Data Source=" & Database
                    End If
                Case "MS SQL Server"
                    DBTypeCode = "789"
                    Provider = "sqloledb"

                    ' Any Authentication text other than exactly "Windows Authentication" takes
                    ' the SQL login branch with uid and password, including an empty or misspelled
                    ' value.
                    If Authentication <> "Windows Authentication" Then
                        strConnString = "Provider=" & Provider & ";Server=" & Server & ";database=" & Database & ";uid=" & User & ";password=" & Password
                    Else
                        ' Windows authentication sends no user or password; integrated security
                        ' uses the identity of the running process.
                        strConnString = "Provider=" & Provider & ";Server=" & Server & ";database=" & Database & ";Integrated Security  = true;Integrated Security  = sspi "
                    End If

                    ' Pool settings are added for SQL Server in both authentication modes; neither
                    ' string above ends in a semicolon, so the leading ";" here separates them.
                    strConnString = strConnString & ";Min Pool Size=20; Max Pool Size=1000;Incr Pool Size=10; Decr Pool Size=5;"
                Case "Oracle"
                    DBTypeCode = "123"
                    Provider = "OraOLEDB.Oracle"

                    ' The Data Source is an inline connect descriptor built from Server, Port and
                    ' Service. For example Server db1, Port 1521 and Service orcl give
                    ' (DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=db1)(PORT=1521)))(CONNECT_DATA=(SERVICE_NAME=orcl))).
                    Dim strHost As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & Server & ")(PORT=" & Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & Service & ")))"

                    ' The values follow "= " with a space. setupDB1 and TestOracleDB build the
                    ' same layout, so a string that tests fine matches the one used here.
                    strConnString = "Provider=" & Provider & ";User ID= " & User & ";password= " & Password & ";Data Source= " & strHost
                Case "PostgreSQL"
                    DBTypeCode = "456"
                    Provider = "PGNP.1"
                    ' The port has no keyword of its own but sits inside Extended Properties in
                    ' double quotes: Port 5432 yields Extended Properties="PORT=5432" at the end
                    ' of the string.
                    strConnString = "Provider=PGNP.1" + ";Data Source=" & Server + ";Initial Catalog=" & Database + ";User ID=" & User + ";Password=" & Password + ";Extended Properties=" + """" + "PORT=" & Port & """"
            End Select
            ' ConnectionString can be assigned only while the connection is closed, so this check
            ' guards the assignment as well as the Open.
            If objOLEConnection.State = ConnectionState.Closed Then
                objOLEConnection.ConnectionString = strConnString
                objOLEConnection.Open()
            End If

        End If
        ' Runs even when an open connection was reused, so the view strings are set whenever
        ' setupDB returns normally.
        setupviews()

    End Sub

    ''' <summary>
    ''' Builds a new, unopened connection from Settings.txt and stores it in the caller's variable
    ''' through ByRef, leaving the shared connection untouched; opening and disposing it is up to
    ''' the caller.
    ''' </summary>
    Protected Shared Sub setupDB1(ByRef objOleDbConnection As OleDbConnection)
        ' Holding objLock keeps concurrent setupDB1 calls from reading the settings file and
        ' writing DBTypeCode and the view strings at the same time.
        SyncLock objLock
            Dim Provider As String
            Dim Server As String
            Dim Database As String
            Dim Authentication As String
            Dim IsPasswordProtected As Boolean
            Dim User As String
            Dim Password As String
            Dim Port As String
            Dim Service As String
            GetDBSettings(Provider, Server, Database, Authentication, IsPasswordProtected, User, Password, Port, Service)
            Dim strConnString As String
            ' Same SQL Server, Oracle and PostgreSQL strings as setupDB, but with no Access branch
            ' and no default, so an Access setting leaves strConnString Nothing.
            Select Case Provider
                Case "MS SQL Server"
                    DBTypeCode = "789"
                    Provider = "sqloledb"

                    If Authentication <> "Windows Authentication" Then
                        strConnString = "Provider=" & Provider & ";Server=" & Server & ";database=" & Database & ";uid=" & User & ";password=" & Password
                    Else
                        strConnString = "Provider=" & Provider & ";Server=" & Server & ";database=" & Database & ";Integrated Security  = true;Integrated Security  = sspi "
                    End If

                    strConnString = strConnString & ";Min Pool Size=20; Max Pool Size=1000;Incr Pool Size=10; Decr Pool Size=5;"
                Case "Oracle"
                    DBTypeCode = "123"
                    Provider = "OraOLEDB.Oracle"

                    Dim strHost As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & Server & ")(PORT=" & Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & Service & ")))"

                    strConnString = "Provider=" & Provider & ";User ID= " & User & ";password= " & Password & ";Data Source= " & strHost

                Case "PostgreSQL"
                    DBTypeCode = "456"
                    Provider = "PGNP.1"
                    strConnString = "Provider=PGNP.1" + ";Data Source=" & Server + ";Initial Catalog=" & Database + ";User ID=" & User + ";Password=" & Password + ";Extended Properties=" + """" + "PORT=" & Port & """"
            End Select
            ' The connection is created but not opened; with an Access setting it is constructed
            ' from Nothing and so carries no connection string.
            objOleDbConnection = New OleDbConnection(strConnString)
            ' Runs inside the lock, so concurrent setupDB1 calls do not rewrite the shared view
            ' strings at the same time.
            setupviews()
        End SyncLock
    End Sub

#End Region

    ''' <summary>
    ''' SQL text for joined views, Nothing until setupviews runs, which setupDB and setupDB1 both
    ''' call.
    ''' </summary>
    Public Shared vw_AttendanceLogs As String
    Public Shared vw_DeviceLogList As String
    Public Shared vw_LogRecords As String
    Public Shared vw_CompanyDepartmentShifts As String
    Public Shared vw_EmployeeAndCategoryDetails As String
    Public Shared vw_EmployeeDetails As String
    Public Shared vw_DepartmentHeadDetails As String
    Public Shared vw_EmployeeShiftDetails As String
    Public Shared vw_LeaveEntries As String
    Public Shared vw_MultiShiftDetails As String
    Public Shared vw_ShiftCalendarShifts As String
    Public Shared vw_VisitorLogs As String
    Public Shared vw_VehicleLogs As String
    Public Shared vw_SalaryStructure As String
    Public Shared vw_Reimbursement As String
    Public Shared vw_EmployeePayDetails As String
    Public Shared vw_SpecialEntries As String
    Public Shared vw_LoanDetails As String
    Public Shared vw_Payslip As String
    Public Shared vw_LoanRepayment As String
    Public Shared vw_DevicelogsWorkcodeWise As String
    Public Shared vw_DeviceCommands As String
    Public Shared vw_DeviceOperationLogs As String
    Public Shared vw_DevicelogsCanteenItemcodeWise As String
    Public Shared vw_ControllerLogs As String
    Public Shared vw_DeviceGreetings As String
    Public Shared vw_EmployeeDeviceGreetings As String
    ''' <summary>
    ''' Assigns a fixed SELECT statement to each view field. The text is the same for every
    ''' provider; a provider-specific change happens only later, in RefineQuery, when a query
    ''' containing it runs through the My* helpers. Multi-table joins are nested in parentheses, the
    ''' form Access requires when more than two tables are joined.
    ''' </summary>
    Shared Sub setupviews()
        ' Attendance rows carry their employee, company, department, category and shift columns;
        ' because every join is INNER, an attendance row whose employee or shift is missing does
        ' not appear. Employee Status is renamed EmployeesStatus, a name several views below
        ' share.
        vw_AttendanceLogs = "SELECT torrania_AttendanceLogs.*, torrania_Employees.EmployeeName, torrania_Employees.EmployeeCode,torrania_Companies.CompanyAddress, torrania_Companies.CompanyId, torrania_Companies.CompanySName, torrania_Categories.CategoryId, torrania_Categories.CategorySName, torrania_Departments.DepartmentId, torrania_Departments.DepartmentSName, torrania_Employees.Designation, torrania_Employees.Location,torrania_Employees.EmployementType,torrania_Employees.ContactNo , torrania_Companies.CompanyIsVisible, torrania_Shifts.ShiftFName, torrania_Shifts.ShiftSName, torrania_Shifts.BeginTime, torrania_Shifts.EndTime, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Shifts.ShiftDuration, torrania_Employees.PermanentAddress, torrania_Employees.RecordStatus, torrania_Shifts.Break1Duration, torrania_Shifts.Break2Duration,torrania_Shifts.IsPartialDayApplicable,torrania_Shifts.PartialDay,torrania_Shifts.PartialDayBeginTime,torrania_Shifts.PartialDayEndTime,torrania_Employees.Status as EmployeesStatus,torrania_Employees.Gender,torrania_Employees.DOB ,torrania_Shifts.Break1BeginTime,torrania_Shifts.Break1EndTime FROM (torrania_Categories INNER JOIN (torrania_Departments INNER JOIN (torrania_Companies INNER JOIN (torrania_AttendanceLogs INNER JOIN torrania_Employees ON torrania_AttendanceLogs.EmployeeId = torrania_Employees.EmployeeId) ON torrania_Companies.CompanyId = torrania_Employees.CompanyId) ON torrania_Departments.DepartmentId = torrania_Employees.DepartmentId) ON torrania_Categories.CategoryId = torrania_Employees.CategoryId) INNER JOIN torrania_Shifts ON torrania_AttendanceLogs.ShiftId = torrania_Shifts.ShiftId"
        ' Device logs are tied to employees by UserId = EmployeeCodeInDevice rather than by
        ' EmployeeId, so a punch whose device user code matches no employee is dropped by the
        ' inner join.
        vw_DeviceLogList = "SELECT torrania_DeviceLogs.LogDate , torrania_DeviceLogs.WorkCode, torrania_DeviceLogs.DeviceLogId, torrania_Employees.EmployeeId, torrania_DeviceLogs.Direction, torrania_Devices.DeviceSName, torrania_Employees.EmployeeCode, torrania_Employees.EmployeeCodeInDevice, torrania_Employees.EmployeeName, torrania_Companies.CompanySName, torrania_Departments.DepartmentSName, torrania_Categories.CategorySName, torrania_Devices.DeviceId, torrania_Devices.DeviceType, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Companies.CompanyIsVisible, torrania_Employees.Status as EmployeesStatus, torrania_Employees.Designation, torrania_Employees.Location,torrania_Employees.EmployementType, torrania_Departments.DepartmentId, torrania_Companies.CompanyId, torrania_Categories.CategoryId, torrania_DeviceLogs.UserId, torrania_Employees.RecordStatus, torrania_DeviceLogs.AttDirection , torrania_Devices.DeviceFName,torrania_DeviceLogs.Downloaddate FROM (torrania_DeviceLogs INNER JOIN torrania_Devices ON torrania_DeviceLogs.DeviceId = torrania_Devices.DeviceId) INNER JOIN (((torrania_Employees INNER JOIN torrania_Categories ON torrania_Employees.CategoryId = torrania_Categories.CategoryId) INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId) INNER JOIN torrania_Departments ON torrania_Employees.DepartmentId = torrania_Departments.DepartmentId) ON torrania_DeviceLogs.UserId = torrania_Employees.EmployeeCodeInDevice "
        ' Only rows whose department and company both have RecordStatus 1 are returned.
        vw_CompanyDepartmentShifts = "SELECT torrania_Departments.DepartmentSName, torrania_Shifts.ShiftSName, torrania_Shifts.ShiftType, torrania_Companies.CompanySName, torrania_CompanyDepartmentShifts.FromDate, torrania_CompanyDepartmentShifts.ToDate, torrania_CompanyDepartmentShifts.CompanyDepartmentShiftId, torrania_CompanyDepartmentShifts.LastModifiedDate, torrania_Companies.CompanyId, torrania_Departments.DepartmentId, torrania_Shifts.ShiftId FROM torrania_Departments INNER JOIN (torrania_Shifts INNER JOIN (torrania_Companies INNER JOIN torrania_CompanyDepartmentShifts ON torrania_Companies.CompanyId=torrania_CompanyDepartmentShifts.CompanyId) ON torrania_Shifts.ShiftId=torrania_CompanyDepartmentShifts.ShiftId) ON torrania_Departments.DepartmentId=torrania_CompanyDepartmentShifts.DepartmentId WHERE (((torrania_Departments.RecordStatus)=1)) and torrania_Companies.RecordStatus=1"
        ' Each employee row carries its category's attendance rule columns; the company join only
        ' limits the result to employees whose company row exists.
        vw_EmployeeAndCategoryDetails = "SELECT torrania_Employees.EmployeeId, torrania_Employees.EmployeeCode, torrania_Employees.Location, torrania_Employees.EmployeeCodeInDevice,torrania_Employees.CategoryId, torrania_Categories.CategoryFName, torrania_Categories.CategorySName, torrania_Categories.OTFormula, torrania_Categories.MinOT, torrania_Categories.MarkWOandHAsAbsent, torrania_Categories.ConsiderFirstLastPunch, torrania_Categories.GraceTime, torrania_Categories.ConsiderEarlyPunch, torrania_Categories.ConsiderLatePunch, torrania_Categories.SundayWeeklyOff, torrania_Categories.SaturdayWeeklyOff, torrania_Categories.WhichSaturday, torrania_Categories.WeeklyOff1, torrania_Categories.WeeklyOff2,torrania_Categories.CalculateHalfDay, torrania_Categories.HalfDayMins, torrania_Categories.CalculateAbsentDay, torrania_Categories.AbsentDayMins, torrania_Categories.DeductBreakHours,  torrania_Categories.C1, torrania_Categories.C2, torrania_Categories.C3, torrania_Categories.C4, torrania_Categories.C5, torrania_Categories.C6, torrania_Categories.C7, torrania_Employees.DepartmentId, torrania_Categories.MarkWOandHAsBothDayAbsent, torrania_Categories.TransferHPintoCompOff, torrania_Categories.TransferWOPintoCompOff, torrania_Categories.ForMissedPunch, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Employees.DOJ, torrania_Employees.DOC, torrania_Employees.DOR, torrania_Companies.CompanyId, torrania_Employees.Status  as EmployeesStatus , torrania_Employees.EmployeeName, torrania_Employees.Designation,  torrania_Employees.EmployementType,torrania_Employees.RecordStatus, torrania_Categories.AbsentDayType, torrania_Categories.ContiousLateDay, torrania_Categories.MarkAsAbsentForLate , torrania_Categories.MarkWOandHAsPreDayAbsent,torrania_Employees.HolidayGroup, torrania_Categories.MaxOT, torrania_Categories.EarlyGoingGraceTime, torrania_Categories.PAbsentDayMins, torrania_Categories.PCalculateAbsentDay, torrania_Categories.PHalfDayMins, torrania_Categories.PCalculateHalfDay,torrania_Employees.ShiftGroupId FROM (torrania_Employees INNER JOIN torrania_Categories ON torrania_Employees.CategoryId = torrania_Categories.CategoryId) INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId "
        ' The LEFT JOIN to torrania_ShiftGroups keeps employees without a shift group; their
        ' ShiftGroupSName comes back null.
        vw_EmployeeDetails = "SELECT torrania_Employees.EmployeeCode, torrania_Employees.EmployeeName, torrania_Employees.EmployeeCodeInDevice, torrania_Companies.CompanySName, torrania_Companies.CompanyAddress, torrania_Departments.DepartmentSName, torrania_Employees.Location, torrania_Employees.Designation, torrania_Employees.Grade, torrania_Employees.Team, torrania_Categories.CategorySName, torrania_Employees.Status AS EmployeesStatus, torrania_Employees.EmployementType, torrania_Employees.Gender, torrania_Employees.DOJ, torrania_Employees.DOC, torrania_Employees.DOR, torrania_Employees.EmployeeId, torrania_Companies.CompanyIsVisible, torrania_Employees.RecordStatus, torrania_Companies.CompanyId, torrania_Departments.DepartmentId, torrania_Categories.CategoryId, torrania_Employees.EmployeeRFIDNumber, torrania_Employees.StringCode, torrania_Employees.NumericCode, torrania_Employees.DOB, torrania_Employees.FatherName, torrania_Employees.MotherName, torrania_Employees.ResidentialAddress, torrania_Employees.ContactNo, torrania_Employees.Email, torrania_Employees.PlaceOfBirth, torrania_Employees.Nomenee1, torrania_Employees.Nomenee2, torrania_Employees.PermanentAddress, torrania_Employees.ExtensionNo, torrania_Employees.WorkPlace, torrania_Employees.BloodGroup, torrania_Employees.Remarks, torrania_Employees.HolidayGroup, torrania_Employees.ShiftGroupId , torrania_ShiftGroups.ShiftGroupSName FROM (torrania_Categories INNER JOIN (torrania_Departments INNER JOIN (torrania_Companies INNER JOIN torrania_Employees ON torrania_Companies.CompanyId = torrania_Employees.CompanyId) ON torrania_Departments.DepartmentId = torrania_Employees.DepartmentId) ON torrania_Categories.CategoryId = torrania_Employees.CategoryId) LEFT JOIN torrania_ShiftGroups ON torrania_Employees.ShiftGroupId = torrania_ShiftGroups.ShiftGroupId"
        ' Uses an implicit comma join with the EmployeeId match in WHERE, limited to RecordStatus
        ' 1.
        vw_DepartmentHeadDetails = "SELECT torrania_Employees.EmployeeId,torrania_Employees.CompanyId, torrania_Employees.EmployeeCode, torrania_Employees.EmployeeName, torrania_EmployeeDepartments.DepartmentId From torrania_EmployeeDepartments,torrania_Employees where torrania_EmployeeDepartments.EmployeeId=torrania_Employees.EmployeeId and RecordStatus=1"
        ' From this view on, the table names have no torrania_ prefix. Only employees with
        ' RecordStatus 1 are listed.
        vw_EmployeeShiftDetails = "SELECT EmployeeShift.EmployeeShiftId, EmployeeShift.Fromdate, EmployeeShift.Todate, Employees.EmployeeName, Shifts.ShiftSName, Departments.DepartmentSName, Companies.CompanySName, Categories.CategorySName, Employees.Designation,Employees.Location, Employees.CategoryId, Employees.Status as EmployeesStatus , Employees.EmployeeCode, Employees.NumericCode, Employees.StringCode, Employees.EmployementType, Companies.CompanyIsVisible, Shifts.ShiftType, Companies.CompanyId, Shifts.ShiftId, EmployeeShift.EmployeeId, Departments.DepartmentId  FROM ((((Employees INNER JOIN EmployeeShift ON Employees.EmployeeId=EmployeeShift.EmployeeId) INNER JOIN Shifts ON EmployeeShift.ShiftId=Shifts.ShiftId) INNER JOIN Categories ON Employees.CategoryId=Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId=Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId=Departments.DepartmentId WHERE Employees.RecordStatus=1 "
        vw_LeaveEntries = "SELECT LeaveEntries.LeaveEntryId, LeaveEntries.LeaveTypeId , LeaveTypes.LeaveTypeSName, LeaveEntries.LeaveStatus, LeaveEntries.FromDate, LeaveEntries.ToDate, Employees.EmployeeName,Employees.Gender, Companies.CompanySName, Categories.CategorySName, Departments.DepartmentSName, Employees.Status as EmployeesStatus , Employees.EmployeeCode, Employees.Designation,Employees.Location, Employees.EmployementType, Companies.CompanyIsVisible, Companies.CompanyId, Employees.EmployeeId, Employees.RecordStatus,  Departments.DepartmentId, LeaveEntries.Remarks, LeaveEntries.IsApproved,LeaveEntries.ApprovedBy, Employees.StringCode, Employees.NumericCode, Employees.CategoryId FROM ((((Employees INNER JOIN LeaveEntries ON Employees.EmployeeId = LeaveEntries.EmployeeId) INNER JOIN LeaveTypes ON LeaveEntries.LeaveTypeId = LeaveTypes.LeaveTypeId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId "
        ' Employees and Companies each appear twice: Employees_1 and Companies_1 describe the
        ' OnBehalfEmployeeId employee, and both employees must have RecordStatus 1. Two columns
        ' come back named CompanyId and two named CompanyIsVisible.
        vw_MultiShiftDetails = "SELECT ExtraHourshift.*, Employees.EmployeeName AS EmployeeName, Employees.EmployeeCode AS EmployeeCode, Employees_1.EmployeeName AS OnBehalfEmployeeName, Employees.NumericCode, Employees.StringCode, Employees_1.EmployeeCode AS OnBehalfEmployeeCode, Companies.CompanyId, Companies_1.CompanyId, Companies.CompanyIsVisible, Companies_1.CompanyIsVisible FROM (((Employees INNER JOIN ExtraHourshift ON Employees.EmployeeId=ExtraHourshift.EmployeeId) INNER JOIN Employees AS Employees_1 ON ExtraHourshift.OnBehalfEmployeeId=Employees_1.EmployeeId) INNER JOIN Companies ON Employees.CompanyId=Companies.CompanyId) INNER JOIN Companies AS Companies_1 ON Employees_1.CompanyId=Companies_1.CompanyId WHERE (((Employees.RecordStatus)=1) AND ((Employees_1.RecordStatus)=1))"
        vw_ShiftCalendarShifts = "SELECT Shifts.ShiftSName, ShiftCalendarShifts.ShiftCalendarShiftId, ShiftCalendarShifts.ShiftCalendarId, ShiftCalendarShifts.ShiftId, ShiftCalendarShifts.ShiftDate FROM Shifts INNER JOIN ShiftCalendarShifts ON Shifts.ShiftId = ShiftCalendarShifts.ShiftId "
        ' Because the joins are inner, a loan appears only once it has at least one repayment row,
        ' with one row per repayment.
        vw_LoanRepayment = "SELECT Employees.EmployeeId, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, LoanDetails.LoanDate, LoanRepayments.LoanId, LoanDetails.LoanType,LoanRepayments.LoanRepaymentId,  LoanRepayments.RepaymentYear , LoanRepayments.RepaymentMonth, LoanRepayments.TotalAmount, LoanRepayments.IsAutoDeduct, LoanRepayments.Remarks FROM (Employees INNER JOIN LoanDetails ON Employees.EmployeeId = LoanDetails.EmployeeId) INNER JOIN LoanRepayments ON LoanDetails.LoanId = LoanRepayments.LoanId"
        ' Special entries for employees with RecordStatus 1 only, including both begin and end
        ' time pairs.
        vw_SpecialEntries = "SELECT SpecialEntries.FromDate, SpecialEntries.ToDate, SpecialEntries.SpecialType, SpecialEntries.SpecialEntryStatus, Employees.EmployeeName, Employees.Location,SpecialEntries.SpecialEntryId, Employees.Designation, Categories.CategorySName, Companies.CompanySName, Departments.DepartmentSName, Employees.Status as EmployeesStatus , Employees.NumericCode, Employees.StringCode, Employees.EmployeeCode, Employees.EmployementType, Companies.CompanyIsVisible, SpecialEntries.Duration, Companies.CompanyId, Departments.DepartmentId, Employees.EmployeeId, Employees.CategoryId,SpecialEntries.Remarks, SpecialEntries.IsApproved,SpecialEntries.ApprovedBy, SpecialEntries.BeginTime, SpecialEntries.EndTime , SpecialEntries.BeginTime2, SpecialEntries.EndTime2 FROM (((SpecialEntries INNER JOIN Employees ON SpecialEntries.EmployeeId=Employees.EmployeeId) INNER JOIN Categories ON Employees.CategoryId=Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId=Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId=Departments.DepartmentId WHERE Employees.RecordStatus=1 "
        ' One row per salary structure; employees without a salary structure do not appear.
        vw_SalaryStructure = "SELECT SalaryStructures.SalaryStructureId, SalaryStructures.EmployeeId,Employees.RecordStatus, Employees.EmployeeCode, SalaryStructures.EffectiveDate, SalaryStructures.Basic, SalaryStructures.HRA, SalaryStructures.DA, SalaryStructures.Conveyance,   SalaryStructures.TDSApplicable, SalaryStructures.TDS, SalaryStructures.PFApplicable,SalaryStructures.PF, SalaryStructures.PFEmployerContribution, SalaryStructures.ESICApplicable , SalaryStructures.ESIC , SalaryStructures.ESICEmployerContribution, SalaryStructures.PTApplicable, SalaryStructures.PT,SalaryStructures.OTApplicable, SalaryStructures.OTPerHour, SalaryStructures.LOPApplicable, SalaryStructures.LOP,  SalaryStructures.IsLOPFixed,SalaryStructures.IsPFFloating, SalaryStructures.IsESICFloating, SalaryStructures.IsPTFloating, Employees.EmployeeName,  Employees.StringCode, Employees.NumericCode, Employees.Location, Employees.Designation, Employees.CategoryId, Employees.Status as EmployeesStatus, Employees.EmployementType,  Employees.DOJ, Employees.DOC, Employees.DOR,  Departments.DepartmentSName, Companies.CompanySName, Companies.CompanyId, Departments.DepartmentId FROM (Departments INNER JOIN (Companies INNER JOIN Employees ON Companies.CompanyId = Employees.CompanyId) ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN SalaryStructures ON Employees.EmployeeId = SalaryStructures.EmployeeId"
        vw_Reimbursement = "SELECT Companies.CompanySName, Departments.DepartmentSName,Employees.RecordStatus, Employees.CompanyId,Employees.DepartmentId, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode,Employees.Location, Employees.Designation, Employees.CategoryId, Employees.Status as EmployeesStatus, Employees.EmployementType, Reimbursements.ReimbursementId, Reimbursements.EmployeeId, Reimbursements.IsApproved , Reimbursements.ReimbursementDate, Reimbursements.ReimbursementReason, Reimbursements.ReimbursementAmount, Reimbursements.Remarks FROM (Departments INNER JOIN (Companies INNER JOIN Employees ON Companies.CompanyId = Employees.CompanyId) ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Reimbursements ON Employees.EmployeeId = Reimbursements.EmployeeId"
        vw_LoanDetails = "SELECT Employees.RecordStatus, Employees.EmployeeName, Employees.EmployeeCode, Employees.NumericCode, Employees.Location, Employees.Designation, Employees.CategoryId, Employees.Status as EmployeesStatus, Employees.EmployementType, LoanDetails.LoanDate,LoanDetails.IsSalaryAdvance, LoanDetails.LoanAmount, LoanDetails.LoanId, LoanDetails.EmployeeId, LoanDetails.LoanType, LoanDetails.InterestRate, LoanDetails.TotalAmount,  LoanDetails.Remarks, Employees.CompanyId, Employees.StringCode, Employees.DepartmentId, Companies.CompanySName, Departments.DepartmentSName FROM ((Employees INNER JOIN LoanDetails ON Employees.EmployeeId = LoanDetails.EmployeeId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId"
        ' One row per payslip record, joined with the employee's company and department names.
        vw_Payslip = "SELECT Companies.CompanySName, Departments.DepartmentSName, Employees.RecordStatus, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.Location, Employees.Designation, Employees.CategoryId, Employees.DOJ, Employees.DOR, Employees.EmployementType, Employees.Status as EmployeesStatus, PayslipRecords.PayslipDate, PayslipRecords.PayslipRecordId, PayslipRecords.EmployeeId, PayslipRecords.Basic, PayslipRecords.HRA, PayslipRecords.Conveyance, PayslipRecords.DA, PayslipRecords.TDS, PayslipRecords.ESIC, PayslipRecords.PT, PayslipRecords.PF, PayslipRecords.OTHours, PayslipRecords.OTPerHour, PayslipRecords.TotalOT, PayslipRecords.LOPPerDay, PayslipRecords.AbsentDays, PayslipRecords.LWOPDays, PayslipRecords.TotalLOP , PayslipRecords.IsFreezed,PayslipRecords.ESICEmployerContribution,PayslipRecords.PFEmployerContribution FROM (Departments INNER JOIN (Companies INNER JOIN Employees ON Companies.CompanyId = Employees.CompanyId) ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN PayslipRecords ON Employees.EmployeeId = PayslipRecords.EmployeeId"
        ' The RIGHT JOIN keeps every employee; those without an EmployeePayDetails row get null
        ' pay fields.
        vw_EmployeePayDetails = "SELECT Employees.EmployeeId, EmployeePayDetails.PaymentType, EmployeePayDetails.PANCardNumber, EmployeePayDetails.EmployeePayDetailId, EmployeePayDetails.BankName, EmployeePayDetails.BankAccountNumber, EmployeePayDetails.ISCECode, EmployeePayDetails.PFNumber, EmployeePayDetails.ESICNumber, EmployeePayDetails.PFScheme, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.EmployementType, Employees.Status, Employees.Location, Employees.CategoryId, Employees.Designation, Employees.RecordStatus FROM EmployeePayDetails RIGHT JOIN Employees ON EmployeePayDetails.EmployeeId = Employees.EmployeeId"
        ' Device commands are matched to devices by SerialNumber, not by DeviceId.
        vw_DeviceCommands = "SELECT  torrania_DeviceCommands.DeviceCommandId, torrania_DeviceCommands.Title, torrania_DeviceCommands.DeviceCommand, torrania_DeviceCommands.SerialNumber, torrania_Devices.DeviceSName,torrania_Devices.DeviceId, torrania_DeviceCommands.Status, torrania_DeviceCommands.Type, torrania_DeviceCommands.CreationDate,  torrania_DeviceCommands.ExecutionDate FROM torrania_DeviceCommands INNER JOIN torrania_Devices ON torrania_DeviceCommands.SerialNumber = torrania_Devices.SerialNumber"
        ' Operation logs get their type name by matching DeviceOperationLogCode to
        ' OperationLogTypeCode, and their device by SerialNumber.
        vw_DeviceOperationLogs = "SELECT torrania_DeviceOperationLogs.DeviceOperationLogId, torrania_DeviceOperationLogs.DeviceOperationLogCode, torrania_DeviceOperationLogs.DeviceOperationLogExecutedOn, torrania_DeviceOperationLogs.SerialNumber, torrania_DeviceOperationLogTypes.OperationLogTypeName,  torrania_Devices.DeviceId, torrania_Devices.DeviceSName FROM (torrania_DeviceOperationLogs INNER JOIN torrania_DeviceOperationLogTypes ON torrania_DeviceOperationLogs.DeviceOperationLogCode = torrania_DeviceOperationLogTypes.OperationLogTypeCode) INNER JOIN torrania_Devices ON torrania_DeviceOperationLogs.SerialNumber = torrania_Devices.SerialNumber"
        ' Raw device logs with only the device name and type and no employee join, so punches of
        ' unknown users still appear.
        vw_LogRecords = "SELECT torrania_DeviceLogs.DownloadDate, torrania_DeviceLogs.DeviceLogId,torrania_DeviceLogs.DeviceId, torrania_DeviceLogs.UserId, torrania_DeviceLogs.Logdate,torrania_DeviceLogs.Direction, torrania_DeviceLogs.AttDirection, torrania_Devices.DeviceSName , torrania_Devices.DeviceType FROM torrania_DeviceLogs INNER JOIN torrania_Devices ON torrania_DeviceLogs.DeviceId = torrania_Devices.DeviceId"
        vw_DeviceGreetings = "SELECT DeviceGreetings.DeviceGreetingId,DeviceGreetings.GreetingType, DeviceGreetings.StartTime, DeviceGreetings.ValidMinutes, DeviceGreetings.Content,Devices.DeviceId, Devices.DeviceSName FROM DeviceGreetings INNER JOIN Devices ON DeviceGreetings.DeviceId = Devices.DeviceId"
        ' A visitor log appears only when its host employee, that employee's company and
        ' department, and the visitor row all exist.
        vw_VisitorLogs = "SELECT VisitorLogs.VisitorLogId,VisitorLogs.BadgeValidity, VisitorLogs.VisitorId, VisitorLogs.MaterialCarried,VisitorLogs.EmployeeId, VisitorLogs.Purpose, VisitorLogs.VisitorIntime, VisitorLogs.VisitorOutTime, VisitorLogs.GateNo, VisitorLogs.IsAlone, VisitorLogs.VehicleType, VisitorLogs.VechileRegNo, VisitorLogs.VisitorLogRemarks, VisitorLogs.VisitorStatus, VisitorLogs.IdCard, VisitorLogs.NoofPeople, Visitors.VisitorName, Visitors.VisitorCompany ,Visitors.VisitorType, Visitors.RecordStatus , Employees.EmployeeName, Employees.CompanyId, Employees.DepartmentId, Employees.EmployeeCode,Employees.Designation, Departments.DepartmentSName, Companies.CompanySName FROM ((Departments INNER JOIN (Companies INNER JOIN Employees ON Companies.CompanyId = Employees.CompanyId) ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN VisitorLogs ON Employees.EmployeeId = VisitorLogs.EmployeeId) INNER JOIN Visitors ON VisitorLogs.VisitorId = Visitors.VisitorId"
        ' The vehicle log's ConcernPerson column is matched to Employees.EmployeeId, and the log
        ' id is returned under the name Id.
        vw_VehicleLogs = "SELECT Departments.DepartmentId, Departments.DepartmentSName, Vehicles.VehicleId, Vehicles.VehicleNumber, Vehicles.VehicleBrand, Vehicles.VehicleModel, Vehicles.VehicleEdition, Vehicles.VehicleOwnerName, Vehicles.VehicleOwnerPhoneNumber, Vehicles.VehicleType, VehicleLogs.VehicleInTime, VehicleLogs.VehicleOutTime, VehicleLogs.PurposeOfEntry, VehicleLogs.GateNumber, VehicleLogs.Status, VehicleLogs.MaterialCarriedInside, VehicleLogs.ConcernPerson, VehicleLogs.VehicleLogId AS Id, VehicleLogs.BadgeValidity, VehicleLogs.BadgeRemarks, Employees.EmployeeCode, Employees.EmployeeName, Employees.EmployeeId, Companies.CompanyId, Companies.CompanySName FROM ((Departments INNER JOIN Employees ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN (VehicleLogs INNER JOIN Vehicles ON  VehicleLogs.VehicleId = Vehicles.VehicleId) ON Employees.EmployeeId = VehicleLogs.ConcernPerson) INNER JOIN Companies ON Employees.CompanyId =  Companies.CompanyId"
        ' The LEFT JOIN to WorkCodes keeps logs whose WorkCode has no named entry; employees are
        ' matched through EmployeeCodeInDevice.
        vw_DevicelogsWorkcodeWise = "SELECT Companies.CompanySName, Departments.DepartmentSName, Employees.EmployeeCode, Employees.EmployeeName, Employees.EmployeeId, Companies.CompanyId, Departments.DepartmentId, DeviceLogs.WorkCode, WorkCodes.WorKCodeName, DeviceLogs.DeviceId, DeviceLogs.LogDate, Employees.NumericCode, Employees.StringCode, Devices.DeviceDirection, Devices.DeviceType ,Employees.Location, Employees.Designation, Employees.EmployementType, Employees.CategoryId FROM ((DeviceLogs LEFT JOIN WorkCodes ON DeviceLogs.WorkCode = WorkCodes.WorkCode) INNER JOIN (Departments INNER JOIN (Companies INNER JOIN Employees ON Companies.CompanyId = Employees.CompanyId) ON Departments.DepartmentId = Employees.DepartmentId) ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) INNER JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId"
        ' The log's WorkCode is matched to CanteenItemCode, and the LEFT JOIN keeps logs that have
        ' no matching canteen item.
        vw_DevicelogsCanteenItemcodeWise = "SELECT Companies.CompanySName, Departments.DepartmentSName, Employees.Location, Employees.Designation, Employees.EmployementType, Employees.CategoryId,  Employees.EmployeeCode, Employees.EmployeeName, Employees.EmployeeId, Companies.CompanyId, Departments.DepartmentId, DeviceLogs.WorkCode, DeviceLogs.DeviceId, DeviceLogs.LogDate, Employees.NumericCode, Employees.StringCode, Devices.DeviceType, CanteenItems.CanteenItemSName, CanteenItems.CanteenItemName, CanteenItems.EmployeeContribution, CanteenItems.EmployerContribution FROM ((DeviceLogs INNER JOIN (Departments INNER JOIN (Companies INNER JOIN Employees ON Companies.CompanyId = Employees.CompanyId) ON Departments.DepartmentId = Employees.DepartmentId) ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) LEFT JOIN CanteenItems ON DeviceLogs.WorkCode = CanteenItems.CanteenItemCode) INNER JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId "
        ' Greetings reach employees through EmployeeCodeInDevice, and only employees with
        ' RecordStatus 1 are included.
        vw_EmployeeDeviceGreetings = "SELECT DeviceGreetings.StartTime, DeviceGreetings.ValidMinutes, DeviceGreetings.Content, Devices.DeviceSName, DeviceGreetings.DeviceId, Employees.EmployeeName, Employees.EmployeeCode, Employees.CompanyId, Companies.CompanySName, Employees.DepartmentId, Departments.DepartmentSName, Employees.Designation, Employees.CategoryId, Categories.CategorySName, Employees.EmployeeCodeInDevice,Employees.NumericCode, Employees.EmployementType, Employees.Status, EmployeesGreetings.EmployeesGreetingId FROM ((EmployeesGreetings INNER JOIN DeviceGreetings ON EmployeesGreetings.DeviceGreetingId = DeviceGreetings.DeviceGreetingId) INNER JOIN Devices ON DeviceGreetings.DeviceId = Devices.DeviceId) INNER JOIN ((Categories INNER JOIN (Companies INNER JOIN Employees ON Companies.CompanyId = Employees.CompanyId) ON Categories.CategoryId = Employees.CategoryId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) ON EmployeesGreetings.EmployeeCodeInDevice = Employees.EmployeeCodeInDevice WHERE Employees.RecordStatus=1 "
        ' Both tables have a RecordStatus column, so each is renamed to keep the two apart.
        vw_ControllerLogs = "SELECT Controllers.ControllerName, Controllers.ControllerId, ControllerLogs.ControllerLogId, ControllerLogs.LogDate, ControllerLogs.VerifyType, ControllerLogs.InOutState, ControllerLogs.DownloadDate, ControllerLogs.UserId, ControllerLogs.EventType, Controllers.RecordStatus as ControllersRecordStatus, ControllerLogs.RecordStatus as ControllerLogsRecordStatus  FROM (Controllers INNER JOIN ControllerLogs ON Controllers.ControllerId = ControllerLogs.ControllerId)"
    End Sub

#Region "Unload DB"

    ''' <summary>
    ''' Tears down the shared command and connection, but only when ForceClose is True; a call with
    ''' the default argument does nothing.
    ''' </summary>
    Public Shared Sub UnloadDB(Optional ByVal ForceClose As Boolean = False)

        If ForceClose = True Then
            If objOLEConnection.Provider = "OraOLEDB.Oracle" Then
            End If
            ' The shared command is disposed first, before the connection it may be bound to.
            objOleDBCommand.Dispose()
            ' Closes only a connection that is not already closed; Dispose then releases the
            ' connection object itself.
            If Not (objOLEConnection.State = ConnectionState.Closed) Then
                objOLEConnection.Close()
            End If
            objOLEConnection.Dispose()
        End If


    End Sub
    ''' <summary>
    ''' Finds Oracle sessions whose PROGRAM contains ApplicationName and whose STATUS is INACTIVE or
    ''' DEAD, then ends each with ALTER SYSTEM KILL SESSION on the shared connection.
    ''' </summary>
    Public Shared Sub KillOracleSessions(ByVal ApplicationName As String)
        Dim dr As OleDbDataReader
        ' SERIAL# is returned under the alias SERIALNUMBER, the name the loop reads it by.
        Dim SQL = " Select SID,SERIAL# as SERIALNUMBER FROM V$SESSION WHERE PROGRAM LIKE ?   and (STATUS='INACTIVE' or STATUS='DEAD')"
        Dim val2 As String
        Dim val As String
        Dim KillSQL As String = " ALTER SYSTEM KILL SESSION '" + val2 + "," + val + "' IMMEDIATE; "
        ' Reuses the shared command, clearing any parameters left from earlier use before adding
        ' the one this query needs.
        objOleDBCommand.Connection = objOLEConnection
        objOleDBCommand.CommandText = SQL
        objOleDBCommand.CommandType = CommandType.Text
        objOleDBCommand.Parameters.Clear()
        ' OLE DB binds parameters by position to the ?, so the name is not used for binding; the %
        ' on both sides makes LIKE match the name anywhere, e.g. "eTime" becomes "%eTime%".
        objOleDBCommand.Parameters.AddWithValue("@ProgramName", "%" & ApplicationName & "%")
        ' Opens the shared connection if it is closed; this method does not close it again.
        If objOLEConnection.State = ConnectionState.Closed Then
            objOLEConnection.Open()
        End If
        dr = objOleDBCommand.ExecuteReader()
        ' Any exception while reading or during a kill ends the loop and is swallowed, so sessions
        ' after the failing one keep running and the caller gets no error.
        Try
            While dr.Read() = True
                ' The reader's values are converted to String implicitly on assignment.
                val2 = dr("SID")
                val = dr("SERIALNUMBER")
                ' Each row yields a statement such as ALTER SYSTEM KILL SESSION '45,1203'
                ' IMMEDIATE for SID 45 and serial 1203, sent without a trailing semicolon.
                KillSQL = "ALTER SYSTEM KILL SESSION '" + val2 + "," + val + "' IMMEDIATE"
                ' A new command for each kill replaces the shared field, so after the loop
                ' objOleDBCommand holds the last kill command rather than the session query.
                objOleDBCommand = New OleDbCommand
                objOleDBCommand.Connection = objOLEConnection
                objOleDBCommand.CommandText = KillSQL
                objOleDBCommand.CommandType = CommandType.Text
                objOleDBCommand.ExecuteNonQuery()
            End While
        Catch ex As Exception

        End Try
    End Sub

#End Region


#Region "Database Settings"
    ''' <summary>
    ''' Reads Settings.txt line by line into the ByRef outputs. Line one is the provider name, and
    ''' the rest depend on it: Access has the path, the protection flag and, when protected, the
    ''' encrypted password; SQL Server has server, database, authentication, user and encrypted
    ''' password; Oracle has server, port, service, user and encrypted password; PostgreSQL has
    ''' server, user, port, database and encrypted password. Outputs that a provider's layout lacks
    ''' are left unchanged, and an unknown provider name reads nothing more.
    ''' </summary>
    Protected Shared Sub GetDBSettings(ByRef Provider As String, ByRef Server As String, ByRef Database As String, ByRef Authentication As String, ByRef IsPasswordProtected As Boolean, ByRef User As String, ByRef password As String, ByRef Port As String, ByRef Service As String)
        Dim objStreamReader As StreamReader
        ' A missing Settings.txt throws here, before the Try, so the exception reaches the caller
        ' with nothing to dispose.
        objStreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "\Settings.txt")
        Try
            objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)
            Provider = objStreamReader.ReadLine()
            If Provider = "MS Access" Then
                Database = objStreamReader.ReadLine()
                ' The flag line holds text such as "True" or "False", which is how SaveDBSettings
                ' writes a Boolean; any other text makes CType throw.
                IsPasswordProtected = CType(objStreamReader.ReadLine(), Boolean)
                If IsPasswordProtected = True Then
                    Dim objEncrypt64 As New Encryption64
                    ' Passwords are stored encrypted and are decrypted with the same fixed key the
                    ' save methods encrypt with, so the key must match on both sides for a saved
                    ' file to read back.
                    password = Encryption64.Decrypt(objStreamReader.ReadLine(), "ENCRYPTION_KEY_PLACEHOLDER")
                    objEncrypt64 = Nothing
                End If
            ElseIf Provider = "MS SQL Server" Then
                ' The layout written by SaveSqlDBSettings: server, database, authentication, user,
                ' then encrypted password.
                Server = objStreamReader.ReadLine()
                Database = objStreamReader.ReadLine()
                Authentication = objStreamReader.ReadLine()
                User = objStreamReader.ReadLine()
                Dim objEncrypt64 As New Encryption64
                password = Encryption64.Decrypt(objStreamReader.ReadLine(), "ENCRYPTION_KEY_PLACEHOLDER")
                objEncrypt64 = Nothing
            ElseIf Provider = "Oracle" Then
                objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)
                ' The lines read here are server, port, service, user and encrypted password, the
                ' order SaveOracleDBSettings writes them after the provider line.
                Server = objStreamReader.ReadLine()
                Port = objStreamReader.ReadLine()
                Service = objStreamReader.ReadLine()
                User = objStreamReader.ReadLine()
                Dim objEncrypt64 As New Encryption64
                password = Encryption64.Decrypt(objStreamReader.ReadLine(), "ENCRYPTION_KEY_PLACEHOLDER")
                objEncrypt64 = Nothing
                objStreamReader.Close()
            ElseIf Provider = "PostgreSQL" Then
                objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)
                ' The lines read here are server, user, port, database and encrypted password, the
                ' order SavePostgreSQLDBSettings writes them after the provider line.
                Server = objStreamReader.ReadLine()
                User = objStreamReader.ReadLine()
                Port = objStreamReader.ReadLine()
                Database = objStreamReader.ReadLine()
                Dim objEncrypt64 As New Encryption64
                password = Encryption64.Decrypt(objStreamReader.ReadLine(), "ENCRYPTION_KEY_PLACEHOLDER")
                objEncrypt64 = Nothing
                objStreamReader.Close()
            End If
            ' Closes the reader for Access and SQL Server; the Oracle and PostgreSQL branches have
            ' already closed it, and closing again has no effect.
            objStreamReader.Close()
        Finally
            ' The Finally disposes the reader even when a read or a conversion throws.
            If Not objStreamReader Is Nothing Then
                objStreamReader.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites Settings.txt with the Access layout GetDBSettings reads: provider, database path,
    ''' protection flag, then the encrypted password only when protected.
    ''' </summary>
    Protected Shared Sub SaveDBSettings(ByVal Provider As String, ByVal DataSource As String, ByVal IsPasswordProtected As Boolean, ByVal password As String)
        Dim strFileName As String = AppDomain.CurrentDomain.BaseDirectory & "\Settings.txt"
        ' FileMode.Truncate empties an existing file and throws if Settings.txt does not exist
        ' yet.
        Dim objFileStream As FileStream = New FileStream(strFileName, FileMode.Truncate, FileAccess.Write)
        Dim objStreamWriter As StreamWriter = New StreamWriter(objFileStream)
        ' After truncation the end of the file is position zero, so writing starts at the top of
        ' the empty file.
        objStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
        objStreamWriter.WriteLine(Provider)
        objStreamWriter.WriteLine(DataSource)
        ' The Boolean is written as "True" or "False", which GetDBSettings converts back with
        ' CType.
        objStreamWriter.WriteLine(IsPasswordProtected)
        ' An unprotected database gets no password line, so the file then has exactly three lines.
        If IsPasswordProtected = True Then
            Dim objEncrypt64 As New Encryption64
            password = Encryption64.Encrypt(password, "ENCRYPTION_KEY_PLACEHOLDER")
            objEncrypt64 = Nothing
            objStreamWriter.WriteLine(password)
        End If
        objStreamWriter.Close()
        objFileStream.Close()
    End Sub

    ''' <summary>
    ''' Overwrites DownloaderSettings.txt with interval, text-file flag, file path, auto-login flag,
    ''' user name and encrypted password, the order GetDownloaderSettings reads. The user name and
    ''' password lines are written even when auto-login is off; the reader skips them in that case.
    ''' </summary>
    Public Shared Sub SaveDownloaderSettings(ByVal DownloadInterval As Integer, ByVal IsDownloadToTextFile As Boolean, ByVal FilePath As String, ByVal IsAutoLoginAndDownload As Boolean, ByVal UserName As String, ByVal password As String)
        Dim strFileName As String = AppDomain.CurrentDomain.BaseDirectory & "\DownloaderSettings.txt"
        ' As with the other save methods, Truncate requires the file to exist already.
        Dim objFileStream As FileStream = New FileStream(strFileName, FileMode.Truncate, FileAccess.Write)
        Dim objStreamWriter As StreamWriter = New StreamWriter(objFileStream)
        objStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
        objStreamWriter.WriteLine(DownloadInterval)
        objStreamWriter.WriteLine(IsDownloadToTextFile)
        objStreamWriter.WriteLine(FilePath)
        objStreamWriter.WriteLine(IsAutoLoginAndDownload)
        objStreamWriter.WriteLine(UserName)
        Dim objEncrypt64 As New Encryption64
        ' The password is encrypted with the same fixed key GetDownloaderSettings decrypts with.
        password = Encryption64.Encrypt(password, "ENCRYPTION_KEY_PLACEHOLDER")
        objEncrypt64 = Nothing
        objStreamWriter.WriteLine(password)
        objStreamWriter.Close()
        objFileStream.Close()
    End Sub


    ''' <summary>
    ''' Reads DownloaderSettings.txt in the order SaveDownloaderSettings writes it, converting each
    ''' line to its type.
    ''' </summary>
    Public Shared Sub GetDownloaderSettings(ByRef DownloadInterval As Integer, ByRef IsDownloadToTextFile As Boolean, ByRef FilePath As String, ByRef IsAutoLoginAndDownload As Boolean, ByRef UserName As String, ByRef password As String)
        Dim objStreamReader As StreamReader
        objStreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "\DownloaderSettings.txt")
        Try
            objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)
            ' CInt throws on a non-numeric interval line, and the Finally then disposes the
            ' reader.
            DownloadInterval = CInt(objStreamReader.ReadLine())
            IsDownloadToTextFile = CBool(objStreamReader.ReadLine())
            FilePath = CStr(objStreamReader.ReadLine())
            ' An empty path falls back to a DeviceLogs folder under the application directory.
            If FilePath = "" Then
                FilePath = My.Application.Info.DirectoryPath + "\DeviceLogs"
            End If
            IsAutoLoginAndDownload = CBool(objStreamReader.ReadLine())
            ' User name and password are read only when auto-login is on; otherwise both come back
            ' as empty strings, whatever the file holds.
            If IsAutoLoginAndDownload = True Then
                UserName = CStr(objStreamReader.ReadLine())
                Dim objEncrypt64 As New Encryption64
                password = Encryption64.Decrypt(objStreamReader.ReadLine(), "ENCRYPTION_KEY_PLACEHOLDER")
                objEncrypt64 = Nothing
            Else
                UserName = ""
                password = ""
            End If
            objStreamReader.Close()
        Finally
            If Not objStreamReader Is Nothing Then
                objStreamReader.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Tries an Access-style connection from caller values and returns an empty string on success
    ''' or the exception message on failure. The test connection is stored in the shared
    ''' objOLEConnection field, replacing whatever it held.
    ''' </summary>
    Public Shared Function TestDB(ByVal Provider As String, ByVal DataSource As String, ByVal IsPasswordProtected As Boolean, ByVal password As String) As String
        Dim strConnString As String
        ' Only "MS Access" is mapped to the Jet provider; any other text is used unchanged as the
        ' provider name.
        Select Case Provider
            Case "MS Access"
                Provider = "Microsoft.Jet.OLEDB.4.0"
        End Select
        ' Same Access string shapes as setupDB, with or without the Jet database password.
        If IsPasswordProtected = True Then
            strConnString = "Provider=" & Provider & ";Data Source=" & DataSource & ";Jet OLEDB:Database password=" & password
        Else
            strConnString = "Provider=" & Provider & ";Data Source=" & DataSource
        End If
        objOLEConnection = New OleDbConnection(strConnString)
        Try
            objOLEConnection.Open()
            ' On success, UnloadDB(True) closes and disposes this test connection and also
            ' disposes the shared command.
            UnloadDB(True)
            Return ""
        Catch ex As Exception
            ' On failure the unopened test connection stays in the shared field, and only the
            ' message is returned.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Overwrites Settings.txt with the SQL Server layout: provider, server, database,
    ''' authentication, user, encrypted password. The password line is written for Windows
    ''' authentication too, so the line count stays the same for GetDBSettings.
    ''' </summary>
    Protected Shared Sub SaveSqlDBSettings(ByVal Provider As String, ByVal Server As String, ByVal Database As String, ByVal Authentication As String, ByVal User As String, ByVal password As String)
        Dim strFileName As String = AppDomain.CurrentDomain.BaseDirectory & "\Settings.txt"
        Dim objFileStream As FileStream = New FileStream(strFileName, FileMode.Truncate, FileAccess.Write)
        Dim objStreamWriter As StreamWriter = New StreamWriter(objFileStream)
        objStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
        objStreamWriter.WriteLine(Provider)
        objStreamWriter.WriteLine(Server)
        objStreamWriter.WriteLine(Database)
        objStreamWriter.WriteLine(Authentication)
        objStreamWriter.WriteLine(User)
        Dim objEncrypt64 As New Encryption64
        password = Encryption64.Encrypt(password, "ENCRYPTION_KEY_PLACEHOLDER")
        objEncrypt64 = Nothing
        objStreamWriter.WriteLine(password)
        objStreamWriter.Close()
        objFileStream.Close()
    End Sub

    ''' <summary>
    ''' Writes the Oracle layout in the file order provider, server, port, service, user, encrypted
    ''' password, which differs from the parameter order; GetDBSettings reads the same file order.
    ''' </summary>
    Protected Shared Sub SaveOracleDBSettings(ByVal Provider As String, ByVal Server As String, ByVal UserName As String, ByVal Password As String, ByVal Port As String, ByVal Service As String)
        Dim strFileName As String = AppDomain.CurrentDomain.BaseDirectory & "\Settings.txt"
        Dim objFileStream As FileStream = New FileStream(strFileName, FileMode.Truncate, FileAccess.Write)
        Dim objStreamWriter As StreamWriter = New StreamWriter(objFileStream)
        objStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
        objStreamWriter.WriteLine(Provider)
        objStreamWriter.WriteLine(Server)
        objStreamWriter.WriteLine(Port)
        objStreamWriter.WriteLine(Service)
        objStreamWriter.WriteLine(UserName)
        Dim objEncrypt64 As New Encryption64
        Password = Encryption64.Encrypt(Password, "ENCRYPTION_KEY_PLACEHOLDER")
        objEncrypt64 = Nothing
        objStreamWriter.WriteLine(Password)
        objStreamWriter.Close()
        objFileStream.Close()
    End Sub

    ''' <summary>
    ''' Writes the PostgreSQL layout in the file order provider, server, user, port, database,
    ''' encrypted password, which differs from the parameter order; GetDBSettings reads the same
    ''' file order.
    ''' </summary>
    Protected Shared Sub SavePostgreSQLDBSettings(ByVal Provider As String, ByVal Server As String, ByVal PortNumber As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String)
        Dim strFileName As String = AppDomain.CurrentDomain.BaseDirectory & "\Settings.txt"
        Dim objFileStream As FileStream = New FileStream(strFileName, FileMode.Truncate, FileAccess.Write)
        Dim objStreamWriter As StreamWriter = New StreamWriter(objFileStream)
        objStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
        objStreamWriter.WriteLine(Provider)
        objStreamWriter.WriteLine(Server)
        objStreamWriter.WriteLine(UserName)
        objStreamWriter.WriteLine(PortNumber)
        objStreamWriter.WriteLine(Database)
        Dim objEncrypt64 As New Encryption64
        Password = Encryption64.Encrypt(Password, "ENCRYPTION_KEY_PLACEHOLDER")
        objEncrypt64 = Nothing
        objStreamWriter.WriteLine(Password)
        objStreamWriter.Close()
        objFileStream.Close()
    End Sub

    ''' <summary>
    ''' Tests SQL Server settings and returns an empty string or the exception message; like TestDB,
    ''' it stores the test connection in the shared field and on success disposes it through
    ''' UnloadDB.
    ''' </summary>
    Public Shared Function TestSqlDB(ByVal Provider As String, ByVal Server As String, ByVal Database As String, ByVal Authentication As String, ByVal User As String, ByVal password As String) As String

        ' The Provider argument is overwritten, so sqloledb is used whatever the caller passes.
        Provider = "sqloledb"
        Dim strConnString As String
        ' Same authentication rule as setupDB, but the string carries no pool settings.
        If Authentication <> "Windows Authentication" Then
            strConnString = "Provider=" & Provider & "; Server=" & Server & ";database=" & Database & ";uid=" & User & ";password=" & password
        Else
            strConnString = "Provider=" & Provider & "; Server=" & Server & ";database=" & Database & ";Integrated Security  = true;Integrated Security  = sspi"
        End If
        objOLEConnection = New OleDbConnection(strConnString)
        Try
            objOLEConnection.Open()
            UnloadDB(True)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Tests Oracle settings with the same descriptor setupDB builds; the result and the handling
    ''' of the shared field match TestSqlDB.
    ''' </summary>
    Public Shared Function TestOracleDB(ByVal Server As String, ByVal UserName As String, ByVal Password As String, ByVal Port As String, ByVal Service As String) As String
        Dim Provider As String = "OraOLEDB.Oracle"
        Dim strHost As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & Server & ")(PORT=" & Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & Service & ")))"
        Dim strConnString As String = "Provider=" & Provider & ";User ID= " & UserName & ";password= " & Password & ";Data Source= " & strHost
        objOLEConnection = New OleDbConnection(strConnString)
        Try
            objOLEConnection.Open()
            UnloadDB(True)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Tests a MySQL server through ODBC using a local connection, leaving the shared OLE DB
    ''' connection untouched; returns an empty string on success or the exception message.
    ''' </summary>
    Public Shared Function TestMySqlDB(ByVal Server As String, ByVal Port As String, ByVal Database As String, ByVal User As String, ByVal password As String) As String
        Dim objOdbcConnection As Odbc.OdbcConnection
        Dim strConnString As String = ""
        objOdbcConnection = New OdbcConnection()
        ' Requires an ODBC driver registered under the exact name "MySQL ODBC 5.1 Driver"; the
        ' port goes in its own Port keyword.
        strConnString = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" & Server & ";Port=" & Port & ";DATABASE=" & Database & ";UID=" & User & ";PASSWORD=" & password & ";"
        objOdbcConnection.ConnectionString = strConnString
        Try
            objOdbcConnection.Open()
            objOdbcConnection.Close()
            objOdbcConnection.Dispose()
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Tests PostgreSQL settings. Unlike the other OLE DB tests, on success it closes the
    ''' connection without disposing it, and it returns the empty string after the Try.
    ''' </summary>
    Public Shared Function TestPostgreSQLDB(ByVal Server As String, ByVal PortNumber As String, ByVal DatabaseName As String, ByVal UserName As String, ByVal Password As String) As String

        Dim strConnString As String = ""

        ' The shared field is first replaced by a connection with an empty string; the real string
        ' is assigned below while the connection is still closed.
        objOLEConnection = New OleDbConnection(strConnString)

        ' Same PGNP.1 layout as setupDB, with the port inside Extended Properties.
        strConnString = "Provider=PGNP.1" + ";Data Source=" & Server + ";Initial Catalog=" & DatabaseName + ";User ID=" & UserName + ";Password=" & Password + ";Extended Properties=" + """" + "PORT=" & PortNumber & """"
        objOLEConnection.ConnectionString = strConnString
        Try
            objOLEConnection.Open()
            ' The closed test connection stays in the shared field.
            objOLEConnection.Close()
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function
#End Region

    ''' <summary>
    ''' Rewrites Access-style SQL for the provider of the shared connection, not the provider of the
    ''' command's own connection. SQL Server, Oracle and PostgreSQL get '#' date delimiters turned into quotes.
    ''' Oracle and PostgreSQL get two more rewrites: an empty literal '' becomes a single space ' ',
    ''' and the string concatenation 'del_'+ becomes 'del_' ||. For example, "SET Name='del_'+Name"
    ''' becomes "SET Name='del_' ||Name". Access text passes through unchanged.
    ''' </summary>
    Private Shared Function RefineQuery(ByVal SQLString As String) As String
        ' Provider values are compared exactly against the strings setupDB and the Test functions
        ' put into connection strings. ReplaceHashAfterWhere changes '#' only from the first
        ' "where" onward, so a '#' earlier in the statement is kept.
        If objOLEConnection.Provider = "sqloledb" Or objOLEConnection.Provider = "OraOLEDB.Oracle" Or objOLEConnection.Provider = "PGNP.1" Then
            SQLString = ReplaceHashAfterWhere(SQLString)
        End If
        If objOLEConnection.Provider = "OraOLEDB.Oracle" Or objOLEConnection.Provider = "PGNP.1" Then
            SQLString = SQLString.Replace("''", "' '")
            SQLString = SQLString.Replace("'del_'+", "'del_' |" + "|")
        End If
        Return SQLString
    End Function

    ''' <summary>
    ''' Replaces every '#' with a single quote in the text from the first "where" on, leaving
    ''' everything before it as it is. For example "SELECT * FROM T WHERE D = #x#" becomes "SELECT *
    ''' FROM T WHERE D = 'x'". Text without "where" is returned unchanged.
    ''' </summary>
    Public Shared Function ReplaceHashAfterWhere(ByVal str As String) As String
        Dim strNew As String = ""
        Dim iPosition As Integer = 0
        ' The search runs on lowercased text, so WHERE, Where and where all match, as does "where"
        ' inside a longer word such as a column name.
        iPosition = str.ToLower.IndexOf("where")
        Dim strLeft As String = ""
        Dim strRight As String = ""
        If iPosition > -1 Then
            strLeft = str.Substring(0, iPosition)
            ' The length is everything after strLeft, so strRight runs from "where" to the end of
            ' the string.
            strRight = str.Substring(iPosition, str.Length - strLeft.Length)
            strNew = strLeft & strRight.Replace("#", "'")
        Else
            strNew = str
        End If
        Return strNew
    End Function

    ''' <summary>
    ''' Shared by the four My* helpers, so only one of them at a time prepares and runs a command on
    ''' the shared connection.
    ''' </summary>
    Public Shared lock As New System.Object
    ''' <summary>
    ''' Rewrites the caller's SQL for the active provider, sets it to text, binds it to the shared
    ''' connection and runs it, then disposes the command. The shared connection must already be
    ''' open, as setupDB leaves it.
    ''' </summary>
    Public Shared Sub MyExecuteNonQuery(ByVal objOleDbCommand As OleDbCommand)
        SyncLock lock
            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.Connection = objOLEConnection
            ' A CommandTimeout of 0 makes the command wait without limit instead of timing out.
            objOleDbCommand.CommandTimeout = 0
            objOleDbCommand.ExecuteNonQuery()
            ' The caller's command is disposed here; if ExecuteNonQuery throws, this line is
            ' skipped and the exception reaches the caller once the lock is released.
            objOleDbCommand.Dispose()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same preparation as MyExecuteNonQuery, but returns the open reader. The lock is released on
    ''' return while the reader is still open on the shared connection; the caller owns the reader
    ''' and must close it.
    ''' </summary>
    Public Shared Function MyExecuteReader(ByVal objOleDbCommand As OleDbCommand) As OleDbDataReader
        SyncLock lock
            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.Connection = objOLEConnection
            objOleDbCommand.CommandTimeout = 0
            ' Assigning to the function name sets the return value without leaving the function,
            ' so the Dispose below still runs before the reader is handed back.
            MyExecuteReader = objOleDbCommand.ExecuteReader()
            objOleDbCommand.Dispose()
        End SyncLock
    End Function

    ''' <summary>
    ''' Same preparation, then a new data adapter fills the caller's DataSet from the command, and
    ''' the command is disposed.
    ''' </summary>
    Public Shared Sub MyFill(ByVal objOleDbCommand As OleDbCommand, ByRef DSSet As DataSet)
        SyncLock lock
            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.Connection = objOLEConnection
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.CommandTimeout = 0
            Dim objOleDbDataAdapter As New OleDbDataAdapter
            objOleDbDataAdapter.SelectCommand = objOleDbCommand
            ' Fill opens the shared connection if it is closed and closes it again afterwards, so
            ' this helper also works before setupDB has opened it; results go into a table named
            ' Table when the DataSet has none.
            objOleDbDataAdapter.Fill(DSSet)
            objOleDbCommand.Dispose()
        End SyncLock
    End Sub
    ''' <summary>
    ''' Like MyFill but fills a DataTable. It neither sets CommandType nor disposes the command, so
    ''' the command type stays as the caller set it and the command is still usable afterwards.
    ''' </summary>
    Public Shared Sub MyTableFill(ByVal objOleDbCommand As OleDbCommand, ByRef objDataTable As DataTable)
        SyncLock lock
            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.Connection = objOLEConnection
            ' Zero timeout here as well, so the fill waits as long as the query takes.
            objOleDbCommand.CommandTimeout = 0
            Dim objOleDbDataAdapter As New OleDbDataAdapter
            objOleDbDataAdapter.SelectCommand = objOleDbCommand
            objOleDbDataAdapter.Fill(objDataTable)
        End SyncLock
    End Sub
End Class
