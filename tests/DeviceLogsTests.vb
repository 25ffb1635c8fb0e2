Imports System.Linq
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>Device logs (Manage/EmployeeDeviceLogs.aspx): list and filter punches, edit a manual entry, delete a log.</summary>
Public Class DeviceLogsTests

    ''' <summary>
    ''' The page every test here opens; OpenPage requests it after logging in, and
    ''' LoggedOut_IsSentToTheLoginPage requests it without a login.
    ''' </summary>
    Private Const Page As String = "/Manage/EmployeeDeviceLogs.aspx"

    ''' <summary>A device and an employee of the given company with a log at each time; returns the
    ''' employee's code in the device, the device id and the log ids in the order given.</summary>
    Private Shared Function AddLogs(ByRef deviceId As Integer, ByRef logIds As List(Of Integer), companyId As Integer, ParamArray times() As String) As String
        ' One generated name serves as employee name, code and code in device, and each log stores
        ' it as UserId, which is how GridRows later picks this employee's rows out of the whole
        ' grid.
        Dim code As String = Site.NewName("U")
        ' The same generated name fills the full name, short name and serial number, so the grid's
        ' DeviceSName can be checked against this row.
        deviceId = Site.Scalar("insert into torrania_Devices (DeviceFName, DeviceSName, SerialNumber) values (@p1, @p1, @p1) returning DeviceId", Site.NewName("D"))
        Site.Execute("insert into torrania_Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, CompanyId) values (@p1, @p1, @p1, @p2)", code, companyId)
        logIds = New List(Of Integer)
        For Each t As String In times
            ' The database casts each time string to a timestamp, and every log gets direction
            ' 'in' and work code '0'. Ids are appended in argument order and not by time, so
            ' callers index them by the position of the time they passed.
            logIds.Add(Site.Scalar("insert into torrania_DeviceLogs (DeviceId, LogDate, UserId, Direction, WorkCode) values (@p1, @p2::timestamp, @p3, 'in', '0') returning DeviceLogId", deviceId, t, code))
        Next
        Return code
    End Function

    ''' <summary>A user who is not an administrator, of company 1, with the given permissions; password "pw".</summary>
    Private Shared Function AddUser(ParamArray permissions() As String) As String
        Dim login As String = Site.NewName("user")
        ' Only the login name and the password are set, the password as an upper-case MD5 hex
        ' digest computed by the database, so every other column keeps its default.
        Dim id As Integer = Site.Scalar("insert into torrania_Users (LoginName, LoginPassword) values (@p1, upper(md5('pw'))) returning UserId", login)
        ' Links the user to company 1 only, which is why LogsOfAnotherCompanysEmployees expects
        ' this user to see none of another company's logs.
        Site.Execute("insert into torrania_UserCompanies values (@p1, 1)", id)
        For Each p As String In permissions
            ' A permission name that matches no row of torrania_Permissions inserts nothing and
            ' raises no error.
            Site.Execute("insert into torrania_UserPermissions select @p1, PermissionId from torrania_Permissions where Permission = @p2", id, p)
        Next
        Return login
    End Function

    ''' <summary>
    ''' Defaults to the admin account; the permission tests pass a user made by AddUser and its
    ''' password instead.
    ''' </summary>
    Private Shared Function OpenPage(Optional user As String = "admin", Optional password As String = "admin") As Browser
        Dim b As New Browser
        b.Login(user, password)
        b.Get(Page)
        Return b
    End Function

    ''' <summary>The grid's rows (of one employee, by code in device, when given), in the order shown.</summary>
    Private Shared Function GridRows(b As Browser, Optional code As String = Nothing) As List(Of Dictionary(Of String, String))
        Dim result As New List(Of Dictionary(Of String, String))
        ' Each grid row carries its record in an HTML-escaped data-record attribute, so the
        ' attribute is matched first and decoded before its fields are read.
        For Each m As Match In Regex.Matches(b.Html, "data-record=""([^""]*)""")
            Dim record As New Dictionary(Of String, String)
            ' Only string pairs of the form "key":"value" are captured: a value containing a quote
            ' or a non-string value is skipped, and a repeated key keeps its last value.
            For Each f As Match In Regex.Matches(WebUtility.HtmlDecode(m.Groups(1).Value), """(\w+)"":""([^""]*)""")
                record(f.Groups(1).Value) = f.Groups(2).Value
            Next
            ' When a code is given, a record without a UserId field throws KeyNotFoundException
            ' instead of being skipped.
            If code Is Nothing OrElse record("UserId") = code Then result.Add(record)
        Next
        Return result
    End Function

    Private Shared Function Message(b As Browser) As String
        ' Reads the text of the first grid-message element and HTML-decodes it; when the page has
        ' no such element, the failed match gives an empty string.
        Return WebUtility.HtmlDecode(Regex.Match(b.Html, "class=""grid-message"">([^<]*)<").Groups(1).Value)
    End Function

    Private Shared Function Options(b As Browser, name As String) As List(Of String)
        Dim list As New List(Of String)
        ' The select is matched lazily up to its first closing tag, with Singleline so the options
        ' may span lines; the name goes into the pattern as it stands, so the names passed here
        ' are plain words.
        Dim s = Regex.Match(b.Html, "<select[^>]*name=""" & name & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        For Each o As Match In Regex.Matches(s.Groups(1).Value, "<option[^>]*value=""([^""]*)""")
            list.Add(o.Groups(1).Value)
        Next
        Return list
    End Function

    ''' <summary>The edit form's Save, as the page's openLog fills it for a log and the user changes it.</summary>
    Private Shared Function Save(b As Browser, logId As Integer, code As String, day As String, hour As String, minute As String) As String
        ' Raises the grid's Update event with every field of the edit form,
        ' hdn_EmployeeManulEntryId naming the log being edited. Year 2024, month 02, direction
        ' out, device 2 and work code 0 are fixed, so only day, hour and minute differ between
        ' tests.
        Return b.PostBack(New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "Dg_EmployeeLogRecords"}, {"__EVENTARGUMENT", "Update"},
            {"hdn_EmployeeManulEntryId", logId.ToString()}, {"txt_EmployeeName", code}, {"txt_EmployeeCode", code},
            {"drp_Year", "2024"}, {"drp_Month", "02"}, {"drp_Day", day}, {"drp_Hour", hour}, {"drp_Minuts", minute},
            {"drp_Direcion", "out"}, {"drp_DeviceName", "2"}, {"drp_WorkCode", "0"}})
    End Function

    Private Shared Function Delete(b As Browser, code As String, logId As Integer) As String
        ' The Delete event takes the row's position in the grid (its _index field), not the log
        ' id, so the row is looked up first; Find returns Nothing when the log is not shown, and
        ' reading its field then throws.
        Dim index As String = GridRows(b, code).Find(Function(r) r("DeviceLogId") = logId.ToString())("_index")
        Return b.PostBack(New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "Dg_EmployeeLogRecords"}, {"__EVENTARGUMENT", "Delete:" & index}, {"hdn_EmployeeManulEntryId", logId.ToString()}})
    End Function

    ' ---- Jobs ----

    <Fact>
    Public Sub List_ShowsLogsNewestFirst_WithTheListsFilled()
        ' Makes sure work code '0', the one AddLogs gives each log, exists, since the test later
        ' expects it among the drp_WorkCode options; on conflict do nothing keeps the insert
        ' harmless when it is already there.
        Site.Execute("insert into WorkCodes values ('0', 'None') on conflict do nothing")
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        Dim code = AddLogs(deviceId, ids, 1, "2024-01-05 08:00", "2024-01-06 09:30", "2024-01-05 17:45")

        Dim b = OpenPage()

        Dim rows = GridRows(b, code)
        ' Newest first: the times were day 5 08:00, day 6 09:30 and day 5 17:45, so the expected
        ' order is ids(1), then ids(2), then ids(0).
        Assert.Equal({ids(1), ids(2), ids(0)}, rows.Select(Function(r) CInt(r("DeviceLogId"))))
        Assert.Equal("2024-01-06 09:30:00", rows(0)("LogDate"))
        Assert.Equal(Site.Scalar("select DeviceSName from torrania_Devices where DeviceId=@p1", deviceId), rows(0)("DeviceSName"))
        Assert.Equal({"in", "0", code}, {rows(0)("Direction"), rows(0)("WorkCode"), rows(0)("EmployeeCode")})
        Dim devices = Options(b, "drp_FilterDevice")
        ' The device filter's first option is the value 0, the one the filter test posts to show
        ' every device.
        Assert.Equal("0", devices(0))
        Assert.Contains(deviceId.ToString(), devices)
        ' The edit form's device list must hold exactly the values 1 and 2; they are sorted here
        ' because their order on the page is not checked.
        Assert.Equal({"1", "2"}, Options(b, "drp_DeviceName").OrderBy(Function(v) v))
        Assert.Contains("0", Options(b, "drp_WorkCode"))
        ' Hours, minutes, days and months must list their full ranges of 24, 60, 31 and 12; the
        ' year list only has to include the current year.
        Assert.Equal(24, Options(b, "drp_Hour").Count)
        Assert.Equal(60, Options(b, "drp_Minuts").Count)
        Assert.Equal(31, Options(b, "drp_Day").Count)
        Assert.Equal(12, Options(b, "drp_Month").Count)
        Assert.Contains(Now.Year.ToString(), Options(b, "drp_Year"))
    End Sub

    <Fact>
    Public Sub Filter_ByDevice_ShowsOnlyItsLogs_AndAllShowsEveryLog()
        Dim deviceA As Integer, deviceB As Integer, idsA As List(Of Integer) = Nothing, idsB As List(Of Integer) = Nothing
        Dim codeA = AddLogs(deviceA, idsA, 1, "2024-01-07 08:00")
        Dim codeB = AddLogs(deviceB, idsB, 1, "2024-01-07 08:00")
        Dim b = OpenPage()

        ' Posts with the filter drop-down as the event target and device A's id as its value.
        b.PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", "drp_FilterDevice"}, {"drp_FilterDevice", deviceA.ToString()}})
        Assert.Single(GridRows(b, codeA))
        Assert.Empty(GridRows(b, codeB))
        ' This checks every row on the page, including those of other tests, not only this test's
        ' rows: each one must belong to device A.
        Assert.All(GridRows(b), Sub(r) Assert.Equal(deviceA.ToString(), r("DeviceId")))

        ' The value 0 removes the filter, so both employees' logs come back.
        b.PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", "drp_FilterDevice"}, {"drp_FilterDevice", "0"}})
        Assert.Single(GridRows(b, codeA))
        Assert.Single(GridRows(b, codeB))
    End Sub

    <Fact>
    Public Sub Edit_ChangesTheLog()
        Site.Execute("insert into WorkCodes values ('0', 'None') on conflict do nothing")
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        Dim code = AddLogs(deviceId, ids, 1, "2024-02-10 08:00")
        Dim b = OpenPage()

        ' Moves the log to day 11 at 09:15; Save also sets direction out and device 2.
        Save(b, ids(0), code, "11", "09", "15")

        Assert.Equal("Manual Entry Updated Successfully.", Message(b))
        Dim row = Site.Rows("select DeviceId, LogDate, Direction, WorkCode from torrania_DeviceLogs where DeviceLogId=@p1", ids(0)).Rows(0)
        ' The stored row must reflect every posted field; the date is formatted explicitly so the
        ' check does not depend on the culture's date format.
        Assert.Equal({"2", "2024-02-11 09:15:00", "out", "0"}, {row(0).ToString(), CDate(row(1)).ToString("yyyy-MM-dd HH:mm:ss"), row(2), row(3)})
        Dim shown = GridRows(b, code).Single()
        ' The grid shows device 2 under the short name ManualOut.
        Assert.Equal({"2024-02-11 09:15:00", "ManualOut", "out"}, {shown("LogDate"), shown("DeviceSName"), shown("Direction")})
    End Sub

    <Fact>
    Public Sub Delete_WithDeleteLogRecords_RemovesTheLog()
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        Dim code = AddLogs(deviceId, ids, 1, "2024-03-01 08:00", "2024-03-01 17:00")
        ' A user without admin rights who holds both permissions, so the delete succeeds through
        ' DeleteLogRecords alone.
        Dim b = OpenPage(AddUser("ViewLogRecords", "DeleteLogRecords"), "pw")

        Delete(b, code, ids(0))

        ' This message is trimmed before comparing, unlike the other message checks.
        Assert.Equal("Device Log Deleted Successfully.", Message(b).Trim())
        Assert.Equal(0L, Site.Scalar("select count(*) from torrania_DeviceLogs where DeviceLogId=@p1", ids(0)))
        ' Only the employee's second log is left in the grid.
        Assert.Equal({ids(1).ToString()}, GridRows(b, code).Select(Function(r) r("DeviceLogId")))
    End Sub

    ' ---- Rules: time validation and duplicate punch ----

    <Fact>
    Public Sub Edit_InvalidTime_IsRefused_AndChangesNothing()
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        Dim code = AddLogs(deviceId, ids, 1, "2024-02-12 08:00")
        Dim b = OpenPage()

        ' Day 30 does not exist in the month Save posts (02), so the time is invalid.
        Save(b, ids(0), code, "30", "09", "15")

        Assert.Equal("Please enter valid DateTime", Message(b))
        ' The log keeps the time AddLogs gave it.
        Assert.Equal(New Date(2024, 2, 12, 8, 0, 0), Site.Scalar("select LogDate from torrania_DeviceLogs where DeviceLogId=@p1", ids(0)))
    End Sub

    <Fact>
    Public Sub Edit_DuplicatePunch_IsRefused_AndChangesNothing_ButTheLogsOwnTimeIsNoDuplicate()
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        Dim code = AddLogs(deviceId, ids, 1, "2024-02-13 08:00", "2024-02-13 17:30")
        Dim b = OpenPage()

        ' Moving the first log onto the second log's exact time is refused.
        Save(b, ids(0), code, "13", "17", "30")
        Assert.Equal("Duplicate entry", Message(b))
        Assert.Equal(New Date(2024, 2, 13, 8, 0, 0), Site.Scalar("select LogDate from torrania_DeviceLogs where DeviceLogId=@p1", ids(0)))

        ' Saving the second log at its own time is not a duplicate; the direction changing to out
        ' proves the update ran.
        Save(b, ids(1), code, "13", "17", "30")
        Assert.Equal("Manual Entry Updated Successfully.", Message(b))
        Assert.Equal("out", Site.Scalar("select Direction from torrania_DeviceLogs where DeviceLogId=@p1", ids(1)))
    End Sub

    ' ---- Rules: permissions and companies ----

    <Fact>
    Public Sub WithoutDeleteLogRecords_DeleteColumnIsHidden_AndADeleteIsRefused()
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        Dim code = AddLogs(deviceId, ids, 1, "2024-03-02 08:00")
        Dim b = OpenPage(AddUser("ViewLogRecords"), "pw")
        Assert.Single(GridRows(b, code))
        ' The Delete link is not rendered, yet the next step posts the Delete event anyway, so the
        ' refusal is checked on the server side as well.
        Assert.DoesNotContain(">Delete</a>", b.Html)

        Delete(b, code, ids(0))

        Assert.Equal("You do not have permission to delete log records.", Message(b))
        ' count(*) comes back as a 64-bit value, hence 1L; the log is still there.
        Assert.Equal(1L, Site.Scalar("select count(*) from torrania_DeviceLogs where DeviceLogId=@p1", ids(0)))
    End Sub

    <Fact>
    Public Sub WithoutViewLogRecords_IsSentToUserPermissions()
        Dim b = OpenPage(AddUser("DeleteLogRecords"), "pw")
        Assert.EndsWith("/UserPermissions.aspx", b.LastUrl)
    End Sub

    <Fact>
    Public Sub LoggedOut_IsSentToTheLoginPage()
        Dim b As New Browser
        b.Get(Page)
        ' The logged-out page sends the browser on by a location.href script, not a redirect, so
        ' the target is read from the script and resolved against the page's address.
        Dim target = Regex.Match(b.Html, "location\.href='([^']*)'").Groups(1).Value
        Assert.Equal(BaseUrl & "/Default.aspx", New Uri(New Uri(b.LastUrl), target).ToString())
    End Sub

    <Fact>
    Public Sub LogsOfAnotherCompanysEmployees_AreNotListed()
        ' A second company; AddUser links its user only to company 1.
        Dim company As Integer = Site.Scalar("insert into torrania_Companies (CompanyFName, CompanySName) values ('Other', 'Other') returning CompanyId")
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        Dim code = AddLogs(deviceId, ids, company, "2024-03-03 08:00")
        Dim b = OpenPage(AddUser("ViewLogRecords"), "pw")
        Assert.Empty(GridRows(b, code))
    End Sub

    <Fact>
    Public Sub LogRecordsView_ListsALogWithItsDevice()
        Dim deviceId As Integer, ids As List(Of Integer) = Nothing
        AddLogs(deviceId, ids, 1, "2024-03-04 08:00")
        ' setupviews is called before vw_LogRecords is used; the view's text is then wrapped as a
        ' subquery and filtered by the log id.
        eTimeTrackLiteLibrary.DatabaseConnection.setupviews()
        Assert.Equal(deviceId, Site.Scalar("select DeviceId from (" & eTimeTrackLiteLibrary.DatabaseConnection.vw_LogRecords & ") a where DeviceLogId=@p1", ids(0)))
    End Sub
End Class
