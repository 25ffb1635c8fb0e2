Imports System.Net
Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage

''' <summary>Devices page (Manage/DeviceList.aspx): list, add, edit, delete devices and queue device commands.</summary>
Public Class DeviceListTests

    ''' <summary>A logged-in administrator on the devices page.</summary>
    Private Shared Function OpenPage() As Browser
        ' Logs in first; the grid and the device menu are reached through an administrator's
        ' session.
        Dim b As New Browser
        b.Login()
        b.Get("/Manage/DeviceList.aspx")
        Return b
    End Function

    ''' <summary>The grid's HTML (its table) on the last page.</summary>
    Private Shared Function Grid(b As Browser) As String
        ' Singleline lets .*? cross line breaks, and the lazy match stops at the first </table>
        ' after the grid's div.
        Return Regex.Match(b.Html, "<div id=""grid_Devices"".*?</table>", RegexOptions.Singleline).Value
    End Function

    ''' <summary>The index of the grid row (the value of its checkbox) that shows the serial number.</summary>
    Private Shared Function RowIndex(b As Browser, serial As String) As String
        ' Each grid row carries its record as HTML-encoded JSON in data-record; once decoded, the
        ' row whose SerialNumber is the serial gives its _index, e.g.
        ' {"_index":"3","SerialNumber":"SN1"} yields "3".
        For Each m As Match In Regex.Matches(b.Html, "data-record=""([^""]*)""")
            Dim record As String = WebUtility.HtmlDecode(m.Groups(1).Value)
            If record.Contains("""SerialNumber"":""" & serial & """") Then Return Regex.Match(record, """_index"":""(\d+)""").Groups(1).Value
        Next
        ' Throwing here stops a test from posting an empty row index when the device is missing
        ' from the grid.
        Throw New Exception("No grid row for " & serial)
    End Function

    ''' <summary>The postback target of the menu link with this text, as the browser's click sends it.</summary>
    Private Shared Function MenuTarget(b As Browser, text As String) As String
        ' Menu links call __doPostBack with the quotes written as &#39;; the target is taken from
        ' the link whose text is exactly this text, and is "" when no such link exists.
        Return Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & Regex.Escape(text) & "<").Groups(1).Value
    End Function

    ''' <summary>Ticks the device's row and clicks the menu link, as the user does.</summary>
    Private Shared Function ClickMenu(serial As String, text As String) As Browser
        ' Opens a fresh page for each click, so the post answers the grid that was just rendered.
        Dim b As Browser = OpenPage()
        ' grid_Devices$sel carries the ticked row's index and __EVENTTARGET the menu link, as the
        ' browser's checkbox and click send them.
        b.PostBack(New Dictionary(Of String, String) From {
            {"grid_Devices$sel", RowIndex(b, serial)}, {"__EVENTTARGET", MenuTarget(b, text)}, {"__EVENTARGUMENT", ""}})
        Return b
    End Function

    ''' <summary>The add/edit form's Save: the fields, the device type in the hidden field the page's saveDevice() fills, and the grid's Insert or Update.</summary>
    Private Shared Function SaveForm(b As Browser, id As Integer, fullName As String, shortName As String, serial As String,
                                     direction As String, type As String) As String
        ' Id 0 means a new device and sends Insert, any other id sends Update; the ShiftType
        ' field's name is read from the page, and the device type is posted both there and in
        ' rbtn_DeviceType.
        Return b.PostBack(New Dictionary(Of String, String) From {
            {"Hdn_DeviceId", id.ToString()}, {"txt_DeviceFName", fullName}, {"txt_DeviceShortName", shortName}, {"txt_SerialNo", serial},
            {"drp_ConnectionType", "Tcp/IP"}, {"txt_IpAddress", "192.168.1.201"}, {"txt_TimeZone", "330"}, {"drp_DeviceDiretion", direction},
            {"rbtn_DeviceType", type}, {Regex.Match(b.Html, "id=""ShiftType"" name=""([^""]+)""").Groups(1).Value, type},
            {"__EVENTTARGET", "grid_Devices"}, {"__EVENTARGUMENT", If(id = 0, "Insert", "Update")}})
    End Function

    ''' <summary>What the device receives when it next polls.</summary>
    Private Shared Function Poll(serial As String) As String
        ' A new browser with no login, standing for the device asking for its next command.
        Return New Browser().Get("/iclock/getrequest?SN=" & serial)
    End Function

    ' ---- The jobs, as the administrator runs them ----

    <Fact>
    Public Sub List_ShowsTheDevicesButNotTheManualEntryDevices()
        ' The helper's device uses its serial as both short name and serial number, with "Test
        ' device " plus the serial as its full name.
        Dim serial As String = DevicePollTests.AddDevice()

        Dim grid As String = DeviceListTests.Grid(OpenPage())

        ' The cells follow the grid's column order; a freshly added device shows 1900-01-01
        ' 00:00:00 in its date column.
        Assert.Contains("<td>Test device " & serial & "</td><td>" & serial & "</td><td>" & serial & "</td><td>inout</td><td>Tcp/IP</td><td>127.0.0.1</td><td>Attendance</td><td>330</td><td>1900-01-01 00:00:00</td>", grid)
        Assert.DoesNotContain("ManualIn", grid)
        Assert.DoesNotContain("ManualOut", grid)
    End Sub

    <Fact>
    Public Sub Add_StoresTheDeviceFromTheForm()
        ' A fresh serial, so the insert cannot run into the duplicate-serial check.
        Dim serial As String = Site.NewName("SN")
        Dim b As Browser = OpenPage()

        ' "Out Device" from the direction dropdown is stored as "out".
        SaveForm(b, 0, "Door " & serial, serial, serial, "Out Device", "Access Control")

        Assert.Contains("Device Added Successfully", b.Html)
        Assert.Contains("<td>" & serial & "</td>", Grid(b))
        Dim row As DataRow = Site.Rows("select * from torrania_Devices where SerialNumber=@p1", serial).Rows(0)
        ' The columns are joined with "|" so that a single assertion shows every stored value.
        Assert.Equal("Door " & serial & "|" & serial & "|out|Tcp/IP|192.168.1.201|330|Access Control",
                     row("DeviceFName") & "|" & row("DeviceSName") & "|" & row("DeviceDirection") & "|" & row("ConnectionType") & "|" & row("IpAddress") & "|" & row("TimeZone") & "|" & row("DeviceType"))
    End Sub

    <Fact>
    Public Sub Edit_UpdatesTheDeviceAndTheDirectionOfItsLogs()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim id As Integer = DevicePollTests.DeviceId(serial)
        ' An "in" log for the device lets the test see whether editing the direction rewrites it.
        Site.Execute("insert into torrania_DeviceLogs(DeviceId, LogDate, UserId, Direction) values(@p1, now(), '1', 'in')", id)
        Dim b As Browser = OpenPage()

        SaveForm(b, id, "Renamed " & serial, "R" & serial, serial, "Out Device", "Access Control")

        Assert.Contains("Device Updated Successfully", b.Html)
        Assert.Contains("<td>Renamed " & serial & "</td>", Grid(b))
        Dim row As DataRow = Site.Rows("select * from torrania_Devices where DeviceId=@p1", id).Rows(0)
        Assert.Equal("Renamed " & serial & "|R" & serial & "|out|Access Control", row("DeviceFName") & "|" & row("DeviceSName") & "|" & row("DeviceDirection") & "|" & row("DeviceType"))
        ' The existing log now carries the device's new direction.
        Assert.Equal("out", Site.Scalar("select Direction from torrania_DeviceLogs where DeviceId=@p1", id))
    End Sub

    <Fact>
    Public Sub Delete_RemovesADeviceWithoutLogs()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim b As Browser = OpenPage()

        ' The grid's Delete link: the page's client function puts the row's DeviceId in Hdn_DeviceId, then the grid posts.
        b.PostBack(New Dictionary(Of String, String) From {
            {"Hdn_DeviceId", DevicePollTests.DeviceId(serial).ToString()}, {"__EVENTTARGET", "grid_Devices"}, {"__EVENTARGUMENT", "Delete:" & RowIndex(b, serial)}})

        Assert.Contains("Device deleted successfully.", b.Html)
        Assert.DoesNotContain(serial, Grid(b))
        ' count(*) comes back as a 64-bit integer, so the expected value is written 0L.
        Assert.Equal(0L, Site.Scalar("select count(*) from torrania_Devices where SerialNumber=@p1", serial))
    End Sub

    <Theory>
    <InlineData("Clear Logs", "CLEAR LOG")>
    <InlineData("Restart Device", "REBOOT")>
    Public Sub MenuCommand_QueuesTheCommandTheDeviceThenReceives(link As String, command As String)
        Dim serial As String = DevicePollTests.AddDevice()

        Dim b As Browser = ClickMenu(serial, link)

        Assert.Contains("Command Added Succesfully.", b.Html)
        ' The poll answer is a line "C:<command id>:<command>" followed by "ok", so the pending
        ' command's id is needed to build it.
        Dim id = Site.Scalar("select DeviceCommandId from torrania_DeviceCommands where SerialNumber=@p1 and Status='Pending'", serial)
        Assert.Equal("C:" & id & ":" & command & vbLf & "ok" & vbLf, Poll(serial))
    End Sub

    <Theory>
    <InlineData("Reset Transaction Stamp", "TransactionStamp")>
    <InlineData("Reset Operation Stamp", "OpStamp")>
    Public Sub ResetStamp_QueuesCheckAndStoresTheStampZero(link As String, stamp As String)
        Dim serial As String = DevicePollTests.AddDevice()
        ' Both stamps are set to 999 so that a reset to "0" is visible.
        Site.Execute("update torrania_Devices set TransactionStamp='999', OpStamp='999' where SerialNumber=@p1", serial)

        ClickMenu(serial, link)

        ' Only the stamp named by the link is checked; both links queue CHECK for the device.
        Assert.Equal("0", Site.Scalar("select " & stamp & " from torrania_Devices where SerialNumber=@p1", serial))
        ' No Status filter is needed, because the new device has only this one command.
        Dim id = Site.Scalar("select DeviceCommandId from torrania_DeviceCommands where SerialNumber=@p1", serial)
        Assert.Equal("C:" & id & ":CHECK" & vbLf & "ok" & vbLf, Poll(serial))
    End Sub

    <Fact>
    Public Sub ClearAdminPrivilege_QueuesTheCommandWithNoText()
        Dim serial As String = DevicePollTests.AddDevice()

        Dim b As Browser = ClickMenu(serial, "Clear Admin Privilege")

        Assert.Contains("Command Added Succesfully.", b.Html)
        Assert.Equal("Pending", Site.Scalar("select Status from torrania_DeviceCommands where SerialNumber=@p1 and Type='Clear Admin Privilege'", serial))
        ' The poll carries only "ok", with no command line, while the queued row stays Pending.
        Assert.Equal("ok", Poll(serial).Trim())
    End Sub

    <Theory>
    <InlineData("Change IP Address", "192.168.7.7", "SET OPTION IPAddress=192.168.7.7")>
    <InlineData("Change Subnet Mask", "255.255.0.0", "SET OPTION NetMask=255.255.0.0")>
    <InlineData("Change Gateway", "192.168.7.1", "SET OPTION GATEIPAddress=192.168.7.1")>
    <InlineData("Change Card Key", "4321", "SET OPTION CardKey=4321")>
    Public Sub ChangeWindow_QueuesTheSettingForTheDevice(link As String, value As String, command As String)
        Dim serial As String = DevicePollTests.AddDevice()
        Dim b As Browser = OpenPage()

        ' The menu link opens the change window with openChange('<setting>'), which puts the setting in hdn_DeviceComm;
        ' the user types the value and clicks Save.
        Dim setting As String = Regex.Match(b.Html, "openChange\('([^']*)'\)"">" & link & "<").Groups(1).Value
        ' All four settings take their value from txt_ChangeIpAddress; btn_SaveChange marks the
        ' window's Save as the button clicked.
        b.PostBack(New Dictionary(Of String, String) From {
            {"grid_Devices$sel", RowIndex(b, serial)}, {"hdn_DeviceComm", setting}, {"txt_ChangeIpAddress", value}, {"btn_SaveChange", "Save"}})

        Assert.Contains("Command Added Succesfully.", b.Html)
        Dim id = Site.Scalar("select DeviceCommandId from torrania_DeviceCommands where SerialNumber=@p1", serial)
        Assert.Equal("C:" & id & ":" & command & vbLf & "ok" & vbLf, Poll(serial))
        Assert.Equal(If(link = "Change IP Address", value, "127.0.0.1"), Site.Scalar("select IpAddress from torrania_Devices where SerialNumber=@p1", serial))
    End Sub

    <Fact>
    Public Sub Command_WithNoDeviceTicked_QueuesNothing()
        DevicePollTests.AddDevice()
        ' Counts commands for all devices, since a post with no ticked row could queue one for any
        ' of them.
        Dim before = Site.Scalar("select count(*) from torrania_DeviceCommands")
        Dim b As Browser = OpenPage()

        ' The post has no grid_Devices$sel key, which stands for no row ticked.
        b.PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", MenuTarget(b, "Restart Device")}, {"__EVENTARGUMENT", ""}})

        Assert.DoesNotContain("Command Added", b.Html)
        Assert.Equal(before, Site.Scalar("select count(*) from torrania_DeviceCommands"))
    End Sub

    <Fact>
    Public Sub UploadUsers_OpensTheUploadPageForTheTickedDevice()
        Dim serial As String = DevicePollTests.AddDevice()

        Dim b As Browser = ClickMenu(serial, "Upload Users")

        ' The page redirects with the device's id, serial number and short name; the short name is
        ' the serial for this device.
        Assert.EndsWith("/Manage/UploadUsersToDevice.aspx?DeviceId=" & DevicePollTests.DeviceId(serial) & "&SerialNumber=" & serial & "&DeviceName=" & serial, b.LastUrl)
    End Sub

    ' ---- The rules the jobs rest on ----

    <Theory>
    <InlineData("", "new", False, "Please Enter Device Full Name.")>
    <InlineData("new", "", False, "Please Enter Device Serial Number.")>
    <InlineData("taken", "new", False, "Device Full Name is Already Exists")>
    <InlineData("new", "taken", False, "Device Serial Number is Already Exists")>
    <InlineData("taken", "taken", True, "")>
    Public Sub ValidateDevice_RefusesAnEmptyOrDuplicateNameOrSerial(fullName As String, serial As String, sameDevice As Boolean, expected As String)
        Dim existing As String = DevicePollTests.AddDevice()
        Dim device As New Device
        ' With sameDevice the device is the existing one, so its own full name and serial are not
        ' counted as duplicates and the expected message is "".
        device.DeviceId = If(sameDevice, DevicePollTests.DeviceId(existing), 0)
        ' "taken" becomes the existing device's full name, "new" a fresh name, and anything else,
        ' here "", is used as given; e.g. ("", "new") expects the full-name message.
        device.DeviceFName = If(fullName = "taken", "Test device " & existing, If(fullName = "new", Site.NewName("Door "), fullName))
        device.DeviceSName = If(sameDevice, existing, Site.NewName("S"))
        device.SerialNumber = If(serial = "taken", existing, If(serial = "new", Site.NewName("SN"), serial))
        device.ConnectionType = "Tcp/IP"
        device.IpAddress = "127.0.0.1"
        device.CommKey = "0"

        Assert.Equal(expected, DeviceManagement.ValidateDevice(device))
    End Sub

    <Fact>
    Public Sub Add_WithADuplicateSerial_ShowsTheMessageAndStoresNothing()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim name As String = Site.NewName("Door ")
        Dim b As Browser = OpenPage()

        ' Only the serial clashes; the full name and short name are fresh, so the serial check is
        ' what refuses it.
        SaveForm(b, 0, name, Site.NewName("S"), serial, "In Device", "Attendance")

        Assert.Contains("Device Serial Number is Already Exists", b.Html)
        Assert.Equal(0L, Site.Scalar("select count(*) from torrania_Devices where DeviceFName=@p1", name))
    End Sub

    <Fact>
    Public Sub Delete_ADeviceWithLogs_IsRefusedWithTheLibraryMessage()
        Dim serial As String = DevicePollTests.AddDevice()
        Dim id As Integer = DevicePollTests.DeviceId(serial)
        ' A single log row for the device is enough for the delete to be refused.
        Site.Execute("insert into torrania_DeviceLogs(DeviceId, LogDate, UserId) values(@p1, now(), '1')", id)
        Dim b As Browser = OpenPage()

        b.PostBack(New Dictionary(Of String, String) From {
            {"Hdn_DeviceId", id.ToString()}, {"__EVENTTARGET", "grid_Devices"}, {"__EVENTARGUMENT", "Delete:" & RowIndex(b, serial)}})

        Assert.Contains("Log records exists for this device.", b.Html)
        Assert.Contains("<td>" & serial & "</td>", Grid(b))
        ' The device row is still there after the refused delete.
        Assert.Equal(1L, Site.Scalar("select count(*) from torrania_Devices where DeviceId=@p1", id))
    End Sub
End Class
