Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls

Imports System.Text

Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Manage
Imports Npgsql

Partial Public Class cdata
    Inherits System.Web.UI.Page
#Region "License Key Validation"
    ''' <summary>
    ''' Shared by every request in the application, so the whole of Page_Load, including the license
    ''' check and all database writes, runs for only one device request at a time.
    ''' </summary>
    Shared Lock As New Object
    ''' <summary>
    ''' Shared across requests. Every line that sets it to False sits inside ValidateLicenseKey's
    ''' "If isLicenseValid = False" block, so once a request sets it True it stays True and later
    ''' requests skip the license checks entirely.
    ''' </summary>
    Public Shared isLicenseValid As Boolean = False
#End Region

    ''' <summary>
    ''' Handles one push request from a device named by the SN query value. A GET returns the
    ''' device's options, and a POST stores either attendance logs (Stamp present) or operation
    ''' records (OpStamp present). Any failure redirects, which ends the response, so no later step
    ''' runs and no OK is sent.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SyncLock Lock
            ' The function's return value is ignored; the shared flag alone decides. When it stays
            ' False nothing is written at all, not even OK.
            ValidateLicenseKey()
            If isLicenseValid = True Then
                Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                ' Loads the parallel-database settings into ViewState, where AddDeviceLogs and
                ' UploadLogsToParallelDatabase read them later in the same request.
                If Not IsPostBack Then
                    GetParallelDatabaseExportDetails()
                End If
                Response.ContentType = "text/plain"
                Dim SerialNumber As String = Request.QueryString("SN")
                Dim DeviceExists As Boolean = False
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj

                ' ErrorOccured ignores a "duplicate" message, so only a real error from this
                ' lookup leads to the redirect.
                Call eTimeTrackLiteLibrary.Manage.DeviceManagement.CheckExistenceOfDevice(SerialNumber, DeviceExists, objError)
                If ErrorOccured(objError, "") = True Then
                    Response.Redirect("aaaaaaaaaaa.aspx")
                End If

                ' An unknown serial number skips all processing but still falls through to the OK
                ' at the end.
                If DeviceExists = True Then

                    ' The ping time is recorded for every request from a known device, before the
                    ' HTTP method is examined.
                    If UpdateDeviceLastPing(SerialNumber) = False Then
                        Response.Redirect("aaaaaaaaaaa.aspx")
                    End If

                    If Request.HttpMethod = "GET" Then

                        ' SendOptionsToDevice ends the response itself, so a GET never reaches the
                        ' OK written below.
                        SendOptionsToDevice(SerialNumber)

                    ElseIf Request.HttpMethod = "POST" Then

                        '//Reading the data that device is sending to server.
                        Dim arr As Byte()
                        ' The body length drives the read loop below. ReDim arr(length) creates
                        ' length+1 elements, so the last byte stays zero and the decoded string
                        ' ends with one NUL character. The parsers drop the final split piece,
                        ' where that character lands.
                        Dim length As Integer = Request.InputStream.Length
                        ReDim arr(length)
                        Dim sum As Integer = 0
                        Do While (sum < length)
                            ' Each read asks for at most 2048 bytes. The offset sum advances by
                            ' the count actually read, so a short read is continued from where it
                            ' stopped.
                            sum = sum + Request.InputStream.Read(arr, sum, Math.Min(2048, length - sum))
                        Loop

                        ' Encoding.ASCII turns any byte above 127 into '?', so non-ASCII text such
                        ' as names arrives altered.
                        Dim strData As String = System.Text.Encoding.ASCII.GetString(arr)
                        ' GetKey returns the name of the second query-string key, not its value.
                        ' For example, "?SN=A1&table=ATTLOG" gives "table".
                        Dim Table As String = Request.QueryString.GetKey(1)

                        '//Insert the logs and upadte Transection Stamp
                        If Not Request.QueryString("Stamp") = Nothing Then
                            ' Reached only when Stamp is non-empty, because VB compares a string
                            ' with Nothing as if it were an empty string. An empty Stamp is
                            ' therefore treated as absent.
                            Dim TransactionStamp As String = Request.QueryString("Stamp")
                            Dim IsErrorOccured As Boolean = False
                            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                            Dim DeviceId As Integer = 0

                            ' The new stamp is stored only after every log line has been saved.
                            ' Any earlier failure redirects and leaves the stored stamp as it was.
                            If (GetDeviceIdBySerialNumber(SerialNumber, DeviceId) = True) Then
                                If (AddDeviceLogs(DeviceId, strData, IsErrorOccured) = True) Then
                                    If UpdateDeviceTransactionStamp(SerialNumber, TransactionStamp) = False Then
                                        Response.Redirect("aaaaaaaaaaa.aspx")
                                    End If
                                Else
                                    Response.Redirect("aaaaaaaaaaa.aspx")
                                End If

                            Else
                                Response.Redirect("aaaaaaaaaaa.aspx")
                            End If


                            '//Add new users and fp

                        ElseIf Not Request.QueryString("OpStamp") = Nothing Then
                            ' The operation records are logged first, then applied by
                            ' ExecuteOperation, and only then is the OpStamp stored. A failure at
                            ' either step leaves the old OpStamp in place.
                            Dim OpStamp As String = Request.QueryString("OpStamp")

                            If (AddDeviceOperationLogs(strData, SerialNumber) = False) Then
                                Response.Redirect("aaaaaaaaaaa.aspx")
                            End If
                            If (ExecuteOperation(SerialNumber, strData) = False) Then
                                Response.Redirect("aaaaaaaaaaa.aspx")
                            End If
                            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                            If UpdateDeviceOpStamp(SerialNumber, OpStamp) = False Then
                                Response.Redirect("aaaaaaaaaaa.aspx")
                            End If
                        End If

                    End If

                End If

                ' Reached for POSTs that succeeded, for POSTs carrying neither stamp, for unknown
                ' devices, and for methods other than GET and POST.
                Response.Write("OK")
                Response.Flush()
                Response.End()

            End If
        End SyncLock
    End Sub
