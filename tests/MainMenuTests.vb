Imports System.Text.RegularExpressions

''' <summary>Main menu: Main.aspx and the pages it opens; the permission checks of the Manage pages.</summary>
Public Class MainMenuTests

    ''' <summary>
    ''' A new Browser holds no cookies and so no session; the test checks both the redirect's final
    ''' URL and that the login form's name box was rendered.
    ''' </summary>
    <Fact>
    Public Sub Main_WithoutLogin_GoesBackToDefault()
        Dim browser As New Browser
        browser.Get("/Main.aspx")
        Assert.EndsWith("/Default.aspx", browser.LastUrl)
        Assert.Contains("txt_LoginName", browser.Html)
    End Sub

    <Fact>
    Public Sub Main_MenuOpensDevicesLogsAndDatabaseSettings_AndLogOffEndsSession()
        Dim browser As New Browser
        browser.Login()
        browser.Get("/Main.aspx")
        Dim links As New Dictionary(Of String, String)
        ' Maps each link's text to its href; the pattern only takes anchors whose href is the
        ' first attribute and whose text has no inner tags, and a repeated text keeps its last
        ' href.
        For Each m As Match In Regex.Matches(browser.Html, "<a href=""([^""]+)""[^>]*>([^<]+)</a>")
            links(m.Groups(2).Value) = m.Groups(1).Value
        Next

        ' Each entry holds the menu text, the path the page must end on and a pattern for its
        ' title.
        For Each item In {New String() {"Devices", "/Manage/DeviceList.aspx", "<title>\s*Devices"},
                          New String() {"Device Logs", "/Manage/EmployeeDeviceLogs.aspx", "<title>\s*Device logs"},
                          New String() {"Database Settings", "/DatabaseSettings.aspx", "<title>Database settings"}}
            ' The hrefs are relative, so a slash is added; a menu text that is missing throws
            ' KeyNotFoundException here.
            browser.Get("/" & links(item(0)))
            Assert.EndsWith(item(1), browser.LastUrl)
            Assert.Matches(item(2), browser.Html)
        Next

        ' Log off must end the session, so Main.aspx afterwards sends the visitor back to
        ' Default.aspx.
        browser.Get("/" & links("Log off"))
        Assert.EndsWith("/Default.aspx", browser.LastUrl)
        browser.Get("/Main.aspx")
        Assert.EndsWith("/Default.aspx", browser.LastUrl)
    End Sub

    <Fact>
    Public Sub EveryPage_OpensForAdministrator()
        ' A device gives the two device pages a real DeviceId and SerialNumber for their query
        ' strings.
        Dim serial As String = DevicePollTests.AddDevice()
        Dim id = DevicePollTests.DeviceId(serial)
        Dim browser As New Browser
        browser.Login()

        ' Each entry is "path|start of title" and is split on the bar, so neither part may contain
        ' one.
        For Each page In {"/Main.aspx|Main menu", "/Manage/DeviceList.aspx|Devices", "/Manage/EmployeeDeviceLogs.aspx|Device logs",
                          "/Manage/DeviceUsers.aspx?DeviceId=" & id & "&SerialNumber=" & serial & "|Device users",
                          "/Manage/UploadUsersToDevice.aspx?DeviceId=" & id & "&SerialNumber=" & serial & "&DeviceName=" & serial & "|Upload users to device",
                          "/DatabaseSettings.aspx|Database settings", "/AboutUs.aspx|About", "/EvalutionPeriod.aspx?Diff=3|Evaluation period",
                          "/UserPermissions.aspx|No permission", "/Default.aspx|Log in"}
            Dim parts = page.Split("|"c)
            browser.Get(parts(0))
            ' Matching the whole path, query included, shows the page opened without any redirect.
            Assert.EndsWith(parts(0), browser.LastUrl)
            Assert.Matches("<title>\s*" & parts(1), browser.Html)
        Next
    End Sub

    ''' <summary>
    ''' A user without permissions is sent to UserPermissions.aspx by both Manage pages; the
    ''' DeviceManagement permission opens the devices page only.
    ''' </summary>
    <Fact>
    Public Sub ManagePages_WithoutPermission_GoToUserPermissions()
        Dim login As String = Site.NewName("user")
        ' The password is stored as upper-case hex of the MD5 of its UTF-8 bytes, and the login
        ' below succeeds with "secret".
        Dim hash As String = BitConverter.ToString(Security.Cryptography.MD5.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("secret"))).Replace("-", "")
        Dim userId = Site.Scalar("insert into torrania_Users(LoginName, LoginPassword) values(@p1, @p2) returning UserId", login, hash)
        Site.Execute("insert into torrania_UserCompanies(UserId, CompanyId) values(@p1, 1)", userId)
        Dim browser As New Browser
        browser.Login(login, "secret")
        ' Either page means the login was accepted.
        Assert.Matches("EvalutionPeriod\.aspx|Main\.aspx", browser.LastUrl)

        browser.Get("/Manage/DeviceList.aspx")
        Assert.EndsWith("/UserPermissions.aspx", browser.LastUrl)
        browser.Get("/Manage/EmployeeDeviceLogs.aspx")
        Assert.EndsWith("/UserPermissions.aspx", browser.LastUrl)

        ' Only DeviceManagement is granted, looked up by its name.
        Site.Execute("insert into torrania_UserPermissions(UserId, PermissionId) select @p1, PermissionId from torrania_Permissions where Permission='DeviceManagement'", userId)
        ' A fresh Browser logs in again, so its session starts after the grant.
        browser = New Browser
        browser.Login(login, "secret")
        browser.Get("/Manage/DeviceList.aspx")
        Assert.EndsWith("/Manage/DeviceList.aspx", browser.LastUrl)
        ' DeviceManagement does not open the logs page.
        browser.Get("/Manage/EmployeeDeviceLogs.aspx")
        Assert.EndsWith("/UserPermissions.aspx", browser.LastUrl)
    End Sub
End Class
