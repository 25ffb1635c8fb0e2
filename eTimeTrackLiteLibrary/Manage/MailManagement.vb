Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Utilities.Encryption64
Imports eTimeTrackLiteLibrary.Data
Namespace Manage
Public Class MailManagement
    Inherits DatabaseConnection
    Public Shared Sub UpdateMailDetails(ByRef ObjMailDetails As Data.Master.MailDetails, ByRef objError As Data.Common.ErrorObj)
        ' The validation text doubles as the error. An empty string means the settings passed.
        ' Otherwise the caller's objError keeps that message, and the Exit Sub runs before the
        ' Try, so no database work or UnloadDB happens.
        objError.Message = ValidateMailSettings(ObjMailDetails)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            Setupdb()
            ' The UPDATE has no WHERE clause, so every row of MailDetails is overwritten and the
            ' table is treated as one settings row. EnableSSL is spliced in as a number: True * 1
            ' gives -1 and False gives 0. The OleDb placeholders are positional, so the
            ' AddWithValue calls below must stay in the same order as the ? marks.
            Dim mysqlcmd As New OleDb.OleDbCommand("Update MailDetails set email=?,SMTPHost=?,Port=?,EnableSSL=" & ObjMailDetails.EnableSSL * 1 & ",SMTPUserName=?,SMTPPassword=?")
            mysqlcmd.Parameters.AddWithValue("?", Trim(ObjMailDetails.email))
            mysqlcmd.Parameters.AddWithValue("?", Trim(ObjMailDetails.SMTPHost))
            mysqlcmd.Parameters.AddWithValue("?", Trim(ObjMailDetails.Port))
            mysqlcmd.Parameters.AddWithValue("?", Trim(ObjMailDetails.SMTPUserName))
            ' The password is saved as passed, only trimmed. Sendmail runs the stored value
            ' through Decrypt, so callers are expected to hand over the encrypted form.
            mysqlcmd.Parameters.AddWithValue("?", Trim(ObjMailDetails.SMTPPassword))
            MyExecuteNonQuery(mysqlcmd)
        Catch ex As Exception
            ' A fresh ErrorObj replaces whatever object the caller passed in ByRef, and the
            ' exception text goes into Message.
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Only the first row returned is read. If the table is empty, ObjMailDetails is left as it was
    ''' and no error is set. A null column fails the conversion to the property type, and that error
    ''' comes back through objError.
    ''' </summary>
    Public Shared Sub GetMailDetails(ByRef ObjMailDetails As Data.Master.MailDetails, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand
            mysqlcmd.CommandText = "select * from MailDetails"
            Dim dataelementreader As OleDb.OleDbDataReader
            dataelementreader = MyExecuteReader(mysqlcmd)
            If dataelementreader.Read Then
                ObjMailDetails.email = dataelementreader("email")
                ObjMailDetails.SMTPHost = dataelementreader("SMTPHost")
                ObjMailDetails.Port = dataelementreader("Port")
                ObjMailDetails.EnableSSL = dataelementreader("EnableSSL")
                ObjMailDetails.SMTPUserName = dataelementreader("SMTPUserName")
                ObjMailDetails.SMTPPassword = dataelementreader("SMTPPassword")
            End If
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' The checks run in a fixed order and the first failure's message is returned, or "" when all
    ''' pass. The length checks use the untrimmed values, so a 50-character host passes and 51
    ''' fails. SMTPPassword is only length-checked, so an empty password is accepted.
    ''' </summary>
    Public Shared Function ValidateMailSettings(ByRef ObjMailDetails As Data.Master.MailDetails)
        If Trim(ObjMailDetails.email) = "" Then
            Return "Please Enter email."
        End If
        If Not CommonFunctions.IsValidEMailAddress(Trim(ObjMailDetails.email)) Then
            Return "Please Enter Valid email."
        End If
        If Trim(ObjMailDetails.SMTPHost) = "" Then
            Return "Please Enter SMTPHost."
        End If
        If Len(ObjMailDetails.SMTPHost) > 50 Then
            Return "Please Enter SMTPHost with less than 50 characters."
        End If
        If Trim(ObjMailDetails.Port) = "" Then
            Return "Please Enter Port No."
        End If
        If CommonFunctions.ValidateInteger(ObjMailDetails.Port) = False Then
            Return "Please Enter Valid Port."
        End If
        If Trim(ObjMailDetails.SMTPUserName) = "" Then
            Return "Please Enter User Name."
        End If
        If Len(ObjMailDetails.SMTPUserName) > 50 Then
            Return "Please Enter UserName with less than 50 characters."
        End If
        If Len(ObjMailDetails.SMTPPassword) > 50 Then
            Return "Please Enter Password with less than 50 characters."
        End If
        Return ""
    End Function
    ''' <summary>
    ''' The result is "" on success or the exception message on failure. The settings are read from
    ''' the database on every call. The objError filled by GetMailDetails is not inspected, so
    ''' sending goes ahead with whatever values were loaded.
    ''' </summary>
    Public Shared Function Sendmail(ByVal toMail As String, ByVal subject As String, ByVal Content As String, Optional ByVal IsHTML As Boolean = True, Optional ByVal IsHighPriority As Boolean = False) As String
        Dim SMTPserver As System.Net.Mail.SmtpClient
        Dim MailMessage As System.Net.Mail.MailMessage
        Dim SMTPUserInfo As System.Net.NetworkCredential
        Dim ErrorString As String = ""
        Dim ObjMailDetails As New Data.Master.MailDetails
        Dim objError As New Data.Common.ErrorObj
        GetMailDetails(ObjMailDetails, objError)
        Try
            SMTPserver = New System.Net.Mail.SmtpClient(ObjMailDetails.SMTPHost, ObjMailDetails.Port)
            If ObjMailDetails.EnableSSL Then
                SMTPserver.EnableSsl = True
            Else
                SMTPserver.EnableSsl = False
            End If
            ' The user name is trimmed. The stored password is decrypted with the Encryption64
            ' Decrypt routine and a fixed key before it becomes the SMTP credential.
            SMTPUserInfo = New System.Net.NetworkCredential(Trim(ObjMailDetails.SMTPUserName), Decrypt(ObjMailDetails.SMTPPassword, "CHANGE_ME_KEY"))
            SMTPserver.Credentials = SMTPUserInfo
            ' The configured email address is the sender, and toMail is the only recipient.
            MailMessage = New System.Net.Mail.MailMessage(ObjMailDetails.email, toMail)
            With MailMessage
                .Subject = subject
                .Body = Content
                .IsBodyHtml = IsHTML
                If IsHighPriority Then
                    .Priority = System.Net.Mail.MailPriority.High
                Else
                    .Priority = System.Net.Mail.MailPriority.Normal
                End If
            End With
            SMTPserver.Send(MailMessage)
            MailMessage.Dispose()
        Catch ex As Exception
            ' MailMessage is still Nothing when the failure happens before it is constructed, for
            ' example in the SmtpClient or credential setup, so it is disposed only if it exists.
            If MailMessage IsNot Nothing Then
                MailMessage.Dispose()
            End If
            ErrorString = ex.Message
            Return ErrorString
        End Try
        Return ErrorString
    End Function
End Class
End Namespace