#Region "License Key Validation"
    ''' <summary>
    ''' Runs its checks only while the shared flag is False. Both the key path and the grace path
    ''' below write the shared flag, and that flag, not the return value, is what Page_Load reads.
    ''' </summary>
    Private Function ValidateLicenseKey() As Boolean
        If isLicenseValid = False Then
            Dim objMasterSettingsError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            Dim objMasterSettings As New eTimeTrackLiteLibrary.Data.Admin.MasterSettings
            eTimeTrackLiteLibrary.Manage.MasterSettingsManagement.GetMasterSettingsDetails(objMasterSettings, objMasterSettingsError)
            If Not ErrorOccured(objMasterSettingsError, "") = True Then
                Dim IsValidLicenseKey As Boolean = objMasterSettings.IsValidLicense
                Dim IsDBKeyValid As Boolean = False
                Dim EmployeeAllowed As Integer = 0
                Dim CreateNewKey As Boolean = False
                Dim DeviceAllowed As Integer = 0
                Dim DBActivationCode As String = ""
                ' The stored key is decrypted, and the text after its first semicolon is used as
                ' the activation code. With no stored key the code stays empty.
                If objMasterSettings.LiecenecKey <> "" Then
                    Dim LicenseKey As String = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(objMasterSettings.LiecenecKey, "CHANGEME")
                    DBActivationCode = LicenseKey.Split(";")(1)
                End If

                Dim IsEmployeeValid As Boolean = False
                ' This path needs both results True. Otherwise the expiry grace test below decides
                ' the outcome.
                Dim IsActivationCodeValid As Boolean = eTimeTrackLiteLibrary.Manage.MasterSettingsManagement.ValidateLicense(DBActivationCode, objMasterSettings.ActivationCode, EmployeeAllowed, DeviceAllowed, CreateNewKey, IsEmployeeValid)
                If IsActivationCodeValid = True And IsEmployeeValid = True Then
                    isLicenseValid = True
                    IsValidLicenseKey = True

                End If
                If Not (IsActivationCodeValid = True And IsEmployeeValid = True) Then
                    ' This counts whole days between the expiry date and today. For example, an
                    ' expiry date three days ahead gives 3. An expiry date earlier than now is
                    ' forced to 0 on the next line, and that includes an expiry date of today,
                    ' because midnight is already past.
                    Dim DaysLeft As Integer = Math.Abs(DateDiff(DateInterval.Day, CDate(objMasterSettings.ExpiryDate), CDate(Now.ToString("yyyy-MM-dd"))))
                    If CDate(objMasterSettings.ExpiryDate) < Now Then
                        DaysLeft = 0
                    End If

                    ' Valid only when expiry falls one to seven days ahead and the status is not
                    ' Blocked. For example, 3 days left passes, while 0 days or 10 days fails.
                    If DaysLeft = 0 Or DaysLeft > 7 Or objMasterSettings.LicenseStatus = "Blocked" Then
                        isLicenseValid = False
                        ValidateLicenseKey = False
                    Else
                        IsDBKeyValid = True
                        isLicenseValid = True
                        IsValidLicenseKey = True
                        ValidateLicenseKey = IsValidLicenseKey
                    End If

                Else
                    Dim EmployeeCount As Integer = 0
                    Dim DeviceCount As Integer = 0
                    objMasterSettingsError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    If Not ErrorOccured(objMasterSettingsError, "") = True Then
                        ' Either count above its allowance makes the license invalid. For example,
                        ' 51 employees against 50 allowed fails even when the device count is
                        ' within limits.
                        Call eTimeTrackLiteLibrary.Manage.EmployeeManagement.getEmployeeAndDeviceCount(EmployeeCount, DeviceCount, objMasterSettingsError)
                        If EmployeeCount > EmployeeAllowed Or DeviceCount > DeviceAllowed Then
                            isLicenseValid = False
                            IsValidLicenseKey = False

                        End If
                        ' Unless the count test failed, this keeps the True set after the key
                        ' check passed.
                        isLicenseValid = IsValidLicenseKey
                        ValidateLicenseKey = IsValidLicenseKey
                    Else
                        Response.Redirect("aaaaaaaaaaa.aspx")
                    End If

                End If


            Else
                Response.Redirect("aaaaaaaaaaa.aspx")
            End If

        End If

    End Function
