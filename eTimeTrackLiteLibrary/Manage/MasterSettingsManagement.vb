Imports System.Data.OleDb
Imports System.IO
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Management
Imports System.Net.NetworkInformation

Namespace Manage
#Region "MasterSettings"
    ''' <summary>
    ''' Shared helpers over the torrania_MasterSettings table, which every statement here treats as
    ''' a single settings row: reads and writes of general, memo, path and support-contact settings,
    ''' plus the license logic that derives an activation code, validates a dash-grouped license
    ''' string and stores license state as one encrypted, semicolon-separated value. The methods
    ''' open and release the connection through setupDB and UnloadDB from DatabaseConnection, and
    ''' they branch on DBTypeCode.
    ''' </summary>
    Public Class MasterSettingsManagement
        Inherits DatabaseConnection


#Region "Functions/Procedures"

        ''' <summary>
        ''' Fills objMasterSettings from the first settings row; if the table has no row, the object
        ''' is left untouched. After the stored columns are copied, it sets the license fields to
        ''' defaults, overlays them from the decrypted LiecenceKey value, fills in a missing
        ''' activation code or license, validates the license and then always writes the license
        ''' state back through SaveLicenseKey. A read therefore also updates the database.
        ''' </summary>
        Public Shared Sub GetMasterSettingsDetails(ByRef objMasterSettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            objError.Message = ""
            setupDB()
            Dim objDataReader As OleDbDataReader
            Dim objDBCommand As New OleDbCommand
            objDBCommand.CommandText = "select * from torrania_MasterSettings"
            objDataReader = MyExecuteReader(objDBCommand)
            If objDataReader.Read Then
                objMasterSettings = New eTimeTrackLiteLibrary.Data.Admin.MasterSettings
                ' Comes from the open OleDb connection's provider string, not from a settings
                ' column.
                objMasterSettings.DatabaseType = objOLEConnection.Provider
                objMasterSettings.IsAlphaNumericEmployeeCode = CBool(objDataReader.Item("IsAlphaNumericEmployeeCode"))
                objMasterSettings.IsAutoClearLogs = CBool(objDataReader.Item("IsAutoClearLogs"))
                objMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame = CBool(objDataReader.Item("IsDeviceCodeSame"))
                objMasterSettings.IsFixedShift = CBool(objDataReader.Item("IsFixedShift"))
                objMasterSettings.shiftBeginTime = CStr(objDataReader.Item("ShiftBeginTime"))
                objMasterSettings.shiftEndTime = CStr(objDataReader.Item("ShiftEndTime"))
                ' The integer round trip turns a numeric column into its plain digit string, so no
                ' decimal part reaches the string property.
                objMasterSettings.ExtraHourShiftExpires = CStr(CInt(objDataReader.Item("ExtraHourShiftExpires")))
                objMasterSettings.AttendanceYearStartDate = CStr(objDataReader.Item("AttendanceYearStartDate"))
                objMasterSettings.AttendanceYearStartMonth = CStr(objDataReader.Item("AttendanceYearStartMonth"))
                objMasterSettings.PunchBeginDuration = CStr(CInt(objDataReader.Item("PunchBeginDuration")))
                objMasterSettings.MemoAbsentSubject = CStr(objDataReader.Item("MemoAbsentSubject"))
                objMasterSettings.MemoLateEarlySubject = CStr(objDataReader.Item("MemoLateEarlySubject"))
                objMasterSettings.MemoSignature = CStr(objDataReader.Item("MemoSignature"))
                objMasterSettings.MemoMissedPunchSubject = CStr(objDataReader.Item("MemoMissedPunchSubject"))
                objMasterSettings.MemoAbsentText = CStr(objDataReader.Item("MemoAbsentText"))
                objMasterSettings.MemoLateEarlyText = CStr(objDataReader.Item("MemoLateEarlyText"))
                objMasterSettings.MemoMissedPunchText = CStr(objDataReader.Item("MemoMissedPunchText"))
                ' A NULL key becomes an empty string, so the Decrypt call further down always
                ' receives a string.
                If Not IsDBNull(objDataReader.Item("LiecenceKey")) Then
                    objMasterSettings.LiecenecKey = CStr(objDataReader.Item("LiecenceKey"))
                Else
                    objMasterSettings.LiecenecKey = ""
                End If
                objMasterSettings.MinDiffBetweenTwoPunch = CInt(objDataReader.Item("MinDiffBetweenTwoPunch"))
                objMasterSettings.Version = CStr(objDataReader.Item("Version"))


                ' Flags are read as any non-zero integer, so both the -1 that CInt(True) produces
                ' in the update methods and a stored 1 count as on.
                objMasterSettings.IsAutoBackUp = CInt(objDataReader.Item("IsAutoBackUp")) <> 0
                objMasterSettings.BackUpdays = CInt(objDataReader.Item("BackUpdays"))
                objMasterSettings.AutoBackuppath = CStr(objDataReader.Item("AutoBackuppath"))
                objMasterSettings.IsAutoShift = CInt(objDataReader.Item("IsAutoShift")) <> 0

                objMasterSettings.EmployeePhotoPath = CStr(objDataReader.Item("EmployeePhotoPath"))
                objMasterSettings.VisitorPhotoPath = CStr(objDataReader.Item("VisitorPhotoPath"))
                objMasterSettings.VisitorFingerPrintPath = CStr(objDataReader.Item("VisitorFingerPrintPath"))
                ' A value that cannot be converted, such as NULL, falls back to a fixed early
                ' date. SaveLastBackupDate then writes today into the column so the next read
                ' converts cleanly. That call sets up and unloads the database while this row is
                ' still being read.
                Try
                    objMasterSettings.LastBackUpDate = CDate(objDataReader.Item("LastBackUpDate"))
                Catch ex As Exception
                    objMasterSettings.LastBackUpDate = CDate("1900-01-01")
                    SaveLastBackupDate(objError)
                End Try
                'All front end application variables
                objMasterSettings.ActivationCode = ""
                objMasterSettings.License = ""
                objMasterSettings.ServerName = ""
                objMasterSettings.LastWebCheckDate = "1900-01-01"
                objMasterSettings.WebURL = "http://license.example/WebService.asmx"
                objMasterSettings.ExpiryDate = Now.ToString("yyyy-MM-dd")
                objMasterSettings.WebCheckDays = "15"
                objMasterSettings.IsValidLicense = False
                objMasterSettings.LEmployees = 200
                objMasterSettings.LDevices = 5
                objMasterSettings.LicenseStatus = "Not Blocked"
                Dim lServerName As String = ""
                ' These three codes mark server databases. For them the activation code is tied to
                ' the server's machine name, and automatic backup is forced off in the returned
                ' object. Any other code leaves lServerName empty.
                If DBTypeCode = "789" Or DBTypeCode = "123" Or DBTypeCode = "456" Then
                    lServerName = GetServerName()
                    objMasterSettings.IsAutoBackUp = False
                    If DBTypeCode = "789" Then
                        objMasterSettings.DBType = "MS SQL Server"
                    Else
                        objMasterSettings.DBType = "Oracle"
                    End If
                End If
                ' The decrypted text is expected to hold the eight fields that SaveLicenseKey
                ' joins with ';', in this order: activation code, license, server name, last web
                ' check, web URL, expiry date, web check days and status.
                LicenseKey = Encryption64.Decrypt(objMasterSettings.LiecenecKey, "CHANGEME")
                If LicenseKey <> "" Then

                    Dim LicenseInfo As Array
                    ' If the key has fewer than eight parts, the index error is swallowed. Fields
                    ' already assigned keep their decrypted values and the rest keep the defaults.
                    Try
                        LicenseInfo = (LicenseKey).Split(";"c)

                        objMasterSettings.ActivationCode = LicenseInfo(0)
                        objMasterSettings.License = LicenseInfo(1)
                        objMasterSettings.ServerName = LicenseInfo(2)
                        objMasterSettings.LastWebCheckDate = LicenseInfo(3)
                        objMasterSettings.WebURL = LicenseInfo(4)
                        objMasterSettings.ExpiryDate = LicenseInfo(5)
                        objMasterSettings.WebCheckDays = LicenseInfo(6)
                        ' A key saved on a different server carries another server name. Clearing
                        ' the activation code forces a fresh one for this server below. For code
                        ' 319 both sides are empty strings, because SaveLicenseKey stores the
                        ' first three fields empty.
                        If lServerName <> objMasterSettings.ServerName Then
                            objMasterSettings.ActivationCode = ""
                            objMasterSettings.ServerName = lServerName
                        End If
                        objMasterSettings.LicenseStatus = LicenseInfo(7)
                    Catch ex As Exception

                    End Try
                End If
                ' Once a code exists, the expiry becomes seven days after the date embedded in it.
                ' The fixed offset is subtracted, and the first eight digits are read as yyyyMMdd.
                ' GetActivationCode builds the code as that date followed by a digit sum, plus the
                ' same offset, so the subtraction gets the date digits back whatever the sum's
                ' width.
                If objMasterSettings.ActivationCode = "" Then
                    objMasterSettings.ActivationCode = GetActivationCode()
                    If objMasterSettings.ActivationCode <> 0 Then
                        Dim ldate As Long = CLng(objMasterSettings.ActivationCode) - 1234567899
                        Dim datestr As String = ldate.ToString.Substring(0, 8)
                        Dim activationdate As Date = CDate(datestr.Substring(0, 4) & "-" & datestr.Substring(4, 2) & "-" & datestr.Substring(6, 2))
                        objMasterSettings.ExpiryDate = DateAdd(DateInterval.Day, 7, activationdate).ToString("yyyy-MM-dd")
                    End If
                End If
                ' For code 319, GetLicenseKey receives ActivationCode ByRef and replaces it with a
                ' freshly computed code before it reads the license file.
                If objMasterSettings.License = "" Then
                    objMasterSettings.License = GetLicenseKey(objMasterSettings.ActivationCode)
                End If
                ' LEmployees and LDevices are passed ByRef, so ValidateLicense overwrites the
                ' 200/5 defaults only when the license decodes as valid.
                objMasterSettings.IsValidLicense = ValidateLicense(objMasterSettings.License, objMasterSettings.ActivationCode, objMasterSettings.LEmployees, objMasterSettings.LDevices)
                ' A Blocked status overrides a valid license and puts the limits back to the
                ' defaults.
                If objMasterSettings.LicenseStatus = "Blocked" Then
                    objMasterSettings.IsValidLicense = False
                    objMasterSettings.LDevices = 5
                    objMasterSettings.LEmployees = 200
                End If
                SaveLicenseKey(objMasterSettings)
            End If
        End Sub

        ''' <summary>
        ''' Fills two tables in dsSet. Companies gets each company row with an EmployeeCount column,
        ''' counted by a correlated subquery over torrania_employees. Devices gets every device row.
        ''' dsSet must not already contain tables with these names, because DataTableCollection.Add
        ''' throws on a duplicate, and that exception would surface as objError.Message.
        ''' </summary>
        Public Shared Sub GetLicenseInfo(ByRef dsSet As DataSet, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                dsSet.Tables.Add("Companies")
                dsSet.Tables.Add("Devices")
                objError.Message = ""
                setupDB()
                Dim objDBCommand As New OleDbCommand
                objDBCommand.CommandText = "SELECT torrania_Companies.*, (SELECT COUNT(1) FROM torrania_employees WHERE torrania_Employees.CompanyId = torrania_Companies.CompanyId) AS EmployeeCount FROM torrania_Companies"
                MyTableFill(objDBCommand, dsSet.Tables("Companies"))
                objDBCommand.CommandText = "SELECT * FROM torrania_Devices "
                MyTableFill(objDBCommand, dsSet.Tables("Devices"))
            Catch Ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = Ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes today's date as a yyyy-MM-dd literal. With no WHERE clause, every settings row is
        ''' updated.
        ''' </summary>
        Public Shared Sub SaveLastBackupDate(ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                objError.Message = ""
                setupDB()
                Dim objDBCommand As New OleDbCommand
                objDBCommand.CommandText = "Update torrania_MasterSettings set LastBackUpDate='" & Now.ToString("yyyy-MM-dd") & "'"
                Dim objDataReader As OleDbDataReader
                objDataReader = MyExecuteReader(objDBCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Sets one settings column to a string value. The column name is first matched against the
        ''' table's real columns, so only an existing column name is put into the SQL text. The
        ''' value itself goes in as a positional parameter. setupDB must run before the lookup,
        ''' because GetMasterSettingsColumnName does not open the connection itself.
        ''' </summary>
        Public Shared Sub SaveCField(ByVal FieldName As String, ByVal Fieldvalue As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                objError.Message = ""
                setupDB()
                Dim lColumnName As String = GetMasterSettingsColumnName(FieldName)
                ' An unknown name is raised here and reported to the caller only through
                ' objError.Message.
                If lColumnName = "" Then
                    Throw New ArgumentException("Unknown field: " & FieldName)
                End If
                Dim objDBCommand As New OleDbCommand
                objDBCommand.CommandText = "Update torrania_MasterSettings set " & lColumnName & "=?"
                objDBCommand.Parameters.AddWithValue("@FieldValue", Fieldvalue)
                Dim objDataReader As OleDbDataReader
                objDataReader = MyExecuteReader(objDBCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Gets the column list from a select * reader and returns the matching name in the table's
        ''' own spelling; the match ignores case and trims FieldName. It returns "" when no column
        ''' matches. It relies on a connection the caller has already set up, and it closes its
        ''' reader before returning.
        ''' </summary>
        Private Shared Function GetMasterSettingsColumnName(ByVal FieldName As String) As String
            Dim lColumnName As String = ""
            Dim objDBCommand As New OleDbCommand("select * from torrania_MasterSettings")
            Dim objDataReader As OleDbDataReader = MyExecuteReader(objDBCommand)
            For i As Integer = 0 To objDataReader.FieldCount - 1
                If String.Equals(objDataReader.GetName(i), Trim(FieldName), StringComparison.OrdinalIgnoreCase) Then
                    lColumnName = objDataReader.GetName(i)
                    Exit For
                End If
            Next
            objDataReader.Close()
            Return lColumnName
        End Function

        ''' <summary>
        ''' CInt on a Boolean gives -1 for True and 0 for False, so the stored value is -1 or 0. The
        ''' CBool read in GetMasterSettingsDetails maps it back.
        ''' </summary>
        Public Shared Sub UpdateAutoClearLogs(ByVal IsAutoClearLogs As Boolean, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                objError.Message = ""
                setupDB()
                Dim objDBCommand As New OleDbCommand
                objDBCommand.CommandText = "Update torrania_MasterSettings set IsAutoClearLogs=" & CInt(IsAutoClearLogs)
                Dim objDataReader As OleDbDataReader
                objDataReader = MyExecuteReader(objDBCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub


        ''' <summary>
        ''' objError is always replaced with a new object. Validation runs before any database work;
        ''' a non-empty message stops the update with nothing written.
        ''' </summary>
        Public Shared Sub UpdateMasterDetails(ByRef ObjMasterSettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            objError.Message = ValidateMasterDetails(ObjMasterSettings)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()
                ' Turning alphanumeric codes off is refused if any active employee
                ' (RecordStatus=1) already has a non-numeric code. Exit Sub inside the Try still
                ' runs the Finally, so UnloadDB is called.
                If Not ObjMasterSettings.IsAlphaNumericEmployeeCode Then
                    Dim objSelCommand As New OleDbCommand(" Select EmployeeCode from  torrania_Employees where RecordStatus=1 ")
                    Dim objDataReader As OleDbDataReader = MyExecuteReader(objSelCommand)
                    While objDataReader.Read
                        If Not CommonFunctions.ValidateNumeric(objDataReader.Item("EmployeeCode")) Then
                            objError.Message = "Some Employees in database is already Alpha Numeric ,so u can't make Is Alpha Numeric false"
                            Exit Sub
                        End If
                    End While
                End If
                ' A fixed shift writes its times and duration onto the shift row with id 2 only.
                If ObjMasterSettings.IsFixedShift Then
                    Dim StartDate As Date = CDate(Now.ToString("yyyy-MM-dd") & " " & ObjMasterSettings.shiftBeginTime)
                    Dim EndDate As Date = CDate(Now.ToString("yyyy-MM-dd") & " " & ObjMasterSettings.shiftEndTime)
                    ' An overnight shift ends the next day. For example, 22:00 to 06:00 moves the
                    ' end ahead a day, which gives a duration of 480 minutes instead of a negative
                    ' span.
                    If StartDate > EndDate Then

                        EndDate = DateAdd(DateInterval.Day, 1, EndDate)
                    End If
                    Dim duration As Integer = Math.Abs(DateDiff(DateInterval.Minute, EndDate, StartDate))
                    Dim objShiftCommand As OleDbCommand
                    objShiftCommand = New OleDbCommand("Update torrania_Shifts set BeginTime = ?, EndTime=?,ShiftDuration=" & duration & " where shiftId=2")
                    objShiftCommand.Parameters.AddWithValue("@BeginTime", ObjMasterSettings.shiftBeginTime)
                    objShiftCommand.Parameters.AddWithValue("@EndTime", ObjMasterSettings.shiftEndTime)
                    MyExecuteNonQuery(objShiftCommand)
                End If
                Dim objCommand As OleDbCommand
                ' OleDb parameters bind by position, so the seven AddWithValue calls below must
                ' stay in the same order as the ? markers: punch begin duration, shift begin,
                ' shift end, year start month, year start date, extra hour expiry and backup path.
                ' The Boolean and numeric settings are put straight into the text as CInt values
                ' (-1/0 for flags).
                objCommand = New OleDbCommand("Update torrania_MasterSettings set PunchBeginDuration = ?, IsAlphaNumericEmployeeCode='" & CInt(ObjMasterSettings.IsAlphaNumericEmployeeCode) & "',IsFixedShift='" & CInt(ObjMasterSettings.IsFixedShift) & "',ShiftBeginTime=?,ShiftEndTime=?,IsDeviceCodeSame='" & CInt(ObjMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame) & "',AttendanceYearStartMonth=?,AttendanceYearStartDate= ?,ExtraHourShiftExpires= ?,MinDiffBetweenTwoPunch = " & ObjMasterSettings.MinDiffBetweenTwoPunch & ",IsAutoBackUp=" & CInt(ObjMasterSettings.IsAutoBackUp) & ",IsAutoShift=" & CInt(ObjMasterSettings.IsAutoShift) & ", BackUpdays=" & ObjMasterSettings.BackUpdays & ",AutoBackuppath=?")
                objCommand.Parameters.AddWithValue("@PunchBeginDuration", ObjMasterSettings.PunchBeginDuration)
                objCommand.Parameters.AddWithValue("@ShiftBeginTime", ObjMasterSettings.shiftBeginTime)
                objCommand.Parameters.AddWithValue("@ShiftEndTime", ObjMasterSettings.shiftEndTime)
                objCommand.Parameters.AddWithValue("@AttendanceYearStartMonth", ObjMasterSettings.AttendanceYearStartMonth)
                objCommand.Parameters.AddWithValue("@AttendanceYearStartDate", ObjMasterSettings.AttendanceYearStartDate)
                objCommand.Parameters.AddWithValue("@ExtraHourShiftExpires", ObjMasterSettings.ExtraHourShiftExpires)
                objCommand.Parameters.AddWithValue("@AutoBackuppath", ObjMasterSettings.AutoBackuppath)
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Stores the given string unchanged as LiecenceKey. GetMasterSettingsDetails later passes
        ''' this column through Encryption64.Decrypt and splits it on ';'. objError is replaced only
        ''' on failure, so a message the caller already holds survives a successful call.
        ''' </summary>
        Public Shared Sub UpdateLiecnceDetails(ByRef LicenseKey As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                setupDB()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand("Update torrania_MasterSettings set LiecenceKey='" & Replace(LicenseKey, "'", "''") & "'")
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Doubles any single quote so the path stays inside its SQL string literal. The three path
        ''' updaters that follow work the same way on their own columns.
        ''' </summary>
        Public Shared Sub UpdateEmployeePhotoPath(ByVal EmployeePhotoPath As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                setupDB()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand("Update torrania_MasterSettings set EmployeePhotoPath='" & Replace(EmployeePhotoPath, "'", "''") & "'")
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        Public Shared Sub UpdateVisitorPhotoPath(ByVal VisitorPhotoPath As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                setupDB()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand("Update torrania_MasterSettings set VisitorPhotoPath='" & Replace(VisitorPhotoPath, "'", "''") & "'")
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        Public Shared Sub UpdateVisitorFingerPrintPath(ByVal VisitorFingerPrintPath As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                setupDB()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand("Update torrania_MasterSettings set VisitorFingerPrintPath='" & Replace(VisitorFingerPrintPath, "'", "''") & "'")
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        Public Shared Sub UpdateVehiclePhotoPath(ByVal VehiclePhotoPath As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                setupDB()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand("Update torrania_MasterSettings set VehiclePhotoPath='" & Replace(VehiclePhotoPath, "'", "''") & "'")
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Updates the three memo subjects, the three memo texts and the signature in one
        ''' statement, each quote-doubled the same way as the path updaters. The caller's object is
        ''' only read.
        ''' </summary>
        Public Shared Sub UpdateMemoDetails(ByVal objMastersettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                setupDB()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand("Update torrania_MasterSettings set MemoAbsentSubject='" & Replace(objMastersettings.MemoAbsentSubject, "'", "''") & "',MemoLateEarlySubject='" & Replace(objMastersettings.MemoLateEarlySubject, "'", "''") & "',MemoMissedPunchSubject='" & Replace(objMastersettings.MemoMissedPunchSubject, "'", "''") & "',MemoAbsentText='" & Replace(objMastersettings.MemoAbsentText, "'", "''") & "',MemoLateEarlyText='" & Replace(objMastersettings.MemoLateEarlyText, "'", "''") & "',MemoMissedPunchText='" & Replace(objMastersettings.MemoMissedPunchText, "'", "''") & "',MemoSignature='" & Replace(objMastersettings.MemoSignature, "'", "''") & "'")
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first failing rule's message, checked in the order written, or "" when
        ''' everything passes. UpdateMasterDetails treats any non-empty result as a refusal.
        ''' </summary>
        Public Shared Function ValidateMasterDetails(ByRef ObjMasterSettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings) As String
            If Not CommonFunctions.ValidateNumeric(ObjMasterSettings.ExtraHourShiftExpires) Then
                Return "Please Enter Extra Hour Shift Expires is Numeric only."
            ElseIf Not CommonFunctions.ValidateNumeric(ObjMasterSettings.PunchBeginDuration) Then
                Return "Please Enter Punch Begin Duration is Numeric only."
            ElseIf Not CommonFunctions.ValidateNumeric(ObjMasterSettings.MinDiffBetweenTwoPunch) Then
                Return "Please Enter Minimum Difference Between two Punches is Numeric only."
            ElseIf Not CommonFunctions.ValidateTime("2000-" & ObjMasterSettings.AttendanceYearStartMonth & "-" & ObjMasterSettings.AttendanceYearStartDate) Then
                Return "Please Enter Valid Attendance Year Start Time."
            ElseIf Not CommonFunctions.ValidateNumeric(ObjMasterSettings.BackUpdays) Then
                Return "Please Enter After days is Numeric only."
            End If


            If ObjMasterSettings.IsFixedShift Then
                ' Colons are stripped before the blank test, so a masked entry that contains only
                ' separators, such as " : ", counts as empty.
                If Trim(ObjMasterSettings.shiftBeginTime.ToString.Replace(":", "")) = "" Then
                    Return "Please Enter Begin Time."
                ElseIf Trim(ObjMasterSettings.shiftEndTime.ToString.Replace(":", "")) = "" Then
                    Return "Please Enter End Time. "
                End If

                Dim dateCheck As Date

                Try
                    dateCheck = CDate(ObjMasterSettings.shiftBeginTime)
                Catch ex As Exception
                    Return "Please enter valid Begin Time."
                End Try
                Try
                    dateCheck = CDate(ObjMasterSettings.shiftEndTime)
                Catch ex As Exception
                    Return "Please enter valid End Time. "
                End Try
                ' Only identical strings are rejected here. A begin time later than the end time
                ' is accepted and handled as an overnight shift by UpdateMasterDetails. The
                ' comparison is textual, so "9:00" and "09:00" are treated as different.
                If ObjMasterSettings.shiftBeginTime = ObjMasterSettings.shiftEndTime Then Return "Shift End Time should be greater than shift begin time."
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Returns a placeholder license of five zero groups unless DBTypeCode is 319. In that case
        ''' it recomputes ActivationCode, which it writes back to the caller ByRef, and reads the
        ''' first line of a .lic file in the application folder. The file is named by
        ''' EncryptPassword.getEncryptedPassword of that code, which is the same file SaveLicenseKey
        ''' writes.
        ''' </summary>
        Public Shared Function GetLicenseKey(ByRef ActivationCode As String)
            Dim lLicenseKey As String = "0000-0000-0000-0000-0000"
            If DBTypeCode = "319" Then
                ActivationCode = GetActivationCode()
                If ActivationCode <> "0" Then
                    Dim lpath As String = EncryptPassword.getEncryptedPassword(ActivationCode)
                    If File.Exists(My.Application.Info.DirectoryPath & "/" & lpath & ".lic") Then
                        Dim sr As StreamReader = File.OpenText(My.Application.Info.DirectoryPath & "/" & lpath & ".lic")
                        lLicenseKey = sr.ReadLine
                        sr.Close()
                    End If
                End If
            End If
            Return lLicenseKey
        End Function

        ''' <summary>
        ''' Builds the eight ';' fields that GetMasterSettingsDetails splits, encrypts them and
        ''' writes them to LiecenceKey, swallowing any failure. For DBTypeCode 319 the license goes
        ''' to the per-code .lic file and the first three fields are stored empty, giving a value
        ''' such as ";;;W;U;E;D;Status". Other types embed activation code, license and server name
        ''' directly.
        ''' </summary>
        Public Shared Sub SaveLicenseKey(ByVal ObjMasterSettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings)
            Dim lKey As String = ""
            Dim objDBCommand As OleDbCommand
            If DBTypeCode = "319" Then
                Try
                    If ObjMasterSettings.ActivationCode <> "0" Then
                        Dim lpath As String = EncryptPassword.getEncryptedPassword(ObjMasterSettings.ActivationCode)
                        Dim StreamWriter As System.IO.StreamWriter
                        StreamWriter = System.IO.File.CreateText(My.Application.Info.DirectoryPath & "/" & lpath & ".lic")
                        'Writing the text
                        StreamWriter.WriteLine(ObjMasterSettings.License)
                        'close the file.
                        StreamWriter.Close()
                    End If
                Catch ex As Exception

                End Try
                lKey = ";;;"
            Else
                lKey = ObjMasterSettings.ActivationCode & ";" & ObjMasterSettings.License & ";" & ObjMasterSettings.ServerName & ";"
            End If
            lKey = lKey & ObjMasterSettings.LastWebCheckDate & ";"
            lKey = lKey & ObjMasterSettings.WebURL & ";"
            lKey = lKey & ObjMasterSettings.ExpiryDate & ";"
            lKey = lKey & ObjMasterSettings.WebCheckDays & ";"
            lKey = lKey & ObjMasterSettings.LicenseStatus

            setupDB()
            objDBCommand = New OleDbCommand
            Try
                objDBCommand.CommandText = "Update torrania_MasterSettings set LiecenceKey='" & Encryption64.Encrypt(lKey, "CHANGEME") & "'"
                Dim objDataReader As OleDbDataReader
                objDataReader = MyExecuteReader(objDBCommand)
            Catch Ex As Exception

            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Asks the database engine for a host identifier. The 789 query is SQL Server's
        ''' serverproperty, 123 queries dual, and 456 reads a client address from pg_stat_activity.
        ''' It returns "" when no row comes back and "Default" on any exception. On that exception
        ''' path UnloadDB is not reached.
        ''' </summary>
        Public Shared Function GetServerName() As String
            Try
                Dim ServerName As String = ""
                setupDB()
                Dim objDBCommand As New OleDbCommand
                If DBTypeCode = "789" Then
                    objDBCommand.CommandText = "select serverproperty('MachineName')  as ServerName"
                ElseIf DBTypeCode = "123" Then
                    objDBCommand.CommandText = "SELECT UTL_INADDR.GET_HOST_NAME as ServerName from dual"
                ElseIf DBTypeCode = "456" Then
                    objDBCommand.CommandText = "select client_addr as ServerName from pg_catalog.pg_stat_activity limit 1"
                End If
                Dim objDataReader As OleDbDataReader
                objDataReader = MyExecuteReader(objDBCommand)
                If objDataReader.Read Then
                    ServerName = CStr(objDataReader.Item("ServerName"))
                End If
                UnloadDB(False)
                Return ServerName
            Catch ex As Exception
                Return "Default"
            End Try
        End Function

        ''' <summary>
        ''' For code 319, the code depends on a hardware id: the OS serial number, or else the first
        ''' network interface with a non-empty physical address. Once created, it is cached in a
        ''' .lic file named by the hashed id, so later calls return the same code. For other types
        ''' it is recomputed from the server name on every call. It returns "0" when no hardware id
        ''' is found or the file work fails.
        ''' </summary>
        Public Shared Function GetActivationCode() As String
            Dim lActivationCode As String = "0"
            If DBTypeCode = "319" Then
                Dim lHardWareNo As String = ""
                Try
                    lHardWareNo = GetOSSerialNumber()
                Catch ex As Exception
                    lHardWareNo = ""
                End Try
                If Trim(lHardWareNo) = "" Then
                    Try
                        Dim allNetworks As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
                        For Each network As NetworkInterface In allNetworks
                            lHardWareNo = network.GetPhysicalAddress().ToString()
                            If lHardWareNo <> "" Then
                                Exit For
                            End If
                        Next network

                    Catch ex As Exception

                    End Try
                End If
                Try
                    If Trim(lHardWareNo) <> "" Then
                        Dim lpath As String = EncryptPassword.getEncryptedPassword(lHardWareNo)
                        If File.Exists(My.Application.Info.DirectoryPath & "/" & lpath & ".lic") Then
                            Dim sr As StreamReader = File.OpenText(My.Application.Info.DirectoryPath & "/" & lpath & ".lic")
                            lActivationCode = sr.ReadLine
                            sr.Close()
                        Else
                            Dim lcode As Integer = 0
                            Dim lsum As Integer = 0
                            Dim i As Integer = 0
                            ' Characters that do not convert to an Integer throw and are skipped,
                            ' so only digits count. For "00330-80000" the sum is 3+3+8 = 14.
                            While lHardWareNo.Length > i
                                Try
                                    lcode = lHardWareNo.Substring(i, 1)
                                    lsum += lcode
                                Catch ex As Exception

                                End Try
                                i += 1
                            End While
                            ' Today's yyyyMMdd digits are joined with the sum as text, and the
                            ' fixed offset is added. GetMasterSettingsDetails and ExtendExpiryDate
                            ' subtract the same offset to recover the date.
                            Dim lDate As Long = CLng(Now.ToString("yyyyMMdd") & lsum) + 1234567899
                            lActivationCode = lDate.ToString
                            Dim sw As System.IO.StreamWriter
                            sw = System.IO.File.CreateText(My.Application.Info.DirectoryPath & "/" & lpath & ".lic")
                            'Writing the text
                            sw.WriteLine(lActivationCode)
                            'close the file.
                            sw.Close()
                        End If
                    End If
                Catch ex As Exception

                End Try
            Else
                Dim lServerName As String = GetServerName()
                Dim lcode As Integer = 0
                Dim lsum As Integer = 0
                Dim i As Integer = 0
                ' Adds the character codes of the server name and reduces the total modulo 99. For
                ' "AB", 65+66 = 131 and 131 Mod 99 = 32, so "32" is appended to the date digits.
                While lServerName.Length > i
                    Try
                        lcode = Asc(lServerName.Substring(i, 1))
                        lsum += lcode
                    Catch ex As Exception

                    End Try
                    i += 1
                End While
                lsum = lsum Mod 99
                Dim lDate As Long = CLng(Now.ToString("yyyyMMdd") & lsum) + 1234567899
                lActivationCode = lDate.ToString
            End If

            Return lActivationCode
        End Function

        ''' <summary>
        ''' Accepts a numeric key that starts with 3 and ends with 7. Digit 1 plus ten times digit 5
        ''' gives the extension in days, and digits 2, 3 and 4 give ones, tens and hundreds of a
        ''' checksum. That checksum must equal the current activation code's digit sum times 22, Mod
        ''' 222. For example, key 3624017 means 6+1*10 = 16 days and checksum 2+4*10+0*100 = 42,
        ''' which matches an activation digit sum of 12, because 264 Mod 222 = 42.
        ''' </summary>
        Public Shared Function ExtendExpiryDate(ByVal Key As String) As Boolean
            Dim lKey As Integer
            Try
                lKey = CInt(Key)
            Catch ex As Exception

                Return False
            End Try
            Dim ldate As Boolean = False
            Dim objMasterSettings As New eTimeTrackLiteLibrary.Data.Admin.MasterSettings
            Dim edate As Integer
            Dim checksum As Integer
            If CDbl(Key.Substring(0, 1)) = 3 And CDbl(Key.Substring(Key.Length - 1, 1)) = 7 Then
                edate = CInt(Key.Substring(1, 1)) + (CInt(Key.Substring(5, 1)) * 10)
                checksum = CInt(Key.Substring(2, 1)) + (CInt(Key.Substring(3, 1)) * 10) + (CInt(Key.Substring(4, 1)) * 100)
                Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                ' Loading the current settings also runs the full license refresh and save inside
                ' GetMasterSettingsDetails before the key is checked.
                GetMasterSettingsDetails(objMasterSettings, objErrorObj)
                Dim lKeySum As Integer = 0
                If Trim(objMasterSettings.ActivationCode) <> "0" Then
                    Dim lKeyCal As Object
                    Dim i As Integer = 0
                    While objMasterSettings.ActivationCode.Length > i
                        lKeyCal = CInt(objMasterSettings.ActivationCode.Substring(i, 1))
                        lKeySum += lKeyCal
                        i += 1
                    End While
                End If
                lKeySum = (lKeySum * 22) Mod 222
                If lKeySum = checksum Then
                    ldate = True
                Else
                    ldate = False
                End If
            Else
                ldate = False
            End If
            ' The new expiry is counted from the activation date embedded in the code, not from
            ' today, and is saved at once through SaveLicenseKey.
            If ldate Then
                Dim ldate1 As Long = CLng(objMasterSettings.ActivationCode) - 1234567899
                Dim datestr As String = ldate1.ToString.Substring(0, 8)
                Dim activationdate As Date = CDate(datestr.Substring(0, 4) & "-" & datestr.Substring(4, 2) & "-" & datestr.Substring(6, 2))
                objMasterSettings.ExpiryDate = DateAdd(DateInterval.Day, edate, activationdate).ToString("yyyy-MM-dd")
                SaveLicenseKey(objMasterSettings)
            End If
            Return ldate
        End Function

        ''' <summary>
        ''' Checks a license of dash-separated four-digit groups against the activation code and
        ''' DBTypeCode. On success it sets the employee and device limits ByRef. Separately, it sets
        ''' WebLicense or BIOLicense to True when group six matches their checksums; it never sets
        ''' them back to False.
        ''' </summary>
        Public Shared Function ValidateLicense(ByVal varLicense As String, ByVal ActivationCode As String, ByRef varEmployee As Integer, ByRef varDevice As Integer, Optional ByRef WebLicense As Boolean = False, Optional ByRef BIOLicense As Boolean = False) As Boolean
            Dim ldecode As Boolean = False

            If ActivationCode = "0" Then
                Return False
            End If

            Dim flag As Integer = 0
            Dim lsplit() As String = varLicense.Split("-"c)
            Dim sum As Integer
            'Validate Format
            If lsplit.Length <= 6 Then
                flag = 0
                Try
                    While flag < 6
                        If lsplit(flag).Length = 4 Then
                            Try
                                sum = CInt(lsplit(flag))
                            Catch ex As Exception
                                Return ldecode
                            End Try

                        Else
                            Return ldecode
                        End If
                        flag += 1
                    End While
                Catch ex As Exception

                End Try
                'Validate License key
            Else
                Return ldecode
            End If
            Dim lDate As Integer = 0
            Dim lActivationdate As Integer = 0
            Dim lLicenseSum As Integer = 0
            If Trim(ActivationCode) <> "0" Then
                flag = 0
                While ActivationCode.Length > flag
                    lDate = CInt(ActivationCode.Substring(flag, 1))
                    lActivationdate += lDate
                    flag += 1
                End While
            End If

            ' chksum is the activation code's digit sum as three characters. Its first, third and
            ' second characters must appear at positions 5, 11 and 16 of the license, which are
            ' the first character of group two and the second characters of groups three and four.
            Dim chksum As String = CommonFunctions.PrefixZero(lActivationdate, 3)

            If varLicense.Substring(5, 1) = chksum.Substring(0, 1) And varLicense.Substring(11, 1) = chksum.Substring(2, 1) And varLicense.Substring(16, 1) = chksum.Substring(1, 1) Then
                ' DBTypeCode's third, second and first characters must appear at positions 0, 7
                ' and 17. This ties a license to one database type.
                If varLicense.Substring(0, 1) = DBTypeCode.Substring(2, 1) And varLicense.Substring(7, 1) = DBTypeCode.Substring(1, 1) And varLicense.Substring(17, 1) = DBTypeCode.Substring(0, 1) Then
                    ldecode = True
                Else
                    ldecode = False
                End If
            Else
                ldecode = False
            End If

            ' Sums the digits of positions 0 to 18, which are the first four groups; the dashes
            ' fail CInt and add nothing because lDate is reset first.
            flag = 0
            While flag < 19
                lDate = 0
                Try
                    lDate = CInt(varLicense.Substring(flag, 1))
                    lLicenseSum += lDate
                Catch ex As Exception

                End Try
                flag += 1
            End While

            ' Group five, at 1-based Mid position 21, must equal sum*999 Mod 9999. For a digit sum
            ' of 40 that is 39960 Mod 9999 = 9963.
            If ((lLicenseSum * 999) Mod 9999) <> CInt(Mid(varLicense, 21, 4)) Then
                ldecode = False
            End If

            If ldecode Then
                ' String + String concatenates here, so characters 18, 3 and 13 form a three-digit
                ' number. For '0','2','5' that is 25, times 100, which gives 2500 employees.
                ' Devices come from characters 12, 2 and 6 with no multiplier.
                varEmployee = CInt(varLicense.Substring(18, 1) + varLicense.Substring(3, 1) + varLicense.Substring(13, 1)) * 100
                varDevice = CInt(varLicense.Substring(12, 1) + varLicense.Substring(2, 1) + varLicense.Substring(6, 1))
            End If
            Try
                ' Group six, at 1-based Mid position 26, enables web use when it equals sum*888
                ' Mod 8888, which for a sum of 40 is 8856. The block below uses sum*777 Mod 7777
                ' in the same way, which gives 7749.
                If ((lLicenseSum * 888) Mod 8888 = CInt(Mid(varLicense, 26, 4))) Then
                    WebLicense = True
                End If
            Catch ex As Exception

            End Try
            Try
                If ((lLicenseSum * 777) Mod 7777 = CInt(Mid(varLicense, 26, 4))) Then
                    BIOLicense = True
                End If
            Catch ex As Exception

            End Try

            Return ldecode
        End Function

        ''' <summary>
        ''' Fills the support contact fields, starting from the built-in name, location and website
        ''' defaults. For the sqloledb and OraOLEDB.Oracle providers they come from columns C1 to C5
        ''' of the settings row. Otherwise they come from the first five lines of support.txt in the
        ''' application base folder. Any failure is swallowed and leaves the defaults, and Address2
        ''' and CompanyContactNo keep the caller's values in that case.
        ''' </summary>
        Public Shared Sub LoadCompanyDetails(ByRef SupportingCompanyName As String, ByRef Address1 As String, ByRef Address2 As String, ByRef CompanyContactNo As String, ByRef Website As String)
            Website = "http://www.support.example"
            SupportingCompanyName = "Sample Support Company"
            Address1 = "Sample City - Sample Country"
            Try
                setupDB()
                If objOLEConnection.Provider = "sqloledb" Or objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                    Dim objDBCommand As New OleDbCommand
                    objDBCommand.CommandText = "select C1,C2,C3,C4,C5 from torrania_MasterSettings"
                    Dim objDataReader As OleDbDataReader
                    objDataReader = MyExecuteReader(objDBCommand)
                    If objDataReader.Read Then
                        SupportingCompanyName = CStr(objDataReader.Item("C1"))
                        Address1 = CStr(objDataReader.Item("C2"))
                        Address2 = CStr(objDataReader.Item("C3"))
                        CompanyContactNo = CStr(objDataReader.Item("C4"))
                        Website = CStr(objDataReader.Item("C5"))
                    End If
                Else
                    Dim sr As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "\support.txt")
                    Using sr
                        sr.BaseStream.Seek(0, SeekOrigin.Begin)
                        SupportingCompanyName = sr.ReadLine()
                        Address1 = sr.ReadLine()
                        Address2 = sr.ReadLine()
                        CompanyContactNo = sr.ReadLine()
                        Website = sr.ReadLine()
                        sr.Close()
                    End Using
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Mirrors LoadCompanyDetails, so the five values must be written in the same order it
        ''' reads them. The database branch uses an UPDATE ... FROM form over the settings table.
        ''' The file branch opens support.txt with FileMode.Truncate, which throws if the file does
        ''' not exist; that exception is swallowed like any other.
        ''' </summary>
        Public Shared Sub SaveCompanyDetails(ByVal SupportingCompanyName As String, ByVal Address1 As String, ByVal Address2 As String, ByVal CompanyContactNo As String, ByVal Website As String)
            Try
                setupDB()
                If objOLEConnection.Provider = "sqloledb" Or objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                    Dim objDBCommand As New OleDbCommand
                    objDBCommand.CommandText = "Update torrania_MasterSettings set C1='" & Replace(SupportingCompanyName, "'", "''") & "',C2='" & Replace(Address1, "'", "''") & "',C3='" & Replace(Address2, "'", "''") & "',C4='" & Replace(CompanyContactNo, "'", "''") & "',C5='" & Replace(Website, "'", "''") & "' from torrania_MasterSettings"
                    MyExecuteNonQuery(objDBCommand)
                Else
                    Dim fp As String = AppDomain.CurrentDomain.BaseDirectory & "\Support.txt"

                    Dim fs As New IO.FileStream(fp, IO.FileMode.Truncate, IO.FileAccess.Write)
                    Dim sw As New System.IO.StreamWriter(fs)
                    sw.BaseStream.Seek(0, SeekOrigin.End)
                    sw.WriteLine(SupportingCompanyName)
                    sw.WriteLine(Address1)
                    sw.WriteLine(Address2)
                    sw.WriteLine(CompanyContactNo)
                    sw.WriteLine(Website)
                    sw.Close()
                    fs.Close()
                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Runs a WMI query on Win32_OperatingSystem and returns the first non-empty SerialNumber,
        ''' or "" when there is none. GetActivationCode catches any WMI exception from here and
        ''' falls back to a network address.
        ''' </summary>
        Public Shared Function GetOSSerialNumber() As String

            Dim SerNo As String = ""
            Dim objCS As ManagementObjectSearcher
            Dim objcol As ManagementObjectCollection
            Dim strObject As String
            strObject = "Select SerialNumber from  Win32_operatingSystem "
            objCS = New System.Management.ManagementObjectSearcher(strObject)
            objcol = objCS.Get
            For Each objMC As ManagementObject In objcol
                SerNo = DirectCast(objMC.Item("SerialNumber"), String)
                If SerNo <> "" Then
                    Return SerNo
                End If
            Next
            Return SerNo
        End Function

#End Region

    End Class
#End Region

End Namespace
