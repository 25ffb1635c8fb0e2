Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage

''' <summary>
''' Device users (Manage/DeviceUsers.aspx) and Upload users (Manage/UploadUsersToDevice.aspx): the grid of
''' users, and the commands the pages queue, as /iclock/getrequest then hands them to the device.
''' </summary>
Public Class DeviceUsersTests

    ''' <summary>An employee with the given card, password and group; returns its code in the device.</summary>
    Private Shared Function AddEmployee(ByRef id As Integer, Optional card As String = Nothing, Optional password As String = Nothing, Optional group As String = "1") As String
        Dim code As String = Site.NewName("U")
        ' The code fills EmployeeCode, EmployeeCodeInDevice and StringCode; a missing card or
        ' password is stored as a single space, not null.
        id = CInt(Site.Scalar("insert into torrania_Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, StringCode, NumericCode, Status, EmployeeRFIDNumber, EmployeeDevicePassword, EmployeeDeviceGroup) " &
            "values (@p1, @p2, @p2, @p2, '1', 'Working', @p3, @p4, @p5) returning EmployeeId", "Name " & code, code, If(card, " "), If(password, " "), group))
        Return code
    End Function

    Private Shared Sub AddFingerprint(employeeId As Integer, fid As Integer, template As String)
        ' Every fingerprint added here gets version 10; fid becomes the FID of the DATA FP line an
        ' upload queues.
        Site.Execute("insert into torrania_EmployeesBio (EmployeeId, BioType, BioVersion, BioId, Bio) values (@p1, 'Fingerprint', '10', @p2, @p3)", employeeId, fid, template)
    End Sub

    Private Shared Sub AddPunch(serial As String, code As String)
        ' The device users page lists employees by their punches on the device, so a punch is what
        ' puts an employee on that device's page.
        Site.Execute("insert into torrania_DeviceLogs (DeviceId, LogDate, UserId, Direction) values (@p1, now(), @p2, 'in')", DevicePollTests.DeviceId(serial), code)
    End Sub

    ''' <summary>The command lines /iclock/getrequest hands the device, without their "C:id:" prefix.</summary>
    Private Shared Function Polled(serial As String) As String()
        ' Each poll must end with ok; the multiline pattern then keeps every line that starts with
        ' C:id:, in the order handed out.
        Dim answer As String = New Browser().Get("/iclock/getrequest?SN=" & serial)
        Assert.EndsWith("ok" & vbLf, answer)
        Return Regex.Matches(answer, "^C:\d+:(.*)$", RegexOptions.Multiline).Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>The cells of the grid row that shows the employee with this code, the row's check box value first.</summary>
    Private Shared Function GridRow(html As String, code As String) As String()
        ' Rows are matched lazily up to their first closing tr, with Singleline; the first cell is
        ' replaced by the row's Dg_Employees$sel check box value, the value posted to select that
        ' row.
        For Each row As Match In Regex.Matches(html, "<tr data-record=.*?</tr>", RegexOptions.Singleline)
            Dim cells = Regex.Matches(row.Value, "<td>(.*?)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
            ' The code must equal a whole cell, so a code inside a longer cell does not match; if
            ' no row shows it, Nothing is returned.
            If cells.Contains(code) Then
                Return {Regex.Match(row.Value, "name=""Dg_Employees\$sel"" value=""(\d+)""").Groups(1).Value}.Concat(cells.Skip(1)).ToArray()
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>Logs in and opens the device's users page.</summary>
    Private Shared Function OpenDeviceUsers(serial As String) As Browser
        Dim browser As New Browser
        browser.Login()
        ' The page takes both the device id and the serial number from the query string.
        browser.Get("/Manage/DeviceUsers.aspx?DeviceId=" & DevicePollTests.DeviceId(serial) & "&SerialNumber=" & serial)
        Return browser
    End Function

    ' ---- Jobs ----

    <Fact>
    Public Sub DeviceUsers_ListsWhoPunchedOnTheDevice_WithCardPasswordGroupAndFingerprints()
        Dim serial = DevicePollTests.AddDevice(), other = DevicePollTests.AddDevice()
        Dim id1, id2 As Integer
        Dim code1 = AddEmployee(id1, "C77", "P77", "4"), code2 = AddEmployee(id2, "C78")
        AddFingerprint(id1, 0, "T0") : AddFingerprint(id1, 5, "T5")
        AddPunch(serial, code1) : AddPunch(serial, code1) : AddPunch(other, code2)

        Dim html = OpenDeviceUsers(serial).Html

        ' Id, code, name, code in device, company, department, category, card, password, group, fingerprints, faces
        Assert.Equal({"0", id1.ToString(), code1, "Name " & code1, code1, "Default", "Default", "Default", "C77", "****", "4", "2", "0"}, GridRow(html, code1))
        ' code2 punched only on the other device, so it is absent, leaving exactly one row.
        Assert.Null(GridRow(html, code2))
        Assert.Equal(1, Regex.Matches(html, "<tr data-record=").Count)
    End Sub

    <Fact>
    Public Sub DeviceUsers_DeviceWithNoPunches_ShowsAnEmptyGrid()
        Dim browser = OpenDeviceUsers(DevicePollTests.AddDevice())
        ' The grid shows its empty text, while the Change Privilege control still renders.
        Assert.Contains("No records.", browser.Html)
        Assert.DoesNotContain("<tr data-record=", browser.Html)
        Assert.Contains("Change Privilege", browser.Html)
    End Sub

    <Fact>
    Public Sub ChangePrivilege_QueuesTheUserWithTheNewPrivilegeAndStoredPassword()
        Dim serial = DevicePollTests.AddDevice()
        Dim id, noPasswordId As Integer
        Dim code = AddEmployee(id, "C1", "4321", "2"), noPassword = AddEmployee(noPasswordId, "C3")
        AddPunch(serial, code) : AddPunch(serial, noPassword)
        Dim browser = OpenDeviceUsers(serial)

        ' Dg_Employees$sel carries the selected rows' check box values joined by a comma, which is
        ' how two users are selected at once.
        browser.PostBack(New Dictionary(Of String, String) From {{"Dg_Employees$sel", GridRow(browser.Html, code)(0) & "," & GridRow(browser.Html, noPassword)(0)}, {"drp_Privilage", "14"}, {"btn_Save", "Save"}})

        Assert.Contains("alert('Command Added Successfully')", browser.Html)
        ' Commands follow the selection order; the stored password 4321 goes into Passwd, and the
        ' employee stored with a single-space password gets an empty Passwd.
        Assert.Equal({"DATA USER PIN=" & code & vbTab & "Pri=14" & vbTab & "Passwd=4321",
            "DATA USER PIN=" & noPassword & vbTab & "Pri=14" & vbTab & "Passwd="}, Polled(serial))
    End Sub

    <Fact>
    Public Sub UpdateName_QueuesTheUserWithItsNameAndStoredPassword()
        Dim serial = DevicePollTests.AddDevice()
        Dim id, noPasswordId As Integer
        Dim code = AddEmployee(id, "C2", "987", "1"), noPassword = AddEmployee(noPasswordId, "C4")
        AddPunch(serial, code) : AddPunch(serial, noPassword)
        Dim browser = OpenDeviceUsers(serial)

        ' Update name is raised through __EVENTTARGET as a link event, not as a posted button
        ' field.
        browser.PostBack(New Dictionary(Of String, String) From {{"Dg_Employees$sel", GridRow(browser.Html, code)(0) & "," & GridRow(browser.Html, noPassword)(0)}, {"__EVENTTARGET", "lnk_UpdateName"}})

        Assert.Contains("alert('Command Added Successfully')", browser.Html)
        ' Name is the stored employee name, and the password follows the same rule as for
        ' privileges.
        Assert.Equal({"DATA USER PIN=" & code & vbTab & "Name=Name " & code & vbTab & "Passwd=987",
            "DATA USER PIN=" & noPassword & vbTab & "Name=Name " & noPassword & vbTab & "Passwd="}, Polled(serial))
    End Sub

    <Fact>
    Public Sub DeleteFromDevice_QueuesADeleteOfEachSelectedUser()
        Dim serial = DevicePollTests.AddDevice()
        Dim id1, id2, id3 As Integer
        Dim code1 = AddEmployee(id1, "C21"), code2 = AddEmployee(id2, "C22"), code3 = AddEmployee(id3, "C23")
        AddPunch(serial, code1) : AddPunch(serial, code2) : AddPunch(serial, code3)
        Dim browser = OpenDeviceUsers(serial)

        ' btn_DelYes confirms the delete; only the first and third rows are selected.
        browser.PostBack(New Dictionary(Of String, String) From {{"Dg_Employees$sel", GridRow(browser.Html, code1)(0) & "," & GridRow(browser.Html, code3)(0)}, {"btn_DelYes", "Yes"}})

        Assert.Contains("Command Added Successfully. Please Restart the Device", browser.Html)
        ' One DEL_USER line for each selected user, and none for code2.
        Assert.Equal({"DATA DEL_USER PIN=" & code1, "DATA DEL_USER PIN=" & code3}, Polled(serial))
    End Sub

    <Fact>
    Public Sub UploadToOtherDevice_QueuesUsersAndTheirFingerprintsForTheChosenDevice()
        Dim serial = DevicePollTests.AddDevice(), target = DevicePollTests.AddDevice()
        Dim id1, id2 As Integer
        Dim code1 = AddEmployee(id1, "C31", "31", "3"), code2 = AddEmployee(id2, "C32", "32", "2")
        AddFingerprint(id1, 0, "TA0") : AddFingerprint(id1, 6, "TA6")
        AddPunch(serial, code1) : AddPunch(serial, code2)
        Dim browser = OpenDeviceUsers(serial)

        ' drp_Device picks the target by device id, so the commands go to that device and not to
        ' the one whose page is open.
        browser.PostBack(New Dictionary(Of String, String) From {{"Dg_Employees$sel", GridRow(browser.Html, code1)(0) & "," & GridRow(browser.Html, code2)(0)},
            {"drp_Device", DevicePollTests.DeviceId(target).ToString()}, {"btn_UploadUsers", "Upload"}})

        Assert.Contains("alert('Command Added Successfully.')", browser.Html)
        ' Each user's USER line comes before its FP lines, one per stored fingerprint in the order
        ' added; code2 has no fingerprints, so it gets only a USER line, and Pri is 0.
        Assert.Equal({
            "DATA USER PIN=" & code1 & vbTab & "Name=Name " & code1 & vbTab & "Pri=0" & vbTab & "Passwd=31" & vbTab & "Card=C31" & vbTab & "Grp=3",
            "DATA FP PIN=" & code1 & vbTab & "FID=0" & vbTab & "TMP=TA0",
            "DATA FP PIN=" & code1 & vbTab & "FID=6" & vbTab & "TMP=TA6",
            "DATA USER PIN=" & code2 & vbTab & "Name=Name " & code2 & vbTab & "Pri=0" & vbTab & "Passwd=32" & vbTab & "Card=C32" & vbTab & "Grp=2"}, Polled(target))
        ' Nothing is queued for the device whose page posted.
        Assert.Empty(Polled(serial))
    End Sub

    ''' <summary>Logs in and opens the upload page for the device.</summary>
    Private Shared Function OpenUploadUsers(serial As String) As Browser
        Dim browser As New Browser
        browser.Login()
        ' The page also takes a DeviceName; the serial is passed as the name.
        browser.Get("/Manage/UploadUsersToDevice.aspx?DeviceId=" & DevicePollTests.DeviceId(serial) & "&SerialNumber=" & serial & "&DeviceName=" & serial)
        Return browser
    End Function

    <Fact>
    Public Sub UploadUsers_QueuesTheSelectedUserWithPasswordCardAndFingerprints()
        Dim serial = DevicePollTests.AddDevice()
        Dim id As Integer
        Dim code = AddEmployee(id, "C41", "41", "5")
        AddFingerprint(id, 3, "TB3")
        Dim browser = OpenUploadUsers(serial)
        ' Skip(1) drops the check box value; the cells match those of DeviceUsers, with one
        ' fingerprint here.
        Assert.Equal({id.ToString(), code, "Name " & code, code, "Default", "Default", "Default", "C41", "****", "5", "1", "0"}, GridRow(browser.Html, code).Skip(1))

        browser.PostBack(New Dictionary(Of String, String) From {{"Dg_Employees$sel", GridRow(browser.Html, code)(0)}, {"btn_Upload", "Upload"}})

        Assert.Contains("alert('Command Added Successfully.')", browser.Html)
        Assert.Equal({
            "DATA USER PIN=" & code & vbTab & "Name=Name " & code & vbTab & "Pri=0" & vbTab & "Passwd=41" & vbTab & "Card=C41" & vbTab & "Grp=5",
            "DATA FP PIN=" & code & vbTab & "FID=3" & vbTab & "TMP=TB3"}, Polled(serial))
    End Sub

    <Fact>
    Public Sub UploadUsers_NobodySelected_QueuesNothing()
        Dim serial = DevicePollTests.AddDevice()
        Dim browser = OpenUploadUsers(serial)
        ' Only the button is posted, with no selection.
        browser.PostBack(New Dictionary(Of String, String) From {{"btn_Upload", "Upload"}})
        ' No alert of any kind appears, neither success nor failure.
        Assert.DoesNotContain("alert(", browser.Html)
        Assert.Empty(Polled(serial))
    End Sub

    ' ---- Rules ----

    <Fact>
    Public Sub UploadUsers_UntickedBoxes_LeavePasswordCardAndFingerprintsOut()
        Dim serial = DevicePollTests.AddDevice()
        Dim id As Integer
        Dim code = AddEmployee(id, "C51", "51", "6")
        AddFingerprint(id, 1, "TC1")
        Dim browser = OpenUploadUsers(serial)

        ' Nothing for chk_Password, chk_Card and chk_FingerPrints stands for unticked boxes.
        browser.PostBack(New Dictionary(Of String, String) From {{"Dg_Employees$sel", GridRow(browser.Html, code)(0)},
            {"chk_Password", Nothing}, {"chk_Card", Nothing}, {"chk_FingerPrints", Nothing}, {"btn_Upload", "Upload"}})

        ' Passwd and Card stay in the line but empty, and no FP line follows even though a
        ' fingerprint is stored.
        Assert.Equal({"DATA USER PIN=" & code & vbTab & "Name=Name " & code & vbTab & "Pri=0" & vbTab & "Passwd=" & vbTab & "Card=" & vbTab & "Grp=6"}, Polled(serial))
    End Sub

    ''' <summary>The privilege and name commands take the password from the stored user found by its code in the device.</summary>
    <Fact>
    Public Sub StoredUser_ByCodeInDevice_GivesGroupCardAndPassword()
        ' Called first because this test goes straight to the library.
        Site.UseDatabase()
        Dim id As Integer
        Dim code = AddEmployee(id, "C61", "6161", "7")
        Dim group = "", card = "", password = ""
        Dim err As New ErrorObj

        ' The results come back through the ByRef group, card and password, in that order.
        EmployeeManagement.GetEmployeeBioInfoByEmployeeDeviceCode(code, group, card, password, err)

        Assert.Equal("", err.Message)
        Assert.Equal({"7", "C61", "6161"}, {group, card, password})
    End Sub

    ''' <summary>With bio details asked for, only employees with a fingerprint, face, card (not 0) or password are listed.</summary>
    <Fact>
    Public Sub EmployeeList_WithBioDetails_LeavesOutEmployeesWithNoneOfThem()
        Site.UseDatabase()
        Dim withFp, withCard, withPassword, withNone, withCard0 As Integer
        ' Five employees, all in group 1: one with a fingerprint, one with a card, one with a
        ' password, one with none, and one whose card is 0.
        AddEmployee(withFp) : AddEmployee(withCard, "C71") : AddEmployee(withPassword, password:="71") : AddEmployee(withNone) : AddEmployee(withCard0, "0")
        AddFingerprint(withFp, 0, "TD0")
        ' The filter limits the query to these five ids, so employees from other tests do not
        ' count.
        Dim filter = "EmployeeId In(" & String.Join(",", withFp, withCard, withPassword, withNone, withCard0) & ")"
        Dim ids = Function(listAll As Boolean)
                      Dim view As New DataView
                      Dim err As New ErrorObj
                      ' The last argument decides the result: True gives the three with bio data,
                      ' leaving out withNone and the card-0 employee, while False gives all five.
                      EmployeeManagement.GetEmployeeBioDetailsWithFilterExperession(view, "1", True, filter, err, listAll)
                      Assert.Equal("", err.Message)
                      ' Ids are sorted so the checks do not depend on the query's row order.
                      Return view.Cast(Of DataRowView)().Select(Function(r) CInt(r("EmployeeId"))).OrderBy(Function(i) i).ToArray()
                  End Function

        Assert.Equal({withFp, withCard, withPassword}, ids(True))
        Assert.Equal({withFp, withCard, withPassword, withNone, withCard0}, ids(False))
    End Sub

    ''' <summary>A device with no punches: its users list is empty, and so is the employee query the page then runs.</summary>
    <Fact>
    Public Sub EmptyDevice_UsersListAndEmployeeQuery_AreEmptyWithoutError()
        Dim serial = DevicePollTests.AddDevice()
        Dim ds As New DataSet
        Dim err As New ErrorObj
        ' The filter and the sort are passed as SQL fragments; the device has no punches, so the
        ' first table is empty.
        DeviceManagement.GetDeviceUsersListByDeviceId(ds, " DeviceId=" & DevicePollTests.DeviceId(serial), err, " asc")
        Assert.Equal("", err.Message)
        Assert.Equal(0, ds.Tables(0).Rows.Count)

        Dim view As New DataView
        ' A filter that is always false must give an empty view and no error.
        EmployeeManagement.GetEmployeeBioDetailsWithFilterExperession(view, "1", True, " 1=0 ", err, True)
        Assert.Equal("", err.Message)
        Assert.Equal(0, view.Count)
    End Sub

    ''' <summary>The employee queries report a failing statement in the error object instead of dropping it.</summary>
    <Fact>
    Public Sub EmployeeQueries_ReportTheirErrors()
        Site.UseDatabase()
        Dim view As New DataView
        Dim err As New ErrorObj
        ' An empty filter leaves the statement invalid, and the database's syntax error text must
        ' reach err.Message.
        EmployeeManagement.GetEmployeeBioDetailsWithFilterExperession(view, "1", True, "", err, True)
        Assert.Contains("syntax error", err.Message)

        ' A fresh ErrorObj, so the second check sees only the second query's error.
        err = New ErrorObj
        ' The unknown column's name must appear in the reported message.
        EmployeeManagement.GetEmployeeBioWithFilterExperession(view, "no_such_column=1", err)
        Assert.Contains("no_such_column", err.Message)
    End Sub
End Class