#End Region

    ''' <summary>
    ''' Stores one record for each line that contains OPLOG, taking the operation code from the
    ''' first tab field and the time from the third. Lines without OPLOG are skipped.
    ''' </summary>
    Public Function AddDeviceOperationLogs(ByVal strdata As String, ByVal SerialNo As String) As Boolean
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim OpCode As Integer = 0
        Dim OpTime As String = ""
        Dim Param1 As String = ""
        Dim i As Integer
        ' The Replace turns a bare LF into CRLF. Split with a String argument binds to the Char
        ' overload, so it splits on the carriage return only, and each piece after the first keeps
        ' a leading line feed.
        strdata = strdata.Replace(vbLf, vbCrLf)
        Dim LogArr() As String = strdata.Split(vbCrLf)
        ' The last split piece is never processed. It holds only what follows the final carriage
        ' return, such as the trailing line feed and the NUL byte from the read buffer.
        While i < (LogArr.Length - 1)
            Dim SingleLineLog() As String = LogArr(i).Split(vbTab)
            If SingleLineLog(0).Contains("OPLOG") Then
                ' "OPLOG 4" becomes 4. A non-numeric remainder throws, and with no Try here the
                ' exception leaves this method.
                OpCode = SingleLineLog(0).Replace("OPLOG ", "")
                OpTime = CDate(SingleLineLog(2)).ToString("yyyy-MM-dd HH:mm:ss")
                Call eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceOperationLogs(OpCode, OpTime, SerialNo, objError)
                ' The first failing line stops the loop. Lines already stored stay stored.
                If ErrorOccured(objError, LogArr(i) & "/" & strdata) = True Then
                    Return False
                End If

            End If
            i += 1
        End While
        Return True
    End Function


    ''' <summary>
    ''' The ping time is kept to the minute, for example "… 14:05" with no seconds.
    ''' </summary>
    Public Function UpdateDeviceLastPing(ByVal SerialNumber As String) As Boolean

        Dim LastPingDate As String
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj()

        LastPingDate = Now.ToString("yyyy-MM-dd HH:mm")
        Call eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceLastPingBySerialNumber(SerialNumber, LastPingDate, objErrorObj)
        ' Unlike ErrorOccured, any non-empty message counts as failure here, including
        ' "duplicate".
        If Not objErrorObj.Message = "" Then
            Return False
        End If
        Return True
    End Function


    Public Function UpdateDeviceTransactionStamp(ByVal SerialNumber As String, ByVal TransactionStamp As String) As Boolean
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
        Call eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(SerialNumber, TransactionStamp, objErrorObj)
        ' As with the ping update, any message at all, even "duplicate", counts as failure.
        If Not objErrorObj.Message = "" Then
            Return False
        Else

            Return True
        End If
    End Function

    Public Function UpdateDeviceOpStamp(ByVal SerialNumber As String, ByVal OpStamp As String) As Boolean
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
        Call eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceOpStampBySerialNumber(SerialNumber, OpStamp, objErrorObj)
        ' Any non-empty message counts as failure, the same rule as the other stamp update.
        If Not objErrorObj.Message = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' DeviceId is filled by reference through the library call. The result is True only when that
    ''' call reported no message at all.
    ''' </summary>
    Public Function GetDeviceIdBySerialNumber(ByVal SerialNumber As String, ByRef DeviceId As Integer) As Boolean
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj()

        Call eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, DeviceId, objErrorObj)
        If Not objErrorObj.Message = "" Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Each line carries tab fields in this order: device employee code, punch time, direction, an
    ''' unread field, and an optional work code. Every line is saved, and its employee code is
    ''' looked up; after each line saves, it is mirrored to the parallel database when that is
    ''' configured.
    ''' </summary>
    Public Function AddDeviceLogs(ByVal DeviceId As Integer, ByVal strData As String, ByRef IsErrorOccured As Boolean) As Boolean


        Dim objDeviceLogs As eTimeTrackLiteLibrary.Data.Master.DeviceLogs
        Dim objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim PunchDirection As String = ""
        ' Same normalize-and-split as AddDeviceOperationLogs, so every line after the first starts
        ' with a line feed.
        strData = strData.Replace(vbLf, vbCrLf)
        Dim LogArr() As String = strData.Split(vbCrLf)
        Dim i As Integer = 0
        Try
            ' Stops before the last piece, which holds only what follows the final carriage
            ' return.
            While (i < (LogArr.Length - 1))
                LogArr(i) = LogArr(i).Replace(vbTab, vbTab)
                Dim SingleLineLog() As String = LogArr(i).Split(vbTab)
                objDeviceLogs = New eTimeTrackLiteLibrary.Data.Master.DeviceLogs
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objDeviceLogs.DeviceEmpCode = Trim(SingleLineLog(0))
                ' Removes the line feed left at the start of the line by the carriage-return
                ' split.
                objDeviceLogs.DeviceEmpCode = objDeviceLogs.DeviceEmpCode.Replace(vbLf, "")
                ' The punch time is re-formatted to a fixed pattern. A value CDate cannot parse
                ' throws and is handled by the outer Catch.
                objDeviceLogs.LogDateInString = CDate(SingleLineLog(1)).ToString("yyyy-MM-dd HH:mm:ss")
                PunchDirection = SingleLineLog(2)
                objDeviceLogs.PunchDirectionId = PunchDirection
                ' Only "0" counts as in. Any other direction value, such as "1" or "4", is stored
                ' as out.
                If PunchDirection = "0" Then
                    objDeviceLogs.DeviceDirection = "in"
                Else
                    objDeviceLogs.DeviceDirection = "out"
                End If
                ' A line with fewer than five fields throws IndexOutOfRangeException here, and the
                ' work code falls back to "0".
                Try
                    objDeviceLogs.WorkCode = Trim(SingleLineLog(4))
                Catch ex As Exception
                    objDeviceLogs.WorkCode = "0"
                End Try

                objDeviceLogs.DeviceId = DeviceId
                objDeviceLogs.DownloadDate = Now.ToString("yyyy-MM-dd HH:mm")
                Call eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsForWeb(objDeviceLogs, objError)
                ' A non-duplicate error stops the batch. Earlier lines stay saved, and the caller
                ' then leaves the stamp unchanged.
                If ErrorOccured(objError, LogArr(i) & "/" & strData) = True Then
                    Return False
                Else

                    objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    Dim EmployeeId As Integer
                    Dim EmployeeCategoryCode As String = ""
                    Dim EmployeeCategoryId As Integer = 0
                    ' The employee lookup runs after the log is saved. A failure returns False
                    ' even though this line is already stored.
                    Call eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objDeviceLogs.DeviceEmpCode, 1, EmployeeId, objError, EmployeeCategoryCode, EmployeeCategoryId)
                    If Not objError.Message = "" Then
                        Return False
                    End If

                    ' A mirror upload is attempted only when parallel download is enabled and no
                    ' earlier upload in this request has recorded an error. ViewState starts as
                    ' Nothing, which VB compares equal to "".
                    If CType(ViewState("oParallelDatabaseDetails"), eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails).IsParallelDatabaseDowload <> 0 AndAlso ViewState("ErrorMessage") = "" Then
                        Call UploadLogsToParallelDatabase(objDeviceLogs)
                    End If

                End If
                i += 1
            End While

        Catch ex As Exception
            ' The index i still points at the failing line. Lines before it remain saved, and the
            ' method reports failure.
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
            objError.Message = "AddDeviceLogsToDB: " & ex.Message
            Call ErrorOccured(objError, LogArr(i) & "/" & strData)
            Return False

        End Try
        Return True
    End Function


    ''' <summary>
    ''' The settings are stored in ViewState before the error check, so they are present even when
    ''' the redirect follows.
    ''' </summary>
    Public Sub GetParallelDatabaseExportDetails()

        Dim objParallelDatabaseDetails As New eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Call eTimeTrackLiteLibrary.Manage.DeviceManagement.GetParallelDatabaseDetailsForWeb(objParallelDatabaseDetails, objErrorObj)
        ViewState("oParallelDatabaseDetails") = objParallelDatabaseDetails
        If ErrorOccured(objErrorObj, "") = True Then
            Response.Redirect("aaaaaaaaaaa.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Builds an INSERT and a duplicate-check SELECT for one log, using only the configured column
    ''' names. The outcome goes into ViewState("ErrorMessage") instead of a return value, and a
    ''' non-empty message there stops further uploads in the same request.
    ''' </summary>
    Public Sub UploadLogsToParallelDatabase(ByVal objDeviceLogs As eTimeTrackLiteLibrary.Data.Master.DeviceLogs)

        ViewState("ErrorMessage") = ""
        Dim oParallelDatabaseDetails As eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails = CType(ViewState("oParallelDatabaseDetails"), _
                                                                                                  eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails)
        Try

            ' Employee code and work code go into the SQL text without quotes. Each must pass
            ' IsNumericLiteral whenever its column is configured; otherwise a FormatException is
            ' thrown and its message recorded.
            If Not oParallelDatabaseDetails.EmployeeCode = "" AndAlso Not IsNumericLiteral(objDeviceLogs.DeviceEmpCode) Then
                Throw New FormatException("Employee code is not numeric: " & objDeviceLogs.DeviceEmpCode)
            End If
            If Not oParallelDatabaseDetails.WorkCode = "" AndAlso Not IsNumericLiteral(objDeviceLogs.WorkCode) Then
                Throw New FormatException("Work code is not numeric: " & objDeviceLogs.WorkCode)
            End If

            ' The table and column names from the settings are concatenated directly into both
            ' statements.
            Dim InsertQuery As String = "Insert Into " & oParallelDatabaseDetails.TableName & "("
            Dim DuplicateCheckQuery As String = "Select 1 from " & oParallelDatabaseDetails.TableName
            Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj

            If Not oParallelDatabaseDetails.EmployeeCode = "" Then
                InsertQuery &= oParallelDatabaseDetails.EmployeeCode & ","
                ' The duplicate check matches on employee code and log date only, so two punches
                ' with the same code and time count as one.
                DuplicateCheckQuery &= " where " & oParallelDatabaseDetails.EmployeeCode & "=" & objDeviceLogs.DeviceEmpCode
            End If
            If Not oParallelDatabaseDetails.LogDate = "" Then
                InsertQuery &= oParallelDatabaseDetails.LogDate & ","
                DuplicateCheckQuery &= " and " & oParallelDatabaseDetails.LogDate & "='" & objDeviceLogs.LogDateInString & "'"
            End If
            If Not oParallelDatabaseDetails.Direction = "" Then
                InsertQuery &= oParallelDatabaseDetails.Direction & ","
            End If
            If Not oParallelDatabaseDetails.WorkCode = "" Then
                InsertQuery &= oParallelDatabaseDetails.WorkCode & ","
            End If
            ' A reserved field is written only when its flag is non-zero and its column name is
            ' non-blank. The values section below repeats exactly these conditions so that columns
            ' and values stay aligned.
            If oParallelDatabaseDetails.IsReservedField1 <> 0 Then
                If Not oParallelDatabaseDetails.ReservedField1 = "" Then
                    InsertQuery &= oParallelDatabaseDetails.ReservedField1 & ","
                End If
            End If
            If oParallelDatabaseDetails.IsReservedField2 <> 0 Then
                If Not oParallelDatabaseDetails.ReservedField2 = "" Then
                    InsertQuery &= oParallelDatabaseDetails.ReservedField2 & ","
                End If
            End If
            ' Cuts from the last comma to the end. For example, "Insert Into T(Emp,LogDate,"
            ' becomes "Insert Into T(Emp,LogDate". With no column configured there is no comma, so
            ' Remove(-1) throws and the Catch records the message.
            InsertQuery = InsertQuery.Remove(InsertQuery.LastIndexOf(","))
            InsertQuery &= ") "

            ' The values follow the same order as the columns: date and direction are quoted,
            ' while the numeric codes are not.
            InsertQuery &= "Values("
            If Not oParallelDatabaseDetails.EmployeeCode = "" Then
                InsertQuery &= objDeviceLogs.DeviceEmpCode & ","
            End If
            If Not oParallelDatabaseDetails.LogDate = "" Then
                InsertQuery &= "'" & objDeviceLogs.LogDateInString & "',"
            End If
            If Not oParallelDatabaseDetails.Direction = "" Then
                InsertQuery &= "'" & objDeviceLogs.DeviceDirection & "',"
            End If
            If Not oParallelDatabaseDetails.WorkCode = "" Then
                InsertQuery &= objDeviceLogs.WorkCode & ","
            End If
            If oParallelDatabaseDetails.IsReservedField1 <> 0 Then
                If Not oParallelDatabaseDetails.ReservedField1 = "" Then
                    ' Reserved values are inserted exactly as stored in the settings, with no
                    ' quoting added.
                    InsertQuery &= oParallelDatabaseDetails.ReservedField1Value & ","
                End If
            End If
            If oParallelDatabaseDetails.IsReservedField2 <> 0 Then
                If Not oParallelDatabaseDetails.ReservedField2 = "" Then
                    InsertQuery &= oParallelDatabaseDetails.ReservedField2Value & ","
                End If
            End If
            InsertQuery = InsertQuery.Remove(InsertQuery.LastIndexOf(","))
            InsertQuery &= ") "

            Dim strConn As String = ""
            Dim Provider As String = ""


            ' The stored password is decrypted before it is placed in any connection string.
            Dim DatabasePassword As String = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(oParallelDatabaseDetails.DatabasePassword, "ENCRYPTION_KEY_PLACEHOLDER")
            If (oParallelDatabaseDetails.DatabaseType = "Oracle") Then
                Provider = "OraOLEDB.Oracle"

                ' A full connect descriptor is built from host, port and service name, so no
                ' client-side name lookup is needed.
                Dim str As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & _
                                    oParallelDatabaseDetails.ServerName & ")(PORT=" & oParallelDatabaseDetails.Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & oParallelDatabaseDetails.Service & ")))"

                strConn = "Provider=" & Provider & ";User ID= " & Trim(oParallelDatabaseDetails.DatabaseUserName) & ";password= " & DatabasePassword & ";Data Source= " & str

            ElseIf (oParallelDatabaseDetails.DatabaseType = "MS SQL Server") Then

                ' A blank user name selects integrated Windows security; otherwise the user name
                ' and the decrypted password are sent.
                Dim authentication As String = IIf(oParallelDatabaseDetails.DatabaseUserName = "", "Windows Authentication", "SQL Server Authentication")

                If authentication <> "Windows Authentication" Then

                    Provider = "sqloledb"
                    strConn = "Provider=" & Provider & ";Server=" & oParallelDatabaseDetails.ServerName & ";database=" & oParallelDatabaseDetails.DatabaseName & ";uid=" & oParallelDatabaseDetails.DatabaseUserName & ";password=" & DatabasePassword

                Else
                    Provider = "sqloledb"
                    strConn = "Provider=" & Provider & ";Server=" & oParallelDatabaseDetails.ServerName & ";database=" & oParallelDatabaseDetails.DatabaseName & ";Integrated Security  = true;Integrated Security  = sspi"
                End If
            ElseIf (oParallelDatabaseDetails.DatabaseType = "My Sql") Then
                ' MySQL is reached through its ODBC driver, which takes server, port, database and
                ' credentials.
                strConn = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" & oParallelDatabaseDetails.ServerName & ";Port=" & _
                oParallelDatabaseDetails.Port & ";DATABASE=" & oParallelDatabaseDetails.DatabaseName & ";UID=" & oParallelDatabaseDetails.DatabaseUserName & _
                ";PASSWORD=" & DatabasePassword & ";"
            ElseIf (oParallelDatabaseDetails.DatabaseType = "PostgreSql") Then
                ' This uses the Npgsql connection string format, consumed by
                ' AddLogsToParallelPostGRESqlDatabase.
                strConn = "Server=" & oParallelDatabaseDetails.ServerName & ";Port=" & _
                oParallelDatabaseDetails.Port & ";Database=" & oParallelDatabaseDetails.DatabaseName & ";User Id=" & oParallelDatabaseDetails.DatabaseUserName & _
                ";Password=" & DatabasePassword & ";"
            End If

            objError.Message = ""

            ' Oracle and SQL Server share one library routine, and MySQL has its own. PostgreSQL
            ' is handled in this page. Any other database type sends nothing and records an empty
            ' message.
            If (oParallelDatabaseDetails.DatabaseType = "My Sql") Then
                Call eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsToParallelMySqlDatabase(InsertQuery, DuplicateCheckQuery, strConn, objError)
            ElseIf (oParallelDatabaseDetails.DatabaseType = "Oracle") Then
                Call eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsToParallelDatabase(InsertQuery, DuplicateCheckQuery, strConn, objError)
            ElseIf (oParallelDatabaseDetails.DatabaseType = "MS SQL Server") Then
                Call eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsToParallelDatabase(InsertQuery, DuplicateCheckQuery, strConn, objError)
            ElseIf (oParallelDatabaseDetails.DatabaseType = "PostgreSql") Then
                Call AddLogsToParallelPostGRESqlDatabase(InsertQuery, DuplicateCheckQuery, strConn, objError)
            End If
            ViewState("ErrorMessage") = objError.Message
        Catch ex As Exception
            ' Exceptions raised while building the statements, such as the FormatException or the
            ' failed Remove, end up here.
            ViewState("ErrorMessage") = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Accepts only an optional leading sign, digits and one decimal point, read with invariant
    ''' culture. For example, "-12.5" passes, while "1,000", " 7", "1e3" and "" fail.
    ''' </summary>
    Private Shared Function IsNumericLiteral(ByVal value As String) As Boolean
        Dim parsed As Decimal
        Return Not String.IsNullOrEmpty(value) AndAlso Decimal.TryParse(value, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, parsed)
    End Function
    ''' <summary>
    ''' Runs the duplicate check and then the insert on one open connection. Any exception is
    ''' reported through objErrorObj instead of being thrown.
    ''' </summary>
    Public Sub AddLogsToParallelPostGRESqlDatabase(ByVal InsertQuery As String, ByVal DuplicayCheckQuery As String, ByVal connectionString As String, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim connection As New NpgsqlConnection(connectionString)
        Try
            connection.Open()
            Dim cmd As New NpgsqlCommand(DuplicayCheckQuery, connection)
            Dim rdr As NpgsqlDataReader = cmd.ExecuteReader()
            ' A matching row means the log is already present, so no insert is made. Exit Sub
            ' inside Try still runs the Finally block.
            If rdr.Read() Then
                Exit Sub
            End If
            rdr.Close()

            cmd = New NpgsqlCommand(InsertQuery, connection)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            connection.Dispose()
            connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replies to a device's GET with its current transaction stamp, operation stamp and time zone,
    ''' plus fixed settings, one key=value per line. "0" and "330" are the starting values passed
    ''' into the lookup.
    ''' </summary>
    Public Sub SendOptionsToDevice(ByVal SerialNumber As String)

        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objDevice As New eTimeTrackLiteLibrary.Data.Master.Device()
        Dim TransactionStamp As String
        Dim OpStamp As String
        Dim TimeZone As String = "330" '//in minute, 330 = 5hr 30min

        TransactionStamp = "0"
        OpStamp = "0"

        Call eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceTransactionStampAndOpStampAndTimeZoneBySerialNumber(SerialNumber, TransactionStamp, TimeZone, OpStamp, objError)

        If ErrorOccured(objError, "") = True Then
            Response.Redirect("aaaaaaa.aspx")
        End If

        ' Each option line ends with a carriage return only, Chr(13), with no line feed.
        Response.Write("Stamp=" & TransactionStamp & Chr(13))
        Response.Write("OpStamp=" & OpStamp & Chr(13))
        Response.Write("ErrorDelay=60" & Chr(13))
        Response.Write("Delay=30" & Chr(13))
        Response.Write("TransTimes=07:00;09:00;11:00;13:00;15:00;17:00;18:00;19:00;20:00;21:00;" & Chr(13))
        Response.Write("TransInterval=1" & Chr(13))
        Response.Write("TransFlag=111111100000" & Chr(13))
        Response.Write("Realtime=1" & Chr(13))
        Response.Write("TimeOut=30" & Chr(13))
        Response.Write("TimeZone=" & TimeZone & Chr(13))
        ' Ending the response here prevents Page_Load from appending its OK.
        Response.Flush()
        Response.End()


    End Sub


    ''' <summary>
    ''' Only the message is examined. An empty message and the exact text "duplicate" both count as
    ''' no error, so duplicate rows never stop processing.
    ''' </summary>
    Public Function ErrorOccured(ByVal objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal StrData As String) As Boolean
        Dim objErr As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        If Not objError.Message = "" And Not objError.Message = "duplicate" Then
            Dim str As String = objError.Message
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Sends each line to a handler chosen by its first tab field and stops at the first handler
    ''' that returns False.
    ''' </summary>
    Public Function ExecuteOperation(ByVal SerialNumber As String, ByVal strData As String) As Boolean
        strData = strData.Replace(vbLf, vbCrLf)
        Dim OpArr() As String = strData.Split(vbCrLf)
        Dim i As Integer
        ' As in the other parsers, the last split piece is skipped.
        While (i < (OpArr.Length - 1))
            Dim SingleLineOper() As String = OpArr(i).Split(vbTab)
            ' The tests are substring tests checked in order, so "OPLOG 9" also matches a code
            ' such as "OPLOG 90". The first match wins.
            If SingleLineOper(0).Contains("USER PIN") Then
                Dim IsUserAdded As Boolean = AddUsers(SerialNumber, OpArr(i))
                If IsUserAdded = False Then
                    Return False
                End If
            ElseIf SingleLineOper(0).Contains("FP PIN") Then
                Dim IsFPAdded As Boolean = AddUserFPs(OpArr(i))
                If IsFPAdded = False Then
                    Return False
                End If
            ElseIf SingleLineOper(0).Contains("OPLOG 9") Then
                Dim IsUserDeleted As Boolean = DeleteUsersByUserpin(OpArr(i))
                If IsUserDeleted = False Then
                    Return False
                End If
            ElseIf SingleLineOper(0).Contains("OPLOG 13") Then
                Dim IsAllUsersDeleted As Boolean = DeleteAllUsers()
                If IsAllUsersDeleted = False Then
                    Return False
                End If
            End If
            i += 1
        End While
        Return True
    End Function
    Public Function DeleteAllUsers() As Boolean
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        If (ErrorOccured(objError, "")) = True Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Parses USER PIN lines with tab fields PIN, Name, Pri, Passwd and optional Card and Grp. It
    ''' then resolves the employee by PIN and saves the card, group and password.
    ''' </summary>
    Public Function AddUsers(ByVal SerialNo As String, ByVal strData As String) As Boolean

        Dim Privilege As String = ""
        Dim vtemplate As String = ""
        Dim Card As String = ""
        Dim strGRP As String = ""
        Dim strTZS As String = ""
        Dim objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee
        Dim objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj

        Dim DevicePrivilege As String = ""
        Dim innerEntry As String = ""
        Dim FingerIndex As String = ""
        Dim FaceString As String = ""
        Dim PhotoString As String = ""

        Dim EmployeeDeviceCode As String = ""
        Privilege = "9"

        Dim EmployeeFPIds As New ArrayList
        strData = strData.Replace(vbLf, vbCrLf)
        Dim EntryArr() As String = strData.Split(vbCrLf)
        Dim LoopVar As Integer = 0
        Try
            ' Unlike the other parsers, this loop visits every split piece, including the last.
            While LoopVar < EntryArr.Length

                ' Only the text before the first '=' is tested. For "USER PIN=12" that is "USER
                ' PIN".
                Dim TypeOfInnerEntry1() As String = EntryArr(LoopVar).Split("=")
                If TypeOfInnerEntry1(0).Contains("USER PIN") Then
                    EntryArr(LoopVar) = EntryArr(LoopVar).Replace(vbTab, vbTab)
                    Dim A() As String = EntryArr(LoopVar).Split(vbTab)
                    objEmployee = New eTimeTrackLiteLibrary.Data.Master.Employee
                    objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj


                    objEmployee.DeviceCode = A(0).Replace("USER PIN=", "")
                    ' Removes the line feed left at the start of the line by the carriage-return
                    ' split.
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    objEmployee.EmployeeName = Trim(A(1).Replace("Name=", ""))
                    ' The Name, Pri and Passwd fields are required. A line with fewer than four
                    ' fields throws here, and the Catch returns False.
                    DevicePrivilege = A(2).Replace("Pri=", "")
                    vtemplate = A(3).Replace("Passwd=", "")

                    Card = ""
                    ' Card is optional. A missing fifth field throws IndexOutOfRangeException,
                    ' which is swallowed, and the card stays empty.
                    Try
                        If A(4).Contains("Card=") Then
                            Card = A(4).Replace("Card=", "")
                        End If
                    Catch ex As Exception
                    End Try

                    ' The group defaults to "0". A non-numeric Grp value makes CInt below throw,
                    ' and the Catch returns False.
                    strGRP = 0
                    Try
                        If A(5).Contains("Grp=") Then
                            strGRP = A(5).Replace("Grp=", "")
                        End If
                    Catch ex As Exception
                    End Try

                    Dim EmployeeId As Integer = 0
                    Call eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objEmployee.DeviceCode, 1, EmployeeId, objError, "", 0)

                    If ErrorOccured(objError, EntryArr(LoopVar) & "/" & strData) = True Then Return False
                    objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    ' The Passwd value goes in the template position. An empty fingerprint list,
                    ' the fixed privilege "9" and -1 complete the call.
                    Call eTimeTrackLiteLibrary.Manage.DeviceManagement.SaveEmployeeBioForWeb(EmployeeId, vtemplate _
                                                                                             , Card, CInt(strGRP), EmployeeFPIds _
                                                                                             , FaceString, Privilege, objError, -1)
                    If ErrorOccured(objError, EntryArr(LoopVar) & "/" & strData) = True Then Return False
                End If
                LoopVar += 1
            End While

        Catch ex As Exception
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
            objError.Message = "AddUser: " & ex.Message
            Call ErrorOccured(objError, EntryArr(LoopVar) & "/" & strData)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Parses FP PIN lines with tab fields PIN, FID, Size, an unread field and TMP. It resolves the
    ''' employee and saves that single template under the given FID.
    ''' </summary>
    Public Function AddUserFPs(ByVal strData As String) As Boolean

        Dim Privilege As String = ""
        Dim vtemplate As String = ""
        Dim Card As String = ""
        Dim intGRP As Integer = 0
        Dim strTZS As String = ""

        Dim objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim innerEntry As String = ""
        Dim FingerIndex As Integer = 0
        Dim FaceString As String = ""
        Dim PhotoString As String = ""

        Dim ipin As String = ""
        Dim FID As String = ""
        Dim PicSize As Integer
        Dim EmployeeFPIds As ArrayList
        Dim Finger As String = ""
        Dim fingercount As Integer = 0
        Dim TMP As String = ""
        Dim EmployeeDeviceCode As String = ""
        Privilege = "9"

        strData = strData.Replace(vbLf, vbCrLf)
        Dim FPEntryArr() As String = strData.Split(vbCrLf)
        Dim LoopVar As Integer = 0
        Try
            While (LoopVar < FPEntryArr.Length)
                Dim TypeOfEntry1() As String = FPEntryArr(LoopVar).Split("=")
                If TypeOfEntry1(0).Contains("FP PIN") Then
                    EmployeeFPIds = New ArrayList
                    objEmployee = New eTimeTrackLiteLibrary.Data.Master.Employee
                    objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    FPEntryArr(LoopVar) = FPEntryArr(LoopVar).Replace(vbTab, vbTab)
                    Dim B() As String = FPEntryArr(LoopVar).Split(vbTab)
                    objEmployee.DeviceCode = B(0).Replace("FP PIN=", "")
                    objEmployee.DeviceCode = Trim(objEmployee.DeviceCode.Replace(vbLf, ""))
                    FID = B(1).Replace("FID=", "")
                    ' Size is converted to Integer, so a non-numeric value throws and the Catch
                    ' returns False.
                    PicSize = B(2).Replace("Size=", "")

                    ' Template size picks the privilege passed to the save. For example, Size=512
                    ' gives "9", and Size=1024 gives "10".
                    If PicSize < 700 Then
                        Privilege = "9"
                    Else
                        Privilege = "10"
                    End If
                    TMP = B(4).Replace("TMP=", "")
                    ' A new list is created for each line, so each save carries exactly one
                    ' template.
                    EmployeeFPIds.Add(TMP)
                    Dim EmployeeId As Integer = 0
                    Call eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(objEmployee.DeviceCode, 1, EmployeeId, objError, "", 0)

                    If ErrorOccured(objError, FPEntryArr(LoopVar) & "/" & strData) = True Then Return False

                    objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                    Call eTimeTrackLiteLibrary.Manage.DeviceManagement.SaveEmployeeBioForWeb(EmployeeId, vtemplate _
                                                                                             , Card, intGRP, EmployeeFPIds _
                                                                                             , FaceString, Privilege, objError, FID)
                    If ErrorOccured(objError, FPEntryArr(LoopVar) & "/" & strData) Then Return False
                End If
                LoopVar += 1
            End While
        Catch ex As Exception
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
            objError.Message = "AddUserFPs: " & ex.Message
            Call ErrorOccured(objError, FPEntryArr(LoopVar) & "/" & strData)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' For each line whose first tab field is non-empty, takes the fourth field as the device user
    ''' code, resolves it to an employee and deletes that employee.
    ''' </summary>
    Public Function DeleteUsersByUserpin(ByVal strData As String) As Boolean
        Dim ind As Integer
        strData = strData.Replace(vbLf, vbCrLf)
        Dim arrEachLines() As String = strData.Split(vbCrLf)
        For ind = 0 To arrEachLines.Length - 1
            Dim arrEachParam() As String = arrEachLines(ind).Split(vbTab)
            If Not arrEachParam(0) = "" Then
                Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                ' A line with fewer than four tab fields throws here. There is no Try in this
                ' method, so the exception goes to the caller.
                Dim strUserDeviceCode As String = Trim(arrEachParam(3))
                Dim DeviceEmployee As Integer = 0
                Call eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(strUserDeviceCode, 1, DeviceEmployee, objError, "", 0)
                If (ErrorOccured(objError, arrEachLines(ind) & "/" & strData)) = True Then
                    Return False
                End If
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                ' The delete uses whatever id the lookup produced, even when the lookup reported
                ' "duplicate", which ErrorOccured lets through.
                eTimeTrackLiteLibrary.Manage.EmployeeManagement.DeleteEmployeeById(DeviceEmployee, objError)
                If (ErrorOccured(objError, arrEachLines(ind) & "/" & strData)) = True Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function
End Class
