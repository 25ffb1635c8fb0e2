#Region "Imports"
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
Imports System.IO
Imports System.Data.SqlClient
#End Region

Namespace Manage
Public Class SettingsManagement
    Inherits DatabaseConnection


    ''' <summary>
    ''' The ByRef arguments are passed straight to DatabaseConnection.GetDBSettings, which fills
    ''' them. A failure is reported through objError.Message.
    ''' </summary>
    Public Shared Sub GetDBSettings(ByRef Provider As String, ByRef Server As String, ByRef DataSource As String, ByRef Authentication As String, ByRef IsPasswordProtected As Boolean, ByRef User As String, ByRef password As String, ByRef Port As String, ByRef Service As String, ByRef objError As Data.Common.ErrorObj)
        Try
            DatabaseConnection.GetDBSettings(Provider, Server, DataSource, Authentication, IsPasswordProtected, User, password, Port, Service)
        Catch ex As Exception
            objError.Message = ex.Message

        End Try
    End Sub


    Public Shared Sub SaveDBSettings(ByVal Provider As String, ByVal DataSource As String, ByVal IsPasswordProtected As String, ByVal password As String, ByRef objError As Data.Common.ErrorObj)
        Try
            ' A message already in objError blocks the save, so the caller can run its own checks
            ' first and pass the result in.
            If objError.Message <> "" Then
                Exit Sub
            End If

            DatabaseConnection.SaveDBSettings(Provider, DataSource, IsPasswordProtected, password)
            ' Once the new settings are written, the connection is unloaded with True rather than
            ' the False used after ordinary queries.
            DatabaseConnection.UnloadDB(True)

        Catch ex As Exception
            objError.Message = ex.Message

        End Try
    End Sub

    Public Shared Sub SaveSqlDBSettings(ByVal Provider As String, ByVal Server As String, ByVal Database As String, ByVal Authentication As String, ByVal User As String, ByVal password As String, ByRef objError As Data.Common.ErrorObj)
        Try
            ' Only the first missing value among server, database and authentication is reported,
            ' and User and password are not checked. A message already in objError also stops the
            ' save.
            If Server = "" Then
                objError.Message = "Please enter server name"
            ElseIf Database = "" Then
                objError.Message = "Please enter database name"
            ElseIf Authentication = "" Then
                objError.Message = "Please enter Authentication type"
            End If

            If objError.Message <> "" Then Exit Sub

            DatabaseConnection.SaveSqlDBSettings(Provider, Server, Database, Authentication, User, password)
            DatabaseConnection.UnloadDB(True)


        Catch ex As Exception
            objError.Message = ex.Message

        End Try


    End Sub
    Public Shared Sub SavePostgreSQLSettings(ByVal Provider As String, ByVal Server As String, ByVal Port As String, ByVal Service As String, ByVal UserName As String, ByVal Password As String, ByRef objError As Data.Common.ErrorObj)
        Try
            ' All five values are required, and only the first missing one is reported. The checks
            ' run in this order: server, user name, password, port, service.
            If Server = "" Then
                objError.Message = "Please enter server name"
            ElseIf UserName = "" Then
                objError.Message = "Please enter Database UserName"
            ElseIf Password = "" Then
                objError.Message = "Please enter  Database Password"
            ElseIf Port = "" Then
                objError.Message = "Please enter  Port Number"
            ElseIf Service = "" Then
                objError.Message = "Please enter Database Service"
            End If
            If objError.Message <> "" Then Exit Sub
            ' The underlying call takes port and service before user name and password, which
            ' differs from the order in SaveOracleDBSettings.
            DatabaseConnection.SavePostgreSQLDBSettings(Provider, Server, Port, Service, UserName, Password)
            DatabaseConnection.UnloadDB(True)

        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub

    Public Shared Sub SaveOracleDBSettings(ByVal Provider As String, ByVal Server As String, ByVal UserName As String, ByVal Password As String, ByVal Port As String, ByVal Service As String, ByRef objError As Data.Common.ErrorObj)
        Try
            If Server = "" Then
                objError.Message = "Please enter server name"
            ElseIf UserName = "" Then
                objError.Message = "Please enter Database UserName"
            ElseIf Password = "" Then
                objError.Message = "Please enter  Database Password"
            ElseIf Port = "" Then
                objError.Message = "Please enter  Port Number"
            ElseIf Service = "" Then
                objError.Message = "Please enter Database Service"
            End If
            If objError.Message <> "" Then Exit Sub
            ' Here user name and password come before port and service, the reverse of the
            ' PostgreSQL call.
            DatabaseConnection.SaveOracleDBSettings(Provider, Server, UserName, Password, Port, Service)
            DatabaseConnection.UnloadDB(True)

        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub

    Public Shared Sub SaveSchedularLoginSettings(ByVal IsAutoLogin As String, ByVal IsRememberPassword As String, ByVal UserName As String, ByVal Password As String)
        ' There is no Try here, so failures reach the caller instead of an error object.
        ' FileMode.Truncate needs the file to exist already and throws if it is missing.
        Dim path As String = AppDomain.CurrentDomain.BaseDirectory + "\SchedularLoginSettings.txt"
        Dim fs As New FileStream(path, System.IO.FileMode.Truncate, System.IO.FileAccess.Write)

        Dim sw As New StreamWriter(fs)
        ' After truncation the stream is empty, so seeking to the end still writes from the start.
        sw.BaseStream.Seek(0, SeekOrigin.End)     '// place us at the end of the file
        ' The file holds four lines in this order: auto-login flag, remember-password flag, user
        ' name, encrypted password. getSchedularLoginSettings reads them back in the same order.
        sw.WriteLine(IsAutoLogin)
        sw.WriteLine(IsRememberPassword)
        sw.WriteLine(UserName)
        Dim e As Encryption64 = New Encryption64()
        ' The password is encrypted with Encryption64 and a fixed key, and
        ' getSchedularLoginSettings must use the same key to decrypt it.
        Password = Encryption64.Encrypt(Password, "ENCRYPTION_KEY_PLACEHOLDER")

        e = Nothing
        sw.WriteLine(Password)
        sw.Close()
        fs.Close()
    End Sub

    Public Shared Sub getSchedularLoginSettings(ByRef IsAutoLogin As Boolean, ByRef IsRememberPassword As Boolean, ByRef UserName As String, ByRef Password As String)
        ' File.OpenText runs before the Try, so a missing file throws to the caller without
        ' reaching Finally.
        Dim sr As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory + "\SchedularLoginSettings.txt")
        Try
            sr.BaseStream.Seek(0, SeekOrigin.Begin)     '// place us at the beginning of the file
            ' Each line is converted to Boolean implicitly, so it must hold text such as True or
            ' False. Other text throws.
            IsAutoLogin = sr.ReadLine
            IsRememberPassword = sr.ReadLine
            ' The user name and password are read only when either flag is set. Otherwise both
            ' come back empty and the remaining lines are ignored.
            If IsAutoLogin Or IsRememberPassword Then
                UserName = sr.ReadLine
                Dim e As Encryption64 = New Encryption64()
                Password = Encryption64.Decrypt(sr.ReadLine(), "ENCRYPTION_KEY_PLACEHOLDER")
                e = Nothing
            Else
                UserName = ""
                Password = ""
            End If
            ' Both Close and the Dispose in Finally release the reader. Finally covers the case
            ' where a read or the decryption throws.
            sr.Close()
        Finally
            If sr IsNot Nothing Then
                sr.Dispose()
            End If
        End Try
    End Sub
End Class
End Namespace
