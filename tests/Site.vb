Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' What the tests share: the running site (started by start.sh) over HTTP, the database it uses, and
''' Settings.txt beside the test assembly so that library calls reach the same database.
''' </summary>
Public Module Site
    Public ReadOnly BaseUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("SITE_PORT"), "8080")
    Public ReadOnly ConnectionString As String = "Host=127.0.0.1;Port=5432;Username=etime;Password=etime;Database=" & If(Environment.GetEnvironmentVariable("DB_NAME"), "etimetrack")

    Sub New()
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        File.Copy(Path.Combine(root, "out", "site", "Settings.txt"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.txt"), True)
    End Sub

    ''' <summary>Makes the module's constructor run (Settings.txt in place) before a library call.</summary>
    Public Sub UseDatabase()
    End Sub

    ''' <summary>A unique text for test data, e.g. a serial number.</summary>
    Public Function NewName(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
    End Function

    Public Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using conn As New NpgsqlConnection(ConnectionString), cmd = Command(conn, sql, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Rows(sql As String, ParamArray values() As Object) As DataTable
        Using conn As New NpgsqlConnection(ConnectionString), cmd = Command(conn, sql, values)
            Dim table As New DataTable
            Using reader = cmd.ExecuteReader()
                table.Load(reader)
            End Using
            Return table
        End Using
    End Function

    Public Function Execute(sql As String, ParamArray values() As Object) As Integer
        Using conn As New NpgsqlConnection(ConnectionString), cmd = Command(conn, sql, values)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Opens the connection and gives a command with the values as @p1, @p2 and so on.</summary>
    Private Function Command(conn As NpgsqlConnection, sql As String, values() As Object) As NpgsqlCommand
        conn.Open()
        Dim cmd As New NpgsqlCommand(sql, conn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("p" & (i + 1), values(i))
        Next
        Return cmd
    End Function
End Module

''' <summary>
''' A browser: keeps cookies, follows redirects, and posts a page's form back with its hidden fields
''' (view state and the rest) as the browser does.
''' </summary>
Public Class Browser
    Public ReadOnly Cookies As New CookieContainer
    Public Property LastUrl As String
    Public Property Html As String

    Public Function [Get](url As String) As String
        Return Send("GET", url, Nothing, Nothing)
    End Function

    Public Function Send(method As String, url As String, body As String, contentType As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(If(url.StartsWith("http"), url, BaseUrl & url)), HttpWebRequest)
        request.Method = method
        request.CookieContainer = Cookies
        request.AllowAutoRedirect = True
        If body IsNot Nothing Then
            request.ContentType = If(contentType, "application/x-www-form-urlencoded")
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            Using stream = request.GetRequestStream()
                stream.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            LastUrl = response.ResponseUri.ToString()
            Using reader As New StreamReader(response.GetResponseStream())
                Html = reader.ReadToEnd()
            End Using
        End Using
        Return Html
    End Function

    ''' <summary>The code the captcha of the last page shows.</summary>
    Public Function CaptchaCode() As String
        Return Regex.Match(Html, "class=""captcha-code""[^>]*>([^<]*)<").Groups(1).Value
    End Function

    ''' <summary>
    ''' Logs in on Default.aspx as a user does (name, password, the captcha's code) and follows the
    ''' redirects; returns the page it ends on. The schema's administrator is admin / admin.
    ''' </summary>
    Public Function Login(Optional user As String = "admin", Optional password As String = "admin", Optional code As String = Nothing) As String
        [Get]("/Default.aspx")
        Return PostBack(New Dictionary(Of String, String) From {
            {"txt_LoginName", user}, {"Txt_Password", password},
            {"CaptchaControl1", If(code, CaptchaCode())}, {"Btn_Ok", "Log in"}})
    End Function

    ''' <summary>The form's input fields of the last page (hidden ones, text boxes, checked boxes, selected options).</summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim tag As String = m.Value
            Dim name As String = Attr(tag, "name")
            If name Is Nothing Then Continue For
            Dim type As String = If(Attr(tag, "type"), "text").ToLower()
            If type = "submit" OrElse type = "button" OrElse type = "image" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(tag, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            fields(name) = WebUtility.HtmlDecode(If(Attr(tag, "value"), If(type = "checkbox", "on", "")))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b[^>]*>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name As String = Attr(Regex.Match(m.Value, "<select\b[^>]*>", RegexOptions.IgnoreCase).Value, "name")
            If name Is Nothing Then Continue For
            Dim options = Regex.Matches(m.Groups(1).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            Dim chosen As String = Nothing
            For Each o As Match In options
                If chosen Is Nothing OrElse Regex.IsMatch(o.Value, "\bselected\b", RegexOptions.IgnoreCase) Then
                    If chosen Is Nothing OrElse Regex.IsMatch(o.Value, "\bselected\b", RegexOptions.IgnoreCase) Then chosen = WebUtility.HtmlDecode(If(Attr(o.Value, "value"), ""))
                    If Regex.IsMatch(o.Value, "\bselected\b", RegexOptions.IgnoreCase) Then Exit For
                End If
            Next
            If chosen IsNot Nothing Then fields(name) = chosen
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b[^>]*>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name As String = Attr(m.Value, "name")
            If name IsNot Nothing Then fields(name) = WebUtility.HtmlDecode(m.Groups(1).Value)
        Next
        Return fields
    End Function

    ''' <summary>
    ''' Posts the last page's form back to its own address with the given fields changed or added
    ''' (Nothing removes one), as a browser does on a button click or a __doPostBack.
    ''' </summary>
    Public Function PostBack(changes As Dictionary(Of String, String)) As String
        Dim fields = FormFields()
        For Each pair In changes
            If pair.Value Is Nothing Then fields.Remove(pair.Key) Else fields(pair.Key) = pair.Value
        Next
        Dim action As String = Attr(Regex.Match(Html, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Dim target As String = If(String.IsNullOrEmpty(action), LastUrl, New Uri(New Uri(LastUrl), WebUtility.HtmlDecode(action)).ToString())
        Dim body As New StringBuilder
        For Each pair In fields
            If body.Length > 0 Then body.Append("&")
            body.Append(Uri.EscapeDataString(pair.Key)).Append("=").Append(Uri.EscapeDataString(pair.Value))
        Next
        Return Send("POST", target, body.ToString(), Nothing)
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, "\b" & name & "\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value)
    End Function
End Class
