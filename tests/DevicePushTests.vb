Imports System.Data.Odbc
Imports Npgsql
Imports eTimeTrackLiteLibrary.Utilities

''' <summary>
''' Device push: /iclock/cdata hands a device its options and stores the attendance logs, operation logs,
''' users and fingerprints it posts, and copies new logs to the parallel database when one is set up.
''' </summary>
Public Class DevicePushTests

    ''' <summary>Posts the lines as a device does (tab separated fields, LF ended lines); returns the answer.</summary>
    Private Shared Function Push(serial As String, query As String, ParamArray lines() As String) As String
        ' The SN and the extra query string go in the URL and the lines in a text/plain body; the
        ' lines are joined with LF and one more LF ends the last one.
        Return New Browser().Send("POST", "/iclock/cdata?SN=" & serial & "&" & query, String.Join(vbLf, lines) & vbLf, "text/plain")
    End Function

    ''' <summary>An ATTLOG line: PIN, date time, status, verify, work code, reserved.</summary>
    Private Shared Function Punch(pin As String, time As String, status As String, Optional workCode As String = "0") As String
        ' Verify is always 1 and the reserved field 0, so only pin, time, status and work code
        ' vary.
        Return String.Join(vbTab, pin, time, status, "1", workCode, "0")
    End Function

    ''' <summary>A numeric device PIN no other test uses.</summary>
    Private Shared Function NewPin() As String
        ' Folds a fresh Guid's hash into 100000000 to 999999999, always nine digits, so it fits
        ' the int EmpCode column of the parallel copy; for example, a hash of -1234567890 gives
        ' 1234567890 Mod 900000000 = 334567890, plus 100000000 = 434567890.
        Return CStr(Math.Abs(Guid.NewGuid().GetHashCode()) Mod 900000000 + 100000000)
    End Function

    Private Shared Function Logs(pin As String) As DataTable
        ' Ordered by LogDate, so Rows(0) is the earliest punch.
        Return Site.Rows("select DeviceId, LogDate, Direction, c1, WorkCode from torrania_DeviceLogs where UserId=@p1 order by LogDate", pin)
    End Function

    ' ---- The jobs ----

    <Fact>
    Public Sub Options_AnswerTheDeviceStamps_AndTimeZone_AndUpdateLastPing()
        Dim serial As String = DevicePollTests.AddDevice()
        ' Known stamps and a known time zone let the options answer be checked word for word.
        Site.Execute("update torrania_Devices set TransactionStamp='4711', OpStamp='4712', TimeZone='60' where SerialNumber=@p1", serial)

        Dim answer As String = New Browser().Get("/iclock/cdata?SN=" & serial & "&options=all")

        ' Options lines end with CR, not LF; only the start and the end of the answer are checked,
        ' not the lines between.
        Assert.StartsWith("Stamp=4711" & vbCr & "OpStamp=4712" & vbCr & "ErrorDelay=60" & vbCr, answer)
        Assert.EndsWith("Realtime=1" & vbCr & "TimeOut=30" & vbCr & "TimeZone=60" & vbCr, answer)
        Dim lastPing As Date = Site.Scalar("select LastPing from torrania_Devices where SerialNumber=@p1", serial)
        Assert.True(Math.Abs((Now - lastPing).TotalMinutes) < 2, "LastPing " & lastPing)
    End Sub

    <Fact>
    Public Sub AttendanceLogs_AreStored_WithTheNewStamp()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()

        ' The Stamp in the query is what the device reports, and the test expects it saved as the
        ' device's TransactionStamp.
        Dim answer As String = Push(serial, "table=ATTLOG&Stamp=9001",
                                    Punch(pin, "2026-03-02 08:59:00", "0"), Punch(pin, "2026-03-02 17:31:00", "1", "7"))

        Assert.Equal("OK", answer)
        Dim rows = Logs(pin)
        Assert.Equal(2, rows.Rows.Count)
        Assert.Equal(DevicePollTests.DeviceId(serial), rows.Rows(0)("DeviceId"))
        Assert.Equal(New Date(2026, 3, 2, 8, 59, 0), rows.Rows(0)("LogDate"))
        ' Status 0 became in and status 1 became out, because AddDevice makes an inout device.
        Assert.Equal("in", rows.Rows(0)("Direction"))
        Assert.Equal("out", rows.Rows(1)("Direction"))
        Assert.Equal("7", rows.Rows(1)("WorkCode"))
        Assert.Equal("9001", Site.Scalar("select TransactionStamp from torrania_Devices where SerialNumber=@p1", serial))
    End Sub

    <Fact>
    Public Sub OperationLogs_StoreTheLogs_UserPasswordCardGroupAndFingerprints_AndTheNewOpStamp()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()

        ' One OPERLOG body mixes three kinds of tab-separated lines: an OPLOG entry, a USER record
        ' and an FP template.
        Dim answer As String = Push(serial, "table=OPERLOG&OpStamp=9002",
                                    String.Join(vbTab, "OPLOG 6", "0", "2026-03-02 10:00:00", pin, "6", "0", "0"),
                                    String.Join(vbTab, "USER PIN=" & pin, "Name=Asha", "Pri=0", "Passwd=4321", "Card=[0012AB34]", "Grp=2", "TZ=0000000000000000"),
                                    String.Join(vbTab, "FP PIN=" & pin, "FID=6", "Size=512", "Valid=1", "TMP=TEMPLATE6"))

        Assert.Equal("OK", answer)
        ' The OPLOG code 6 is found by the device's serial and the entry's execution time.
        Assert.Equal(6, Site.Scalar("select DeviceOperationLogCode from torrania_DeviceOperationLogs where SerialNumber=@p1 and DeviceOperationLogExecutedOn='2026-03-02 10:00:00'", serial))
        ' The USER line must leave exactly one employee with this pin among the RecordStatus 1
        ' rows, holding its password, card and group.
        Dim employee = Site.Rows("select EmployeeId, EmployeeDevicePassword, EmployeeRFIDNumber, EmployeeDeviceGroup from torrania_Employees where EmployeeCodeInDevice=@p1 and RecordStatus=1", pin)
        Assert.Equal(1, employee.Rows.Count)
        Assert.Equal("4321", employee.Rows(0)("EmployeeDevicePassword"))
        Assert.Equal("[0012AB34]", employee.Rows(0)("EmployeeRFIDNumber"))
        Assert.Equal("2", employee.Rows(0)("EmployeeDeviceGroup"))
        Dim bio = Site.Rows("select BioType, BioVersion, BioId, Bio from torrania_EmployeesBio where EmployeeId=@p1", employee.Rows(0)("EmployeeId"))
        Assert.Equal(1, bio.Rows.Count)
        ' The FP line is stored as a Fingerprint with version 9 and BioId taken from FID; CStr
        ' keeps the check independent of the BioId column's type.
        Assert.Equal(New Object() {"Fingerprint", "9", "6", "TEMPLATE6"}, New Object() {bio.Rows(0)(0), bio.Rows(0)(1), CStr(bio.Rows(0)(2)), bio.Rows(0)(3)})
        Assert.Equal("9002", Site.Scalar("select OpStamp from torrania_Devices where SerialNumber=@p1", serial))
    End Sub

    ''' <summary>The settings row the parallel copy reads (one row; every device request reads it).</summary>
    Private Shared Sub SetParallelDatabase(type As String, port As String, database As String, table As String)
        ' The four name values are the column names of the table ParallelCopyWritesEachNewLogOnce
        ' creates, and the password is stored encrypted with Encryption64.
        Site.Execute("insert into torrania_ParallelDatabaseDetails(DatabaseType, ServerName, Port, DatabaseName, DatabaseUserName, DatabasePassword, TableName, EmployeeCode, LogDate, Direction, WorkCode, IsParallelDatabaseDowload) " &
                     "values(@p1, '127.0.0.1', @p2, @p3, 'etime', @p4, @p5, 'EmpCode', 'PunchTime', 'Direction', 'WorkCode', 1)",
                     type, port, database, Encryption64.Encrypt("etime", "ENCRYPTION_KEY_PLACEHOLDER"), table)
    End Sub

    <Fact>
    Public Sub ParallelCopy_ToPostgreSql_WritesEachNewLogOnce()
        Dim target As New NpgsqlConnectionStringBuilder(Site.ConnectionString)
        ' The target is a separate database on the same PostgreSQL server, named after the test
        ' database with _parallel appended, and created on first use.
        target.Database &= "_parallel"
        If Site.Scalar("select count(1) from pg_database where datname=@p1", target.Database) = 0 Then Site.Execute("create database " & target.Database)
        Using conn As New NpgsqlConnection(target.ConnectionString)
            ' columnTypes completes the create statement: its first word types EmpCode and the
            ' rest adds PunchTime, so each database gets its own integer and date types.
            ParallelCopyWritesEachNewLogOnce(conn, "PostgreSql", "5432", target.Database, "integer, PunchTime timestamp")
        End Using
    End Sub

    <Fact>
    Public Sub ParallelCopy_ToMySqlThroughOdbc_WritesEachNewLogOnce()
        ' Uses the DB_NAME environment variable when it is set, or etimetrack otherwise, reached
        ' through the MySQL ODBC driver.
        Dim database As String = If(Environment.GetEnvironmentVariable("DB_NAME"), "etimetrack")
        Using conn As New OdbcConnection("DRIVER={MySQL ODBC 5.1 Driver};SERVER=127.0.0.1;Port=3306;DATABASE=" & database & ";UID=etime;PASSWORD=etime;")
            ParallelCopyWritesEachNewLogOnce(conn, "My Sql", "3306", database, "int, PunchTime datetime")
        End Using
    End Sub

    ''' <summary>
    ''' Makes a table in the target database, points the parallel database settings at it, pushes two
    ''' punches and one of them again, and checks that the target holds each punch once.
    ''' </summary>
    Private Shared Sub ParallelCopyWritesEachNewLogOnce(conn As Common.DbConnection, type As String, port As String, database As String, columnTypes As String)
        ' Lower-cased because PostgreSQL folds unquoted names to lower case, and the name is used
        ' unquoted in every statement.
        Dim table As String = Site.NewName("attlog_").ToLower()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()
        conn.Open()
        Dim cmd = conn.CreateCommand()
        ' The table exists in the target before the settings row points at it.
        cmd.CommandText = "create table " & table & "(EmpCode " & columnTypes & ", Direction varchar(10), WorkCode int)"
        cmd.ExecuteNonQuery()
        Try
            SetParallelDatabase(type, port, database, table)

            Assert.Equal("OK", Push(serial, "table=ATTLOG&Stamp=9003", Punch(pin, "2026-03-02 08:00:00", "0"), Punch(pin, "2026-03-02 17:00:00", "1", "3")))
            ' Sends the second punch again; the target must not get a second copy of it.
            Assert.Equal("OK", Push(serial, "table=ATTLOG&Stamp=9003", Punch(pin, "2026-03-02 17:00:00", "1", "3")))

            Dim rows As New DataTable
            cmd.CommandText = "select EmpCode, PunchTime, Direction, WorkCode from " & table & " order by PunchTime"
            rows.Load(cmd.ExecuteReader())
            Assert.Equal(2, rows.Rows.Count)
            ' Each row must match in type as well as value: EmpCode as an integer equal to the
            ' pin, direction from the status, and work code as an int.
            Assert.Equal(New Object() {CInt(pin), New Date(2026, 3, 2, 8, 0, 0), "in", 0}, rows.Rows(0).ItemArray)
            Assert.Equal(New Object() {CInt(pin), New Date(2026, 3, 2, 17, 0, 0), "out", 3}, rows.Rows(1).ItemArray)
        Finally
            ' Cleanup runs even when a check fails, so no later push finds the settings pointing
            ' at the dropped table.
            Site.Execute("delete from torrania_ParallelDatabaseDetails")
            cmd.CommandText = "drop table " & table
            cmd.ExecuteNonQuery()
        End Try
    End Sub

    ' ---- Rules: which punches are stored, and how ----

    <Fact>
    Public Sub UnknownSerial_AnswersOk_AndStoresNothing()
        Dim pin As String = NewPin()
        ' An unknown serial still gets OK, yet neither a log nor an employee is created for the
        ' pin.
        Assert.Equal("OK", Push(Site.NewName("SN"), "table=ATTLOG&Stamp=1", Punch(pin, "2026-03-02 08:00:00", "0")))
        Assert.Equal(0, Logs(pin).Rows.Count)
        Assert.Equal(0L, Site.Scalar("select count(1) from torrania_Employees where EmployeeCodeInDevice=@p1", pin))
    End Sub

    <Fact>
    Public Sub DuplicatePunch_IsStoredOnce()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()
        Assert.Equal("OK", Push(serial, "table=ATTLOG&Stamp=1", Punch(pin, "2026-03-02 08:00:00", "0")))
        ' The repeated punch is skipped and the new one stored, 2 rows in all, while the stamp
        ' still moves to the latest value 2.
        Assert.Equal("OK", Push(serial, "table=ATTLOG&Stamp=2", Punch(pin, "2026-03-02 08:00:00", "0"), Punch(pin, "2026-03-02 12:00:00", "1")))
        Assert.Equal(2, Logs(pin).Rows.Count)
        Assert.Equal("2", Site.Scalar("select TransactionStamp from torrania_Devices where SerialNumber=@p1", serial))
    End Sub

    <Fact>
    Public Sub UnknownPin_CreatesOneWorkingEmployeeInTheDefaultCompany()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()
        ' Two punches for one unknown pin must create exactly one employee.
        Push(serial, "table=ATTLOG&Stamp=1", Punch(pin, "2026-03-02 08:00:00", "0"), Punch(pin, "2026-03-02 12:00:00", "1"))
        Dim employee = Site.Rows("select EmployeeName, EmployeeCode, CompanyId, DepartmentId, CategoryId, Status, RecordStatus from torrania_Employees where EmployeeCodeInDevice=@p1", pin)
        Assert.Equal(1, employee.Rows.Count)
        ' Name and code both take the pin; company, department and category are 1.
        Assert.Equal(New Object() {pin, pin, 1, 1, 1, "Working", 1}, employee.Rows(0).ItemArray)
    End Sub

    ''' <summary>The device's own direction wins ("in", "out"); an "inout" device takes it from the status: 0 is in, others out.</summary>
    <Theory>
    <InlineData("inout", "0", "in", "in")>
    <InlineData("inout", "3", "out", "out")>
    <InlineData("out", "0", "out", "in")>
    Public Sub Direction_ComesFromTheDeviceOrTheStatus(deviceDirection As String, status As String, direction As String, c1 As String)
        ' Worked cases: inout with status 0 gives in; inout with status 3 gives out; an out device
        ' with status 0 stores Direction out but c1 in, so c1 follows the status while Direction
        ' follows the device.
        Dim serial As String = DevicePollTests.AddDevice()
        Site.Execute("update torrania_Devices set DeviceDirection=@p1 where SerialNumber=@p2", deviceDirection, serial)
        Dim pin As String = NewPin()
        Push(serial, "table=ATTLOG&Stamp=1", Punch(pin, "2026-03-02 08:00:00", status))
        Dim row = Logs(pin).Rows(0)
        Assert.Equal(New Object() {direction, c1}, New Object() {row("Direction"), row("c1")})
    End Sub

    <Fact>
    Public Sub ParallelCopy_ToAServerThatDoesNotRunHere_KeepsItsError_AndStoresTheLog()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()
        Try
            ' The settings name MS SQL Server on its usual port, where none runs; the push must
            ' still answer OK and store both punches locally.
            SetParallelDatabase("MS SQL Server", "1433", "etime", "attlog")
            Assert.Equal("OK", Push(serial, "table=ATTLOG&Stamp=1", Punch(pin, "2026-03-02 08:00:00", "0"), Punch(pin, "2026-03-02 12:00:00", "1")))
            Assert.Equal(2, Logs(pin).Rows.Count)
        Finally
            Site.Execute("delete from torrania_ParallelDatabaseDetails")
        End Try
    End Sub

    ' ---- Rules: what the operation log does to users ----

    <Fact>
    Public Sub Oplog9_RemovesTheUser()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()
        ' A USER line creates the employee first, so a RecordStatus 1 row exists and its id is
        ' kept.
        Push(serial, "table=OPERLOG&OpStamp=1", String.Join(vbTab, "USER PIN=" & pin, "Name=", "Pri=0", "Passwd=", "Card=", "Grp=1", "TZ=0"))
        Dim id = Site.Scalar("select EmployeeId from torrania_Employees where EmployeeCodeInDevice=@p1 and RecordStatus=1", pin)

        Assert.Equal("OK", Push(serial, "table=OPERLOG&OpStamp=2", String.Join(vbTab, "OPLOG 9", "0", "2026-03-02 10:05:00", pin, "0", "0", "0")))

        Dim employee = Site.Rows("select RecordStatus, EmployeeName, EmployeeCodeInDevice from torrania_Employees where EmployeeId=@p1", id)
        ' After OPLOG 9 the same row has RecordStatus 0, a name of del_ followed by the pin, and
        ' code in device 0.
        Assert.Equal(New Object() {0, "del_" & pin, "0"}, employee.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub Oplog9_ForAPinNotYetKnown_LeavesNoWorkingEmployee()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim pin As String = NewPin()
        ' With no employee yet for the pin, OPLOG 9 still answers OK and leaves no RecordStatus 1
        ' row.
        Assert.Equal("OK", Push(serial, "table=OPERLOG&OpStamp=1", String.Join(vbTab, "OPLOG 9", "0", "2026-03-02 10:05:00", pin, "0", "0", "0")))
        Assert.Equal(0L, Site.Scalar("select count(1) from torrania_Employees where EmployeeCodeInDevice=@p1 and RecordStatus=1", pin))
    End Sub
End Class
