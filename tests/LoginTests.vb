Imports System.Text.RegularExpressions

''' <summary>Log in: Default.aspx checks the captcha, the name and password, then the evaluation period.</summary>
Public Class LoginTests

    <Fact>
    Public Sub Login_Administrator_GoesThroughEvaluationPeriodToMainMenu()
        Dim browser As New Browser

        browser.Login("admin", "admin")

        ' A database without a licence key runs the program's own evaluation period (up to 7 days).
        Dim days = Regex.Match(browser.LastUrl, "EvalutionPeriod\.aspx\?Diff=(\d+)$")
        Assert.True(days.Success, browser.LastUrl)
        Assert.InRange(CInt(days.Groups(1).Value), 1, 7)
        Assert.Contains(">" & days.Groups(1).Value & "</span> day(s) left", browser.Html)
        Assert.False(IsDBNull(Site.Scalar("select LiecenceKey from torrania_MasterSettings")), "the evaluation start is stored")

        browser.Get("/" & Regex.Match(browser.Html, "<a href=""(Main\.aspx)""").Groups(1).Value)
        Assert.EndsWith("/Main.aspx", browser.LastUrl)
        Assert.Contains("LogOff.aspx", browser.Html)
    End Sub

    ''' <summary>Each refusal shows its message and leaves the visitor without a session (Main.aspx sends them back).</summary>
    <Theory>
    <InlineData("", "admin", Nothing, "Please Enter Login Name")>
    <InlineData("admin", "", Nothing, "Please Enter Password")>
    <InlineData("admin", "wrong", Nothing, "Invalid UserName or Password")>
    <InlineData("admin", "admin", "WRONG", "Invalid Code")>
    Public Sub Login_Refused_ShowsMessageAndGivesNoSession(user As String, password As String, code As String, message As String)
        Dim browser As New Browser

        browser.Login(user, password, code)

        Assert.EndsWith("/Default.aspx", browser.LastUrl)
        Assert.Matches("id=""lbl_InValidError""[^>]*>[^<]*" & message, browser.Html)
        browser.Get("/Main.aspx")
        Assert.EndsWith("/Default.aspx", browser.LastUrl)
    End Sub
End Class
