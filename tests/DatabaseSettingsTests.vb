Imports System.IO
Imports System.Linq
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage

''' <summary>
''' Database settings: DatabaseSettings.aspx loads, tests and saves Settings.txt. Tests that save put the
''' file back afterwards (the running site and the other tests read it).
''' </summary>
Public Class DatabaseSettingsTests
    ''' <summary>
    ''' Points four directories up from the test output folder and then into out/site, at the
    ''' Settings.txt the running site reads; tests that save through the page rewrite this file and
    ''' put the old text back in Finally.
    ''' </summary>
    Private Shared ReadOnly SiteSettings As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "out", "site", "Settings.txt"))
    ''' <summary>
    ''' If with two arguments yields the first unless it is Nothing, so the database name falls back
    ''' to "etimetrack" when DB_NAME is unset; an empty DB_NAME is kept as empty.
    ''' </summary>
    Private Shared ReadOnly DbName As String = If(Environment.GetEnvironmentVariable("DB_NAME"), "etimetrack")

    ''' <summary>The PostgreSQL form filled with the running database's settings, with the given fields changed.</summary>
    Private Shared Function PostgreSQLForm(ParamArray changes() As String) As Dictionary(Of String, String)
        ' The defaults are the connection the running site uses, so a post with no changes tests
        ' and saves working settings.
        Dim form As New Dictionary(Of String, String) From {
            {"txt_PostgreSQLServer", "127.0.0.1"}, {"txt_PostgreSQLPort", "5432"}, {"txt_PostgreSQLDatabaseName", DbName},
            {"txt_PostgreSQLUserName", "etime"}, {"txt_PostgreSQLPassword", "etime"}}
        ' The changes are read as name/value pairs and must come in even numbers, or changes(i +
        ' 1) runs past the array; for example ("txt_PostgreSQLPort", "1") sets the port to "1". A
        ' button name paired with its caption adds that button to the post, which marks it as the
        ' one clicked.
        For i As Integer = 0 To changes.Length - 1 Step 2
            form(changes(i)) = changes(i + 1)
        Next
        Return form
    End Function

    ''' <summary>
    ''' Takes the text between the opening tag with this id and the next "&lt;", so only plain text
    ''' directly inside the label is seen; when nothing matches, Groups(1).Value is "" rather than
    ''' an error.
    ''' </summary>
    Private Shared Function Message(browser As Browser, label As String) As String
        Return Text.RegularExpressions.Regex.Match(browser.Html, "id=""" & label & """[^>]*>([^<]*)<").Groups(1).Value
    End Function

    <Fact>
    Public Sub Load_ShowsSavedPostgreSQLSettingsInItsForm()
        ' Read before the request so the page's fields can be compared with what is on disk; the
        ' expected line order is provider, server, user name, port, database name.
        Dim lines = File.ReadAllLines(SiteSettings)
        Dim browser As New Browser
        browser.Login()
        browser.Get("/DatabaseSettings.aspx")

        ' The regex needs the id and the display style inside the same tag, which is how the
        ' Window control writes its div; the PostgreSQL dialog is expected open and the SQL Server
        ' one hidden.
        Assert.Matches("id=""wnd_PostgreSQLDialog""[^>]*display:block", browser.Html)
        Assert.Matches("id=""DatabaseSettingsDialog""[^>]*display:none", browser.Html)
        Dim fields = browser.FormFields()
        ' The test assumes the running site is currently set up for PostgreSQL.
        Assert.Equal("PostgreSQL", lines(0))
        Assert.Equal(lines(1), fields("txt_PostgreSQLServer"))
        Assert.Equal(lines(2), fields("txt_PostgreSQLUserName"))
        Assert.Equal(lines(3), fields("txt_PostgreSQLPort"))
        Assert.Equal(lines(4), fields("txt_PostgreSQLDatabaseName"))
    End Sub

    <Fact>
    Public Sub PostgreSQLTest_SucceedsOnRunningDatabase_AndReportsProviderErrorForWrongPort()
        ' No Login call is made, so the test expects the settings page to answer a browser that
        ' has not signed in.
        Dim browser As New Browser
        browser.Get("/DatabaseSettings.aspx")
        ' The button's name and caption in the post are what make the page run Test Connection.
        Dim form = PostgreSQLForm("btn_PostgreSQLTestConnection", "Test Connection")

        browser.PostBack(form)
        Assert.Equal("Connection established Successfully.", Message(browser, "lbl_PostgreSQLError"))

        ' Only the port changes to one the database does not listen on, so the page is expected to
        ' show the provider's own error, starting "Error:-".
        form("txt_PostgreSQLPort") = "1"
        browser.PostBack(form)
        Assert.Matches("^Error:-.*connect", Message(browser, "lbl_PostgreSQLError"))
    End Sub

    <Fact>
    Public Sub PostgreSQLSave_WritesSettingsTxt_AndTheProgramUsesThem()
        ' The whole file text is kept so Finally can restore it even when an assertion fails.
        Dim saved As String = File.ReadAllText(SiteSettings)
        Try
            Dim browser As New Browser
            browser.Get("/DatabaseSettings.aspx")
            ' Only the server changes, to "localhost", which reaches the same database, so the
            ' login later in the test still succeeds.
            browser.PostBack(PostgreSQLForm("txt_PostgreSQLServer", "localhost", "btn_PostgreSQLSave", "Save"))

            Assert.Equal("Database Updated Successfully", Message(browser, "lbl_PostgreSQLError"))
            Dim lines = File.ReadAllLines(SiteSettings)
            Assert.Equal({"PostgreSQL", "localhost", "etime", "5432", DbName}, lines.Take(5).ToArray())
            browser.Get("/DatabaseSettings.aspx")
            Assert.Equal("localhost", browser.FormFields()("txt_PostgreSQLServer"))
            ' Logging in after the save goes through the database named in the new file; landing
            ' on either page shows that the saved settings work.
            browser.Login()
            Assert.Matches("EvalutionPeriod\.aspx|Main\.aspx", browser.LastUrl)
        Finally
            File.WriteAllText(SiteSettings, saved)
        End Try
    End Sub

    <Fact>
    Public Sub SqlServerAndOracleForms_TestReportsProviderNotAvailable_AndSaveWritesTheirSettings()
        Dim saved As String = File.ReadAllText(SiteSettings)
        Try
            Dim browser As New Browser
            browser.Get("/DatabaseSettings.aspx")
            ' Posting the dropdown as __EVENTTARGET acts as its auto-postback and switches the
            ' page to the SQL Server form.
            browser.PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", "drp_PostgreSQLType"}, {"drp_PostgreSQLType", "MS SQL Server"}})
            Dim sql As New Dictionary(Of String, String) From {
                {"Txt_DatabaseServer", "127.0.0.1"}, {"Txt_DatabaseName", "attendance"}, {"Drp_AuthenticationType", "Sql Server Authentication"},
                {"Txt_DatabaseUserName", "sa"}, {"Txt_DatabaseCode", "pw"}}
            ' The test button is added for this post and removed before Save, so each post carries
            ' exactly one clicked button.
            sql("btn_TestDB") = "Test Connection"
            browser.PostBack(sql)
            Assert.Matches("^Error:-.*'sqloledb' provider is not available", Message(browser, "Lbl_Error"))
            sql.Remove("btn_TestDB")
            sql("Btn_Save") = "Save"
            browser.PostBack(sql)
            Assert.Equal("Database Updated Successfully", Message(browser, "Lbl_Error"))
            ' The SQL Server lines are provider, server, database, authentication, user name, an
            ' order unlike the PostgreSQL one.
            Assert.Equal({"MS SQL Server", "127.0.0.1", "attendance", "Sql Server Authentication", "sa"}, File.ReadAllLines(SiteSettings).Take(5).ToArray())
            browser.Get("/DatabaseSettings.aspx")
            ' After the save the page opens on the SQL Server dialog, since the file now names
            ' that provider.
            Assert.Matches("id=""DatabaseSettingsDialog""[^>]*display:block", browser.Html)
            Assert.Equal("attendance", browser.FormFields()("Txt_DatabaseName"))

            ' The SQL Server form's own dropdown switches the page on to the Oracle form.
            browser.PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", "Drp_SqlDatabaseType"}, {"Drp_SqlDatabaseType", "Oracle"}})
            Dim oracle As New Dictionary(Of String, String) From {
                {"txt_OracleDatabaseServer", "127.0.0.1"}, {"txt_OraclleUserName", "scott"}, {"txt_OraclePassword", "tiger"},
                {"txt_PortNumber", "1521"}, {"txt_ServiceName", "orcl"}, {"btn_OracleTestDB", "Test Connection"}}
            browser.PostBack(oracle)
            Assert.Matches("^Error:-.*'OraOLEDB.Oracle' provider is not available", Message(browser, "lbl_OracleError"))
            oracle.Remove("btn_OracleTestDB")
            oracle("btn_OracleSave") = "Save"
            browser.PostBack(oracle)
            Assert.Equal("Database Updated Successfully", Message(browser, "lbl_OracleError"))
            ' The Oracle lines are provider, server, port, service name, user name.
            Assert.Equal({"Oracle", "127.0.0.1", "1521", "orcl", "scott"}, File.ReadAllLines(SiteSettings).Take(5).ToArray())
            browser.Get("/DatabaseSettings.aspx")
            Assert.Matches("id=""Oracle_DatabaseSettingsDialog""[^>]*display:block", browser.Html)
            Assert.Equal("orcl", browser.FormFields()("txt_ServiceName"))
        Finally
            File.WriteAllText(SiteSettings, saved)
        End Try
    End Sub

    ''' <summary>Each empty field of the PostgreSQL form gets the message that names it, and nothing is written.</summary>
    <Fact>
    Public Sub PostgreSQLSave_EmptyField_ShowsItsMessage()
        ' Kept to show at the end that no failed save changed the file.
        Dim saved As String = File.ReadAllText(SiteSettings)
        Dim browser As New Browser
        browser.Get("/DatabaseSettings.aspx")
        ' Each pair holds the field to blank and the words its error message must contain.
        For Each item In {New String() {"txt_PostgreSQLServer", "server name"},
                          New String() {"txt_PostgreSQLPort", "Port Number"},
                          New String() {"txt_PostgreSQLDatabaseName", "Database Service"},
                          New String() {"txt_PostgreSQLUserName", "Database UserName"},
                          New String() {"txt_PostgreSQLPassword", "Database Password"}}
            ' One field is blanked per post while the others stay valid, so the message can only
            ' be about that field.
            browser.PostBack(PostgreSQLForm(item(0), "", "btn_PostgreSQLSave", "Save"))
            ' The \s+.* lets any words and spacing stand between "Please enter" and the field's
            ' name.
            Assert.Matches("^Error:-Please enter\s+.*" & item(1), Message(browser, "lbl_PostgreSQLError"))
        Next
        ' No Finally is needed here because no save is expected to succeed.
        Assert.Equal(saved, File.ReadAllText(SiteSettings))
    End Sub

    ''' <summary>What each provider's Save writes, GetDBSettings reads back into the same fields (the password decrypted).</summary>
    <Fact>
    Public Sub Settings_RoundTripForEachProvider()
        Site.UseDatabase()
        ' This file sits beside the test binaries, not in out/site; it is the one restored after
        ' the library calls below.
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.txt")
        Dim saved As String = IO.File.ReadAllText(file)
        Dim provider As String = "", server As String = "", database As String = "", authentication As String = ""
        Dim user As String = "", password As String = "", port As String = "", service As String = ""
        Dim isProtected As Boolean
        ' One ErrorObj serves all six calls and its Message is checked only once, at the end.
        Dim err As New ErrorObj
        Try
            SettingsManagement.SavePostgreSQLSettings("PostgreSQL", "pghost", "6543", "pgdb", "pguser", "pgpass", err)
            SettingsManagement.GetDBSettings(provider, server, database, authentication, isProtected, user, password, port, service, err)
            ' The outputs are reordered to match the Save call's argument order: server, port,
            ' database, user, password.
            Assert.Equal({"PostgreSQL", "pghost", "6543", "pgdb", "pguser", "pgpass"}, {provider, server, port, database, user, password})

            SettingsManagement.SaveSqlDBSettings("MS SQL Server", "sqlhost", "sqldb", "Sql Server Authentication", "sqluser", "sqlpass", err)
            SettingsManagement.GetDBSettings(provider, server, database, authentication, isProtected, user, password, port, service, err)
            ' SQL Server's Save takes server, database, authentication, user, password; the port
            ' and service outputs are not checked.
            Assert.Equal({"MS SQL Server", "sqlhost", "sqldb", "Sql Server Authentication", "sqluser", "sqlpass"}, {provider, server, database, authentication, user, password})

            SettingsManagement.SaveOracleDBSettings("Oracle", "orahost", "orauser", "orapass", "1521", "orasvc", err)
            SettingsManagement.GetDBSettings(provider, server, database, authentication, isProtected, user, password, port, service, err)
            ' The password comes back as the plain "orapass", so GetDBSettings hands back the
            ' decrypted value.
            Assert.Equal({"Oracle", "orahost", "orauser", "orapass", "1521", "orasvc"}, {provider, server, user, password, port, service})
            Assert.Equal("", err.Message)
        Finally
            IO.File.WriteAllText(file, saved)
        End Try
    End Sub
End Class
