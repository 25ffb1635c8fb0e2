Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.Odbc
Imports eTimeTrackLiteLibrary.Utilities
Imports System.IO

Namespace Manage
    ''' <summary>
    ''' Groups the data-access routines for devices, device logs, punch details, employee
    ''' biometrics, device commands and export settings. Every method is Shared, so callers use the
    ''' class name; inheriting DatabaseConnection supplies the helpers (setupDB, MyExecuteReader,
    ''' MyExecuteNonQuery, MyFill, UnloadDB, setupDB1) and the shared objOLEConnection and
    ''' objOleDBCommand. Two styles sit side by side. Most methods call setupDB and build SQL by
    ''' string concatenation with # date literals. The serial-number and ForWeb methods open their
    ''' own connection from setupDB1 and pass values as positional ? parameters through
    ''' AddWebParameter and RefineQueryForWeb.
    ''' </summary>
    Public Class DeviceManagement
        Inherits DatabaseConnection


#Region " functions and procedures "

        Private objErrorObj As New ErrorObj

        ''' <summary>
        ''' Records one downloaded punch. The device's configured direction decides what goes into
        ''' Direction, and the raw reported direction is kept in c1. A punch already stored for the
        ''' same UserId and LogDate is reported as "duplicate" instead of being inserted. After a
        ''' new insert, any older rows with that same key are pruned and the device's
        ''' LastLogDownloadDate moves to this punch's time. Whether new or duplicate, the punch is
        ''' then offered to UploadLogsToPunchTimeDetailsTable unless the provider is
        ''' OraOLEDB.Oracle. objError is always replaced by a new ErrorObj, so callers read the
        ''' outcome from it after the call.
        ''' </summary>
        Public Shared Sub AddDeviceLogs(ByVal objDeviceLogs As DeviceLogs, ByRef objError As ErrorObj)
            ' Stays Nothing when the device row is missing or its DeviceDirection matches none of
            ' the four cases below. String concatenation then writes it as an empty Direction, the
            ' same value the "altinout" case gives.
            Dim DeviceDirection As String
            Try
                setupDB()

                Dim objOleDbCommand1 As OleDbCommand
                Dim objOleDbDataReader1 As OleDbDataReader
                objOleDbCommand1 = New OleDbCommand("Select DeviceDirection from torrania_Devices where DeviceId=" & objDeviceLogs.DeviceId)
                objOleDbDataReader1 = MyExecuteReader(objOleDbCommand1)

                If objOleDbDataReader1.Read() Then
                    ' Maps the device setting to the stored direction. A device set to "in" or
                    ' "out" forces that value whatever the punch reported. "altinout" stores an
                    ' empty direction so the punch-table step labels it later, and "inout" keeps
                    ' the direction the device reported with this punch. For example, a punch
                    ' reported as "out" on an "in" device is stored with Direction "in" and c1
                    ' "out".
                    Select Case objOleDbDataReader1("DeviceDirection")
                        Case "in"
                            DeviceDirection = "in"
                        Case "out"
                            DeviceDirection = "out"
                        Case "altinout"
                            DeviceDirection = ""
                        Case "inout"
                            DeviceDirection = objDeviceLogs.DeviceDirection
                    End Select
                End If
                objOleDbDataReader1.Close()

                Dim objOleDbCommand As OleDbCommand
                Dim objOleDbDataReader2 As OleDbDataReader
                ' The duplicate key is the employee code plus the exact punch time; DeviceId is
                ' not part of it. If the same code punches at the same instant on two devices, the
                ' punch is stored once and the second call reports "duplicate".
                objOleDbCommand = New OleDbCommand("Select 1 from torrania_DeviceLogs where UserId='" & objDeviceLogs.DeviceEmpCode & "' and LogDate=#" & objDeviceLogs.LogDateInString & "#")
                objOleDbDataReader2 = MyExecuteReader(objOleDbCommand)
                If Not objOleDbDataReader2.Read Then
                    objOleDbDataReader2.Close()
                    Dim objOleDbCommand2 As OleDbCommand
                    ' Direction receives the mapped value and c1 the direction the device itself
                    ' reported. UpdateDeviceById later copies c1 back into Direction when a device
                    ' is switched to "inout", so c1 must keep the raw value even when Direction
                    ' was forced. WorkCode and DownloadDate are written as quoted text.
                    objOleDbCommand2 = New OleDbCommand("Insert into torrania_DeviceLogs(DeviceId,LogDate,UserId,Direction,DownloadDate,WorkCode,c1) values(" & objDeviceLogs.DeviceId & ",'" & objDeviceLogs.LogDateInString & "','" & Trim(objDeviceLogs.DeviceEmpCode) & "','" & DeviceDirection & "','" & objDeviceLogs.DownloadDate & "','" & objDeviceLogs.WorkCode & "','" & objDeviceLogs.DeviceDirection & "')")
                    MyExecuteNonQuery(objOleDbCommand2)

                    Dim objOleDbCommand3 As OleDbCommand
                    Dim objOleDbDataReader3 As OleDbDataReader
                    ' Ordering by DeviceLogId descending puts the row with the largest id first
                    ' among all rows sharing this employee code and punch time.
                    objOleDbCommand3 = New OleDbCommand("Select DeviceLogId from torrania_DeviceLogs where UserId='" & objDeviceLogs.DeviceEmpCode & "' and LogDate=#" & objDeviceLogs.LogDateInString & "# order by DeviceLogId desc")
                    objOleDbDataReader3 = MyExecuteReader(objOleDbCommand3)
                    ' This first Read steps over the row with the largest DeviceLogId, so that row
                    ' is the one kept; only rows after it reach the delete loop below.
                    objOleDbDataReader3.Read()

                    ' Each further row shares the employee code and punch time of the kept row and
                    ' is deleted by its own DeviceLogId.
                    While objOleDbDataReader3.Read()
                        Dim objOleDbCommand5 As OleDbCommand
                        objOleDbCommand5 = New OleDbCommand("delete  from torrania_DeviceLogs where DeviceLogId=" & objOleDbDataReader3("DeviceLogId"))
                        objOleDbDataReader3.Close()
                        MyExecuteNonQuery(objOleDbCommand5)
                    End While

                    Dim objOleDbCommand4 As OleDbCommand
                    Dim objOleDbDataReader4 As OleDbDataReader
                    ' The device's LastLogDownloadDate is set to this punch's time, not to the
                    ' latest time seen. The value GetLastLogDownloadDate returns therefore follows
                    ' the order in which callers add logs. The update is issued through
                    ' MyExecuteReader, and the returned reader is only closed.
                    objOleDbCommand4 = New OleDbCommand("Update torrania_Devices set LastLogDownloadDate='" & objDeviceLogs.LogDateInString & "'  where DeviceId= " & objDeviceLogs.DeviceId & "")
                    objOleDbDataReader4 = MyExecuteReader(objOleDbCommand4)
                    objOleDbDataReader4.Close()

                    ' A fresh ErrorObj with no message set here marks a new punch. The duplicate
                    ' branch sets Message to "duplicate" instead, which callers can test for.
                    objError = New ErrorObj
                Else
                    objError = New ErrorObj
                    objError.Message = "duplicate"
                End If

                ' The punch-table step has its own empty Catch, so a failure there never changes
                ' objError or the result of the log insert.
                Try
                    ' The punch-table queries use TOP, # date literals and Convert, and they run
                    ' only when the connection's Provider is not exactly "OraOLEDB.Oracle". The
                    ' step also runs for duplicates. It receives the mapped direction, which is
                    ' empty for "altinout" devices.
                    If objOLEConnection.Provider <> "OraOLEDB.Oracle" Then
                        UploadLogsToPunchTimeDetailsTable(objDeviceLogs, DeviceDirection, objError)
                    End If
                Catch ex As Exception
                End Try
            Catch ex As Exception
                ' The Catch replaces objError so its Message carries the exception text, then
                ' calls UnloadDB(True). The Finally block calls UnloadDB(True) again on this path
                ' and once on every other path.
                objError = New ErrorObj
                objError.Message = ex.Message
                UnloadDB(True)
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Copies one punch into torrania_PunchTimeDetails, keyed by a six-digit ticket number. It
        ''' opens no connection and catches nothing, so it must run while the caller's connection
        ''' from setupDB is ready, and any exception goes back to the caller; AddDeviceLogs wraps it
        ''' in an empty Catch. A punch whose direction equals the employee's previous punch is
        ''' dropped. An empty direction becomes "In/Out" when an earlier punch exists. Each stored
        ''' punch gets the next serial number for its day.
        ''' </summary>
        Public Shared Sub UploadLogsToPunchTimeDetailsTable(ByVal objDeviceLogs As DeviceLogs, ByVal PunchDirection As String, ByRef objError As ErrorObj)
            Dim DeviceSName As String
            Dim objLastPunchOleDbDataReader As OleDbDataReader
            Dim objSerialNoOleDbDataReader As OleDbDataReader
            Dim objLastPunchOleDbCommand As OleDbCommand
            Dim objSerialNoOleDbCommand As OleDbCommand
            Dim LogDate As String
            Dim LogDay As String
            Dim SerialNo As String
            ' The employee code is left-padded with zeros to six characters, so "42" becomes
            ' "000042". Codes of six or more characters pass through unchanged, and every query
            ' here uses this padded form.
            Dim TicketNumber As String = objDeviceLogs.DeviceEmpCode.PadLeft(6, "0"c)
            DeviceSName = ""
            LogDate = objDeviceLogs.LogDateInString
            ' Only the day part of the punch time, as yyyy-MM-dd, is kept for the per-day serial
            ' number. CDate parses LogDateInString with the current culture, so an unparsable
            ' string throws before any query runs.
            LogDay = CDate(objDeviceLogs.LogDateInString).ToString("yyyy-MM-dd")
            Dim objDeviceOleDbDataReader As OleDbDataReader
            Dim objExistsOleDbDataReader As OleDbDataReader
            Dim objDeviceOleDbCommand As OleDbCommand
            Dim objExistsOleDbCommand As OleDbCommand
            Dim objInsertOleDbCommand As OleDbCommand

            ' Finds the direction of the most recent punch strictly before this one, however many
            ' days back it lies.
            objLastPunchOleDbCommand = New OleDbCommand("select top 1 INOUT from  torrania_PunchTimeDetails where  tktno='" & TicketNumber & "' and date<#" & objDeviceLogs.LogDateInString & "# order by date desc")
            objLastPunchOleDbDataReader = MyExecuteReader(objLastPunchOleDbCommand)
            ' With no earlier punch nothing changes: an empty direction stays empty and any
            ' direction is accepted. With an earlier punch, an empty direction becomes "In/Out",
            ' and a direction equal to the previous one ends the method without inserting. So two
            ' consecutive "in" punches keep only the first, while "in" followed by "out" keeps
            ' both.
            If objLastPunchOleDbDataReader.Read() Then
                If PunchDirection = "" Then
                    PunchDirection = "In/Out"
                ElseIf objLastPunchOleDbDataReader("INOUT") = PunchDirection Then
                    Exit Sub
                End If
            End If
            objLastPunchOleDbDataReader.Close()

            SerialNo = ""
            ' Takes the largest sno among the employee's punches on the same day. Convert with
            ' style 120 turns the stored date into its yyyy-mm-dd text so it can be compared with
            ' the day literal.
            objSerialNoOleDbCommand = New OleDbCommand("Select max(sno) from torrania_PunchTimeDetails where tktno='" & TicketNumber & "' and Convert(varchar(11), date, 120)=#" & LogDay & "#")
            objSerialNoOleDbDataReader = MyExecuteReader(objSerialNoOleDbCommand)
            ' An aggregate query returns one row even when nothing matches, so this branch runs on
            ' every successful query. The DBNull test covers the first punch of the day.
            If objSerialNoOleDbDataReader.Read() Then
                If IsDBNull(objSerialNoOleDbDataReader(0)) Then
                    SerialNo = CStr(1)
                Else
                    ' Next serial for the day: if the largest existing sno is 3, this punch gets
                    ' "4"; the first punch of the day gets "1".
                    SerialNo = CStr(CInt(objSerialNoOleDbDataReader(0)) + 1)
                End If
                objSerialNoOleDbDataReader.Close()

                ' The device short name goes into the flag column. It stays empty when the
                ' DeviceId has no device row.
                objDeviceOleDbCommand = New OleDbCommand("Select DeviceSName from torrania_Devices where DeviceId=" & objDeviceLogs.DeviceId)
                objDeviceOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                If objDeviceOleDbDataReader.Read() Then
                    DeviceSName = CStr(objDeviceOleDbDataReader(0))
                End If
                objDeviceOleDbDataReader.Close()

                ' A last check on ticket number and exact punch time keeps a repeated download
                ' from inserting the same punch twice, even when the direction check above let it
                ' through.
                objExistsOleDbCommand = New OleDbCommand("Select 1 from torrania_PunchTimeDetails where tktno='" & TicketNumber & "' and date=#" & objDeviceLogs.LogDateInString & "#")
                objExistsOleDbDataReader = MyExecuteReader(objExistsOleDbCommand)
                If Not objExistsOleDbDataReader.Read() Then
                    ' hhmm, tmmm and hh_mm are always written as 0, and sno and the direction come
                    ' from the steps above. LogDate is inserted as the original timestamp string,
                    ' not the day-only form.
                    objInsertOleDbCommand = New OleDbCommand("Insert into torrania_PunchTimeDetails(tktno,hhmm,tmmm,hh_mm,flag,date,sno,INOUT) values('" & TicketNumber & "'," & 0 & "," & 0 & "," & 0 & ",'" & DeviceSName & "','" & LogDate & "'," & SerialNo & ",'" & PunchDirection & "')")
                    MyExecuteNonQuery(objInsertOleDbCommand)
                End If
                objExistsOleDbDataReader.Close()
            End If
        End Sub

        ''' <summary>
        ''' Reads back the LastLogDownloadDate that AddDeviceLogs writes for the device. The ByRef
        ''' output is left as it was when no device row exists. A NULL column makes the implicit
        ''' conversion to String throw, and the exception text then lands in a new ErrorObj. Instead
        ''' of UnloadDB, the Finally disposes the inherited objOleDBCommand and closes and disposes
        ''' the inherited connection itself.
        ''' </summary>
        Public Shared Sub GetLastLogDownloadDate(ByVal DeviceId As Integer, ByRef LastDownloadLogDate As String, ByRef objError As ErrorObj)
            Dim objLastLogOleDbDataReader As OleDbDataReader
            Dim objLastLogOleDbCommand As OleDbCommand
            Try
                setupDB()
                objLastLogOleDbCommand = New OleDbCommand("Select LastLogDownloadDate from torrania_Devices where DeviceId=" & DeviceId)
                objLastLogOleDbDataReader = MyExecuteReader(objLastLogOleDbCommand)
                If objLastLogOleDbDataReader.Read() Then
                    LastDownloadLogDate = objLastLogOleDbDataReader("LastLogDownloadDate")
                End If
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOLEConnection.State = ConnectionState.Closed) Then
                    objOLEConnection.Close()
                End If
                objOLEConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Fills the remaining fields of the passed Device from its row, looked up by the DeviceId
        ''' the caller already set; when no row matches, the fields stay as they were. objError must
        ''' already exist, because the Catch only sets its Message. A NULL in any read column makes
        ''' the implicit conversion throw, leaving only the fields read before it filled.
        ''' </summary>
        Public Shared Sub GetDeviceDetailsById(ByRef objDevice As Device, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDeviceOleDbDataReader As OleDbDataReader
                Dim objDeviceOleDbCommand As New OleDbCommand
                objDeviceOleDbCommand.CommandText = "select * from torrania_Devices where DeviceId= " & objDevice.DeviceId & ""
                objDeviceOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                If objDeviceOleDbDataReader.Read() Then
                    objDevice.DeviceFName = objDeviceOleDbDataReader("DeviceFName")
                    objDevice.DeviceSName = objDeviceOleDbDataReader("DeviceSName")
                    objDevice.ConnectionType = objDeviceOleDbDataReader("ConnectionType")
                    objDevice.DeviceDirection = objDeviceOleDbDataReader("DeviceDirection")
                    objDevice.IpAddress = objDeviceOleDbDataReader("IpAddress")
                    objDevice.BaudRate = objDeviceOleDbDataReader("BaudRate")
                    objDevice.ComPort = objDeviceOleDbDataReader("ComPort")
                    objDevice.SerialNumber = objDeviceOleDbDataReader("SerialNumber")
                    objDevice.CommKey = objDeviceOleDbDataReader("CommKey")
                    objDevice.DeviceType = objDeviceOleDbDataReader("DeviceType")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up a device by short name; DeviceId keeps its incoming value when no device
        ''' matches. The id is converted to a string and back to Integer by the assignment. objError
        ''' must already exist for the Catch to record a message.
        ''' </summary>
        Public Shared Sub GetDeviceIdByName(ByVal DeviceName As String, ByRef DeviceId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDeviceOleDbDataReader As OleDbDataReader
                Dim objDeviceOleDbCommand As New OleDbCommand
                objDeviceOleDbCommand.CommandText = "select * from torrania_Devices where DeviceSName= '" & DeviceName & "'"
                objDeviceOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                If objDeviceOleDbDataReader.Read() Then
                    DeviceId = CStr(objDeviceOleDbDataReader("DeviceId"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns, as strings, how many Fingerprint and Face rows the active employee with the
        ''' given device code has in torrania_EmployeesBio. The join with the bio table yields one
        ''' row per bio record, each carrying the same two counts from the correlated subqueries, so
        ''' reading the first row is enough. An employee with no bio rows produces no rows, and the
        ''' outputs stay unchanged.
        ''' </summary>
        Public Shared Sub getFpAndFaceServerCount(ByVal EmployeeCodeInDevice As String, ByRef FpCount As String, ByRef FaceCount As String, ByRef objError As ErrorObj)
            Dim objCountOleDbDataReader As OleDbDataReader
            Dim objCountOleDbCommand As OleDbCommand
            Try
                setupDB()
                objCountOleDbCommand = New OleDbCommand
                objCountOleDbCommand = New OleDbCommand(" SELECT top 9999999  torrania_EmployeesBio.EmployeeId,(Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Fingerprint') AS FPCount, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Face') AS FaceCount FROM torrania_EmployeesBio INNER JOIN torrania_Employees ON torrania_EmployeesBio.EmployeeId = torrania_Employees.EmployeeId where torrania_Employees.EmployeeCodeInDevice='" & EmployeeCodeInDevice & "' and RecordStatus=1")
                ' The Oracle provider gets the same query without TOP; every other provider runs
                ' the TOP form built above.
                If objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                    objCountOleDbCommand = New OleDbCommand(" SELECT  torrania_EmployeesBio.EmployeeId,(Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Fingerprint') AS FPCount, (Select Count(1) from torrania_EmployeesBio where torrania_EmployeesBio.EmployeeId=torrania_Employees.EmployeeId and BioType='Face') AS FaceCount FROM torrania_EmployeesBio INNER JOIN torrania_Employees ON torrania_EmployeesBio.EmployeeId = torrania_Employees.EmployeeId where torrania_Employees.EmployeeCodeInDevice='" & EmployeeCodeInDevice & "' and RecordStatus=1")
                End If
                objCountOleDbDataReader = MyExecuteReader(objCountOleDbCommand)
                If objCountOleDbDataReader.Read() Then
                    FpCount = objCountOleDbDataReader("FPCount")
                    FaceCount = objCountOleDbDataReader("FaceCount")
                End If
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOLEConnection.State = ConnectionState.Closed) Then
                    objOLEConnection.Close()
                End If
                objOLEConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Stores device-side data for one employee. Password, card and group are updated only when
        ''' they carry a value. Fingerprint templates replace existing rows with the same version
        ''' and BioId, and a face template replaces every face row of that version. FromSensorId
        ''' chooses the fingerprint numbering: at -1 the templates are stored as BioId 0, 1, 2 in
        ''' list order; otherwise only the first template is stored, under BioId FromSensorId.
        ''' objErrorObj must already exist, as the Catch only sets its Message; a Nothing arrFP
        ''' throws and is reported there.
        ''' </summary>
        Public Shared Sub SaveEmployeeBio(ByVal EmployeeId As Integer, ByVal Password As String, ByVal Card As String, ByVal Group As Integer, ByVal arrFP As ArrayList, ByVal Face As String, ByVal BioVer As String, ByRef objErrorObj As ErrorObj, Optional ByVal FromSensorId As Integer = -1)
            Try
                setupDB()

                ' An empty password and the value "0" both mean none, so neither overwrites the
                ' stored password. The card check below follows the same rule.
                If Password <> "" And Password <> "0" Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeDevicePassword='" & Password & "' where EmployeeId=" & EmployeeId)
                    MyExecuteNonQuery(objOleDbCommand)
                End If

                If Card <> "" And Card <> "0" Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeRFIDNumber='" & Card & "' where EmployeeId=" & EmployeeId)
                    MyExecuteNonQuery(objOleDbCommand)
                End If

                ' A group of 0 means none, so the stored group is kept; any other value is written
                ' as quoted text.
                If Not Group = 0 Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeDeviceGroup='" & Group & "' where EmployeeId=" & EmployeeId)
                    MyExecuteNonQuery(objOleDbCommand)
                End If

                If arrFP.Count > 0 Then
                    Dim i As Integer
                    Dim fpid As Integer = FromSensorId

                    ' Example: three templates with FromSensorId -1 give BioIds 0, 1 and 2. The
                    ' same list with FromSensorId 5 stores only the first template, as BioId 5,
                    ' and then leaves the loop.
                    For i = 0 To arrFP.Count - 1
                        If FromSensorId = -1 Then fpid = i

                        Dim objOleDbCommand As OleDbCommand
                        ' Delete-then-insert keeps at most one row per employee, Fingerprint,
                        ' version and BioId from this method. Saving the same finger again
                        ' replaces its template instead of adding a second row.
                        objOleDbCommand = New OleDbCommand("Delete from torrania_EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Fingerprint' and BioVersion='" & BioVer & "' and BioId=" & fpid)
                        MyExecuteNonQuery(objOleDbCommand)

                        Dim objOleDbCommand2 As OleDbCommand
                        objOleDbCommand2 = New OleDbCommand("Insert into torrania_EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Fingerprint','" & BioVer & "'," & fpid & ",'" & arrFP(i) & "')")
                        MyExecuteNonQuery(objOleDbCommand2)
                        If Not FromSensorId = -1 Then Exit For
                    Next
                End If

                If Face <> "" Then
                    Dim objOleDbCommand As OleDbCommand
                    ' All face rows of this version are removed whatever their BioId, and the new
                    ' face is always stored as BioId 0.
                    objOleDbCommand = New OleDbCommand("Delete  from torrania_EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Face' and BioVersion='" & BioVer & "'")
                    MyExecuteNonQuery(objOleDbCommand)

                    Dim objOleDbCommand2 As OleDbCommand
                    objOleDbCommand2 = New OleDbCommand("Insert into torrania_EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Face','" & BioVer & "',0,'" & Face & "')")
                    MyExecuteNonQuery(objOleDbCommand2)
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Keeps a run-length history of device states. When the newest status row for the device
        ''' (largest DeviceStatusId) holds the same status, only its LastDeviceStatusOn is
        ''' refreshed. A different status, or no earlier row, adds a new row. Reporting "Online",
        ''' "Online", "Offline" therefore leaves two rows, the first touched twice. Times come from
        ''' the local clock as yyyy-MM-dd HH:mm:ss text. objError must already exist for the Catch
        ''' to set its Message.
        ''' </summary>
        Public Shared Sub AddDeviceStatus(ByVal DeviceId As Integer, ByVal DeviceStatus As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objStatusOleDbDataReader As OleDbDataReader
                Dim objStatusOleDbCommand As OleDbCommand
                objStatusOleDbCommand = New OleDbCommand(" select * from torrania_DevicesStatus where DeviceId=" & DeviceId & " order by DeviceStatusId desc")
                objStatusOleDbDataReader = MyExecuteReader(objStatusOleDbCommand)
                If objStatusOleDbDataReader.Read() Then
                    If objStatusOleDbDataReader("DeviceStatus") <> DeviceStatus Then
                        Dim objInsertOleDbCommand As OleDbCommand
                        objInsertOleDbCommand = New OleDbCommand(" insert into torrania_DevicesStatus(DeviceId,DeviceStatus,LastDeviceStatusOn) values(" & DeviceId & ",'" & DeviceStatus & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                        MyExecuteNonQuery(objInsertOleDbCommand)
                        objInsertOleDbCommand.Dispose()
                    Else
                        Dim objUpdateOleDbCommand As OleDbCommand
                        objUpdateOleDbCommand = New OleDbCommand(" Update torrania_DevicesStatus set LastDeviceStatusOn='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' where DeviceStatusId=" & objStatusOleDbDataReader("DeviceStatusId"))
                        MyExecuteNonQuery(objUpdateOleDbCommand)
                        objUpdateOleDbCommand.Dispose()
                    End If
                Else
                    Dim objInsertOleDbCommand As OleDbCommand
                    objInsertOleDbCommand = New OleDbCommand(" insert into torrania_DevicesStatus(DeviceId,DeviceStatus,LastDeviceStatusOn) values(" & DeviceId & ",'" & DeviceStatus & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                    MyExecuteNonQuery(objInsertOleDbCommand)
                    objInsertOleDbCommand.Dispose()
                End If
                objStatusOleDbDataReader.Close()
                objStatusOleDbCommand.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Validates the device, inserts it, and returns the largest DeviceId after the insert as
        ''' LastAddedDeviceId. setupDB is called only after ValidateDevice, because each uniqueness
        ''' check inside it sets up and unloads the connection itself. When validation fails, Exit
        ''' Sub still runs the Finally, so UnloadDB(False) is called even though this method did not
        ''' call setupDB. objError must already exist, since its Message is assigned at once.
        ''' </summary>
        Public Shared Sub AddDevice(ByRef LastAddedDeviceId As Integer, ByVal objDevice As Device, ByRef objError As ErrorObj)
            Try
                Dim objMaxIdOleDbDataReader As OleDbDataReader
                Dim objInsertOleDbCommand As OleDbCommand
                Dim objMaxIdOleDbCommand As OleDbCommand

                objError.Message = ValidateDevice(objDevice)
                If objError.Message <> "" Then
                    Exit Sub
                End If
                setupDB()

                ' A new device starts with TransactionStamp and OpStamp "0" and a fixed LastPing,
                ' and its DownLoadType is written as an integer.
                ' GetDeviceTransactionStampAndOpStampAndTimeZoneBySerialNumber reads these stamps
                ' back by serial number.
                objInsertOleDbCommand = New OleDbCommand("Insert into torrania_Devices(DeviceFName,DeviceSName,SerialNumber,DeviceDirection,ConnectionType,IpAddress,BaudRate,ComPort,CommKey,TransactionStamp,OpStamp,LastPing,DeviceType,DownLoadType,TimeZone) values('" & objDevice.DeviceFName & "','" & objDevice.DeviceSName & "','" & objDevice.SerialNumber & "','" & objDevice.DeviceDirection & "','" & objDevice.ConnectionType & "','" & objDevice.IpAddress & "','" & objDevice.BaudRate & "','" & objDevice.ComPort & "','" & objDevice.CommKey & "','0','0','1900-01-01','" & objDevice.DeviceType & "'," & CInt(objDevice.DownLoadType) & ",'" & objDevice.TimeZone & "')")
                MyExecuteNonQuery(objInsertOleDbCommand)

                objMaxIdOleDbCommand = New OleDbCommand("Select max(DeviceId) From torrania_Devices")
                objMaxIdOleDbDataReader = MyExecuteReader(objMaxIdOleDbCommand)
                If objMaxIdOleDbDataReader.Read() Then
                    LastAddedDeviceId = objMaxIdOleDbDataReader(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Saves one biometric record that arrived with a device employee code. The active employee
        ''' with that code is found, or created with fixed defaults. The employee's password, RFID
        ''' number and group are then overwritten with the given values, even when empty. The bio
        ''' row keyed by employee, type, version and BioId is updated if present and inserted
        ''' otherwise. EmployeeName is only filled when the employee already existed. objError must
        ''' already exist for the Catch to set its Message.
        ''' </summary>
        Public Shared Sub AddEmployeeBio(ByVal objEmployeeBio As EmployeeBio, ByVal Password As String, ByVal RFIDCardNumber As String, ByRef EmployeeName As String, ByRef objError As ErrorObj)
            Try
                Dim objEmployeeOleDbCommand As OleDbCommand
                Dim objBioOleDbCommand As OleDbCommand
                Dim objPasswordOleDbCommand As OleDbCommand
                Dim objRFIDOleDbCommand As OleDbCommand
                Dim objGroupOleDbCommand As OleDbCommand
                Dim objBioOleDbDataReader As OleDbDataReader
                Dim objEmployeeOleDbDataReader As OleDbDataReader
                Dim BioData As String
                Dim objMaxIdOleDbDataReader As OleDbDataReader
                Dim objEmployee As Employee
                Dim objEmployeeErrorObj As ErrorObj
                Dim objMaxIdOleDbCommand As OleDbCommand
                Dim objEncryption64 As Encryption64
                Dim objUpdateBioOleDbCommand As OleDbCommand
                Dim objInsertBioOleDbCommand As OleDbCommand

                setupDB()
                objEmployeeOleDbCommand = New OleDbCommand("select EmployeeId,EmployeeName from torrania_Employees Where EmployeeCodeInDevice='" & objEmployeeBio.EmployeeCodeInDevice & "' and RecordStatus=1")
                objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
                If objEmployeeOleDbDataReader.Read() Then
                    objEmployeeBio.EmployeeId = CInt(objEmployeeOleDbDataReader("EmployeeId"))
                    EmployeeName = objEmployeeOleDbDataReader("EmployeeName")
                Else
                    ' A missing employee is created through EmployeeManagement.AddEmployee with
                    ' company, department and category 1, the device code as both code and name,
                    ' gender "Male", and fixed DOJ, DOC and DOR values.
                    objEmployee = New Employee
                    objEmployeeErrorObj = New ErrorObj
                    objEmployee.CompanyId = 1
                    objEmployee.DepartmentId = 1
                    objEmployee.CategoryId = 1
                    objEmployee.Designation = ""
                    objEmployee.EmployementType = "Permanent"
                    objEmployee.Status = "Working"
                    objEmployee.EmployeeCode = objEmployeeBio.EmployeeCodeInDevice
                    objEmployee.EmployeeName = objEmployeeBio.EmployeeCodeInDevice
                    objEmployee.DeviceCode = objEmployeeBio.EmployeeCodeInDevice
                    objEmployee.Gender = "Male"
                    objEmployee.DOJ = CDate("1900-01-01")
                    objEmployee.DOC = CDate("1900-01-01")
                    objEmployee.DOR = CDate("3000-01-01")
                    EmployeeManagement.AddEmployee(objEmployee, objEmployeeErrorObj)
                    ' setupDB is called again after AddEmployee returns and before this method's
                    ' next query. The new EmployeeId is then read as the largest active
                    ' EmployeeId.
                    setupDB()
                    objMaxIdOleDbCommand = New OleDbCommand("Select max(EmployeeId) From torrania_Employees where  RecordStatus=1")
                    objMaxIdOleDbDataReader = MyExecuteReader(objMaxIdOleDbCommand)
                    If objMaxIdOleDbDataReader.Read() Then
                        objEmployeeBio.EmployeeId = objMaxIdOleDbDataReader(0)
                    End If
                End If

                ' Unlike SaveEmployeeBio, these three updates run unconditionally, so an empty
                ' password or card number overwrites the stored one. The group is written
                ' unquoted, as a number.
                objPasswordOleDbCommand = New OleDbCommand("update torrania_Employees set EmployeeDevicePassword='" & Password & "'where EmployeeId=" & objEmployeeBio.EmployeeId & "  and RecordStatus=1")
                MyExecuteNonQuery(objPasswordOleDbCommand)

                objRFIDOleDbCommand = New OleDbCommand("update torrania_Employees set EmployeeRFIDNumber='" & RFIDCardNumber & "'where EmployeeId=" & objEmployeeBio.EmployeeId & "   and RecordStatus=1")
                MyExecuteNonQuery(objRFIDOleDbCommand)

                objGroupOleDbCommand = New OleDbCommand("update torrania_Employees set EmployeeDeviceGroup=" & objEmployeeBio.Group & " where EmployeeId=" & objEmployeeBio.EmployeeId & "   and RecordStatus=1")
                MyExecuteNonQuery(objGroupOleDbCommand)

                ' The existence check and the update below use the same four key columns, so each
                ' combination of employee, bio type, version and BioId holds one row through this
                ' path.
                objBioOleDbCommand = New OleDbCommand("select 1 from torrania_EmployeesBio where EmployeeId= " & objEmployeeBio.EmployeeId & " and BioType='" & objEmployeeBio.BioType & "' and BioVersion='" & objEmployeeBio.BioVersion & "' and BioId=" & objEmployeeBio.BioId)
                objBioOleDbDataReader = MyExecuteReader(objBioOleDbCommand)

                BioData = ""
                ' Face templates are stored as the output of Encryption64.Encrypt, while every
                ' other bio type is stored as received. GetEmployeeBioDetailsByEmployeeId returns
                ' the stored text unchanged.
                If objEmployeeBio.BioType = "Face" Then
                    objEncryption64 = New Encryption64
                    BioData = objEncryption64.Encrypt(objEmployeeBio.Bio, "ENCRYPTION_KEY_PLACEHOLDER")
                Else
                    BioData = objEmployeeBio.Bio
                End If

                If objBioOleDbDataReader.Read() Then
                    objUpdateBioOleDbCommand = New OleDbCommand("Update torrania_EmployeesBio set Bio='" & BioData & "' where EmployeeId=" & objEmployeeBio.EmployeeId & " and BioId=" & objEmployeeBio.BioId & " and BioType='" & objEmployeeBio.BioType & "' and BioVersion='" & objEmployeeBio.BioVersion & "'")
                    MyExecuteNonQuery(objUpdateBioOleDbCommand)
                Else
                    objInsertBioOleDbCommand = New OleDbCommand
                    With objInsertBioOleDbCommand
                        .CommandText = "Insert into torrania_EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & objEmployeeBio.EmployeeId & ",'" & objEmployeeBio.BioType & "','" & objEmployeeBio.BioVersion & "'," & objEmployeeBio.BioId & ",'" & BioData & "')"
                    End With
                    MyExecuteNonQuery(objInsertBioOleDbCommand)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Changes only the IP address column of one device, with no validation. The method has no
        ''' Finally, so it does not call UnloadDB. objErrorObj must already exist for the Catch.
        ''' </summary>
        Public Shared Sub UpdateDeviceIpAddressById(ByVal IpAddress As String, ByVal DeviceId As Integer, ByRef objErrorObj As ErrorObj)
            Try
                setupDB()
                Dim objUpdateOleDbCommand As New OleDbCommand("Update torrania_Devices set IpAddress='" & IpAddress & "' where DeviceId=" & DeviceId)
                MyExecuteNonQuery(objUpdateOleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Saves an edited device and rewrites the Direction of every log already stored for it, so
        ''' the logs follow the new direction setting. ValidateDevice runs first and checks
        ''' uniqueness against other devices only, since it excludes the device's own DeviceId.
        ''' TransactionStamp, OpStamp, LastPing and DownLoadType are not part of the update.
        ''' objErrorObj must already exist, because its Message is assigned at once.
        ''' </summary>
        Public Shared Sub UpdateDeviceById(ByVal objDevice As Device, ByRef objErrorObj As ErrorObj)
            Dim DeviceDirection As String
            Try
                Dim objUpdateDeviceOleDbCommand As OleDbCommand
                Dim objUpdateLogsOleDbCommand As OleDbCommand

                objErrorObj.Message = ValidateDevice(objDevice)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()

                ' Same mapping as AddDeviceLogs, except that "inout" becomes the marker "-", which
                ' selects the copy from c1 below. A value outside the four cases leaves
                ' DeviceDirection Nothing, and the logs then get an empty Direction.
                Select Case objDevice.DeviceDirection
                    Case "in"
                        DeviceDirection = "in"
                    Case "out"
                        DeviceDirection = "out"
                    Case "altinout"
                        DeviceDirection = ""
                    Case "inout"
                        DeviceDirection = "-"
                End Select

                ' For "inout", each log gets back the raw direction saved in its c1 column by
                ' AddDeviceLogs; otherwise every log of the device gets the fixed value. Switching
                ' a device from "in" to "inout" therefore restores each punch's own reported
                ' direction.
                If DeviceDirection = "-" Then
                    objUpdateLogsOleDbCommand = New OleDbCommand("Update torrania_DeviceLogs set Direction = C1 where DeviceId=" & objDevice.DeviceId)
                Else
                    objUpdateLogsOleDbCommand = New OleDbCommand("Update torrania_DeviceLogs set Direction = '" & DeviceDirection & "' where DeviceId=" & objDevice.DeviceId)
                End If
                MyExecuteNonQuery(objUpdateLogsOleDbCommand)

                objUpdateDeviceOleDbCommand = New OleDbCommand("Update torrania_Devices set DeviceFName='" & objDevice.DeviceFName & "',DeviceSName='" & objDevice.DeviceSName & "',SerialNumber='" & objDevice.SerialNumber & "',DeviceDirection='" & objDevice.DeviceDirection & "',ConnectionType='" & objDevice.ConnectionType & "',IpAddress='" & objDevice.IpAddress & "',BaudRate='" & objDevice.BaudRate & "',ComPort='" & objDevice.ComPort & "', CommKey='" & objDevice.CommKey & "', DeviceType='" & objDevice.DeviceType & "',TimeZone='" & objDevice.TimeZone & "'  where DeviceId= " & objDevice.DeviceId)
                MyExecuteNonQuery(objUpdateDeviceOleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Stores IsChecked as text in the device row's C1 column. This C1 on torrania_Devices is
        ''' separate from the c1 column of torrania_DeviceLogs.
        ''' </summary>
        Public Shared Sub UpdateDeviceCheckStateById(ByVal IsChecked As String, ByVal DeviceId As Integer, ByRef objErrorObj As ErrorObj)
            Try
                setupDB()
                Dim objUpdateOleDbCommand As New OleDbCommand("Update torrania_Devices set C1='" & IsChecked & "' where DeviceId= " & DeviceId)
                MyExecuteNonQuery(objUpdateOleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes a device only when it has no stored logs. When logs exist, the existing objError
        ''' gets a message, and Exit Sub still runs the Finally. Only the Catch replaces objError
        ''' with a new object.
        ''' </summary>
        Public Shared Sub DeleteDeviceById(ByVal DeviceId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDeviceLogsOleDbDataReader As OleDbDataReader
                Dim objDeviceOleDbCommand As New OleDbCommand
                objDeviceOleDbCommand.CommandText = "Select 1 from torrania_DeviceLogs where DeviceId= " & DeviceId
                objDeviceLogsOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                If objDeviceLogsOleDbDataReader.HasRows Then
                    objError.Message = "Log records exists for this device."
                    Exit Sub
                End If
                objDeviceLogsOleDbDataReader.Close()
                objDeviceOleDbCommand.CommandText = "Delete from torrania_Devices where DeviceId= " & DeviceId
                MyExecuteNonQuery(objDeviceOleDbCommand)
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Rejects only an empty RFID, without trimming, so a card number made of spaces passes the
        ''' check and is stored.
        ''' </summary>
        Public Shared Sub UpdateEmployeeRFIDById(ByVal EmployeeId As Integer, ByVal RFID As String, ByRef objErrorObj As ErrorObj)
            Try
                Dim objUpdateOleDbCommand As OleDbCommand
                objErrorObj.Message = ValidateEmpRFID(RFID)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                objUpdateOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeRFIDNumber='" & RFID & "' where EmployeeId=" & EmployeeId & "")
                MyExecuteNonQuery(objUpdateOleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' An empty Group is rejected through ValidateEmpRFID, and its message is returned as is;
        ''' otherwise the group is stored as quoted text.
        ''' </summary>
        Public Shared Sub UpdateEmployeeGroupById(ByVal EmployeeId As Integer, ByVal Group As String, ByRef objErrorObj As ErrorObj)
            Try
                Dim objUpdateOleDbCommand As OleDbCommand
                objErrorObj.Message = ValidateEmpRFID(Group)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                objUpdateOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeDeviceGroup='" & Group & "' where EmployeeId=" & EmployeeId & "")
                MyExecuteNonQuery(objUpdateOleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Lists each working, active employee who has at least one row in torrania_EmployeesBio,
        ''' with company and department short names. DISTINCT collapses the one-row-per-bio-record
        ''' join to one row per employee. The inner joins drop employees whose CompanyId or
        ''' DepartmentId has no matching row. The result is the default view of the first table
        ''' filled by MyFill.
        ''' </summary>
        Public Shared Sub GetEmployeeBioDetails(ByRef objdataview As DataView, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDataSet As DataSet
                Dim objBioOleDbCommand As New OleDbCommand
                objBioOleDbCommand.CommandText = "SELECT distinct torrania_Employees.EmployeeId ,torrania_Employees.EmployeeCodeInDevice, torrania_Employees.EmployeeName, torrania_Employees.EmployeeCode,torrania_Employees.EmployeeRFIDNumber,torrania_Employees.EmployeeDevicePassword,torrania_Employees.EmployeeDeviceGroup, torrania_Companies.CompanySName, torrania_Departments.DepartmentSName FROM ((torrania_EmployeesBio INNER JOIN torrania_Employees ON torrania_EmployeesBio.EmployeeId = torrania_Employees.EmployeeId) INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId) INNER JOIN torrania_Departments ON torrania_Employees.DepartmentId = torrania_Departments.DepartmentId where Status='Working' and torrania_Employees.RecordStatus=1"
                objDataSet = New DataSet
                MyFill(objBioOleDbCommand, objDataSet)
                objdataview = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Appends one EmployeeBio per stored bio row of the employee to the caller's list. The
        ''' list must already exist and is not cleared first, so calling twice with the same list
        ''' repeats the entries. All bio types and versions come back, each Bio as stored.
        ''' </summary>
        Public Shared Sub GetEmployeeBioDetailsByEmployeeId(ByRef objArraylist As ArrayList, ByVal EmployeeId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objEmployeeBio As EmployeeBio
                Dim objBioOleDbDataReader As OleDbDataReader
                Dim objBioOleDbCommand As New OleDbCommand
                objBioOleDbCommand.CommandText = "select * from  torrania_EmployeesBio where EmployeeId=" & EmployeeId
                objBioOleDbDataReader = MyExecuteReader(objBioOleDbCommand)
                While objBioOleDbDataReader.Read()
                    objEmployeeBio = New EmployeeBio
                    objEmployeeBio.Bio = objBioOleDbDataReader("Bio")
                    objEmployeeBio.BioId = objBioOleDbDataReader("BioId")
                    objEmployeeBio.BioType = objBioOleDbDataReader("BioType")
                    objEmployeeBio.BioVersion = objBioOleDbDataReader("BioVersion")
                    objArraylist.Add(objEmployeeBio)
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns devices with DownLoadType 1, leaving out DeviceId 1 and 2 as the other device
        ''' listings here do.
        ''' </summary>
        Public Shared Sub GetDeviceDetails(ByRef objdataview As DataView, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDataSet As DataSet
                Dim objDeviceOleDbCommand As New OleDbCommand
                objDeviceOleDbCommand.CommandText = "Select * From torrania_Devices where DeviceId not in (1,2) and DownLoadType=1"
                objDataSet = New DataSet
                MyFill(objDeviceOleDbCommand, objDataSet)
                objdataview = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' The caller's FilterExpression is appended after "and", so it must be a non-empty SQL
        ''' condition over these tables; an empty one leaves a dangling "and". Because the WHERE
        ''' tests torrania_Devices.DeviceId, status rows with no matching device are removed despite
        ''' the RIGHT JOIN. A device appears once per status row.
        ''' </summary>
        Public Shared Sub GetDeviceStatusLogsWithFilterExpression(ByRef objdataview As DataView, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDataSet As DataSet
                Dim objDeviceOleDbCommand As New OleDbCommand
                objDeviceOleDbCommand.CommandText = "SELECT torrania_Devices.DeviceId, torrania_Devices.DeviceFName, torrania_Devices.DeviceDirection, torrania_Devices.DeviceSName, torrania_Devices.SerialNumber, torrania_Devices.ConnectionType, torrania_Devices.IpAddress, torrania_Devices.BaudRate, torrania_Devices.ComPort, torrania_Devices.LastLogDownloadDate, torrania_Devices.CommKey, torrania_Devices.TransactionStamp, torrania_Devices.LastPing, torrania_Devices.DeviceType, torrania_Devices.OpStamp, torrania_DevicesStatus.DeviceStatus, torrania_DevicesStatus.LastDeviceStatusOn FROM torrania_Devices RIGHT JOIN torrania_DevicesStatus ON torrania_Devices.DeviceId = torrania_DevicesStatus.DeviceId where torrania_Devices.DeviceId not in (1,2) and " & FilterExpression
                objDataSet = New DataSet
                MyFill(objDeviceOleDbCommand, objDataSet)
                objdataview = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' objError is replaced at the start, so a message from an earlier call cannot survive a
        ''' successful one. The ConnectionType text "Tcp/IP" is the same spelling ValidateDevice
        ''' uses to require an IP address.
        ''' </summary>
        Public Shared Sub GetTCPIPDeviceDetails(ByRef objdataview As DataView, ByRef objError As ErrorObj)
            objError = New ErrorObj
            objError.Message = ""
            Try
                setupDB()
                Dim objDataSet As DataSet
                Dim objDeviceOleDbCommand As New OleDbCommand
                objDeviceOleDbCommand.CommandText = "Select * From torrania_Devices where DeviceId not in (1,2) and ConnectionType='Tcp/IP'"
                objDataSet = New DataSet
                MyFill(objDeviceOleDbCommand, objDataSet)
                objdataview = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Appends an id and short-name pair to the caller's list for every device except DeviceId
        ''' 1 and 2; the list must already exist. objError is reset first, as in
        ''' GetTCPIPDeviceDetails.
        ''' </summary>
        Public Shared Sub GetDeviceNamesList(ByRef objDeviceList As ArrayList, ByRef objError As ErrorObj)
            objError = New ErrorObj
            objError.Message = ""
            Try
                setupDB()
                Dim objDeviceOleDbDataReader As OleDbDataReader
                Dim objDeviceOleDbCommand As New OleDbCommand
                objDeviceOleDbCommand.CommandText = "select * from torrania_Devices where DeviceId not in(1,2)"
                objDeviceOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                Dim objRecordList As RecordList
                While objDeviceOleDbDataReader.Read()
                    objRecordList = New RecordList
                    objRecordList.Id = objDeviceOleDbDataReader("DeviceId")
                    objRecordList.Name = objDeviceOleDbDataReader("DeviceSName")
                    objDeviceList.Add(objRecordList)
                    objRecordList = Nothing
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Only the empty string fails; whitespace is not trimmed. Used for both RFID numbers and
        ''' device groups.
        ''' </summary>
        Private Shared Function ValidateEmpRFID(ByVal RFID As String) As String
            If RFID = "" Then
                Return "Please Enter RFID Card Number."
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Trims first, so a code of only spaces is treated as empty.
        ''' </summary>
        Public Shared Function ValidateEmpCode(ByVal EmpCode As String) As String
            If Trim(EmpCode) = "" Then
                Return "Please Enter Employee Code."
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns the first problem found as a message, or an empty string when the settings can
        ''' be saved. Nothing is required while IsParallelDatabaseDowload is off. Otherwise the
        ''' checks run in order: database type, server name, database name (only for "MS SQL Server"
        ''' and "My Sql"), table name, then the name and default value of each reserved field whose
        ''' flag is non-zero. For example, a "My Sql" setup with a blank table name returns the
        ''' table-name message, while a blank database name with another type is accepted.
        ''' </summary>
        Public Shared Function ValidateParallelDatabaseDetails(ByVal objParallelDatabaseDetails As ParallelDatabaseDetails) As String
            If Not objParallelDatabaseDetails.IsParallelDatabaseDowload Then
                Return ""
            ElseIf Trim(objParallelDatabaseDetails.DatabaseType) = "" Then
                Return "Please Select Database Type."
            ElseIf Trim(objParallelDatabaseDetails.ServerName) = "" Then
                Return "Please Enter Server Name."
            Else
                If objParallelDatabaseDetails.DatabaseType = "MS SQL Server" Or objParallelDatabaseDetails.DatabaseType = "My Sql" Then
                    If Trim(objParallelDatabaseDetails.DatabaseName) = "" Then
                        Return "Please Enter Database Name."
                    End If
                End If
                If Trim(objParallelDatabaseDetails.TableName) = "" Then
                    Return "Please Enter Table Name."
                Else
                    If objParallelDatabaseDetails.IsReservedField1 <> 0 Then
                        If Trim(objParallelDatabaseDetails.ReservedField1) = "" Then
                            Return "Please Enter ReservedField1 Name."
                        End If
                    End If
                    If objParallelDatabaseDetails.IsReservedField1 <> 0 Then
                        If Trim(objParallelDatabaseDetails.ReservedField1Value) = "" Then
                            Return "Please Enter ReservedField1 Default Value."
                        End If
                    End If
                    If objParallelDatabaseDetails.IsReservedField2 <> 0 Then
                        If Trim(objParallelDatabaseDetails.ReservedField2) = "" Then
                            Return "Please Enter ReservedField2 Name."
                        End If
                    End If
                    If objParallelDatabaseDetails.IsReservedField2 <> 0 Then
                        If Trim(objParallelDatabaseDetails.ReservedField2Value) = "" Then
                            Return "Please Enter ReservedField2 value."
                        End If
                    End If
                    Return ""
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the first failing rule as a message, or an empty string. Cheap field checks come
        ''' first and the three database uniqueness checks last. Each of those sets up and unloads
        ''' the connection itself, and a failing one is called twice, once to test and once for its
        ''' message. Lengths are measured before trimming, so a 251-character full name or a
        ''' 51-character short name fails. An IP address is required only when ConnectionType is
        ''' exactly "Tcp/IP". CommKey must pass CommonFunctions.ValidateInteger.
        ''' </summary>
        Public Shared Function ValidateDevice(ByVal objDevice As Device) As String
            If Trim(objDevice.DeviceFName) = "" Then
                Return "Please Enter Device Full Name."
            ElseIf Len(objDevice.DeviceFName) > 250 Then
                Return "Please Enter Device Full Name with less than 250 characters."
            ElseIf Trim(objDevice.DeviceSName) = "" Then
                Return "Please Enter Short Name."
            ElseIf Len(objDevice.DeviceSName) > 50 Then
                Return "Please Enter Short Name with less than 50 characters."
            ElseIf Trim(objDevice.SerialNumber) = "" Then
                Return "Please Enter Device Serial Number."
            ElseIf Trim(objDevice.IpAddress) = "" And objDevice.ConnectionType = "Tcp/IP" Then
                Return "Please Enter Device Ip Address."
            ElseIf Not CommonFunctions.ValidateInteger(objDevice.CommKey) Then
                Return "Please Enter Comm Key as a numeric value."
            ElseIf ValidateDeviceFullName(objDevice.DeviceId, objDevice.DeviceFName) <> "" Then
                Return ValidateDeviceFullName(objDevice.DeviceId, objDevice.DeviceFName)
            ElseIf ValidateDeviceShortName(objDevice.DeviceId, objDevice.DeviceSName) <> "" Then
                Return ValidateDeviceShortName(objDevice.DeviceId, objDevice.DeviceSName)
            ElseIf ValidateDeviceSerialNumber(objDevice.DeviceId, objDevice.SerialNumber) <> "" Then
                Return ValidateDeviceSerialNumber(objDevice.DeviceId, objDevice.SerialNumber)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Reports a clash when another device (any DeviceId other than the one passed) already
        ''' uses this short name. An editor passes the device's own id, so its current row is
        ''' ignored. Return inside the Try still runs the Finally. A database exception comes back
        ''' as the message, which ValidateDevice treats like any validation failure.
        ''' </summary>
        Public Shared Function ValidateDeviceShortName(ByVal DeviceId As Integer, ByVal DeviceShortName As String) As String
            Try
                setupDB()
                Dim objDeviceOleDbDataReader As OleDbDataReader
                Dim objDeviceOleDbCommand As New OleDbCommand("Select DeviceId From torrania_Devices  Where DeviceSName=  '" & DeviceShortName & "'  and DeviceId <> " & DeviceId)
                objDeviceOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                If objDeviceOleDbDataReader.Read() Then
                    Return "Device Short Name is Already Exists"
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Same rule as ValidateDeviceShortName, applied to SerialNumber. The serial number is also
        ''' the key the device-facing methods use to find a device, and they read only the first
        ''' matching row.
        ''' </summary>
        Public Shared Function ValidateDeviceSerialNumber(ByVal DeviceId As Integer, ByVal SerialNumber As String) As String
            Try
                setupDB()
                Dim objDeviceOleDbDataReader As OleDbDataReader
                Dim objDeviceOleDbCommand As New OleDbCommand("Select DeviceId From torrania_Devices  Where SerialNumber=  '" & SerialNumber & "'  and DeviceId <> " & DeviceId)
                objDeviceOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                If objDeviceOleDbDataReader.Read() Then
                    Return "Device Serial Number is Already Exists"
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Same rule as ValidateDeviceShortName, applied to the full name.
        ''' </summary>
        Public Shared Function ValidateDeviceFullName(ByVal DeviceId As Integer, ByVal DeviceFullName As String) As String
            Try
                setupDB()
                Dim objDeviceOleDbDataReader As OleDbDataReader
                Dim objDeviceOleDbCommand As New OleDbCommand("Select DeviceId From torrania_Devices  Where DeviceFName=  '" & DeviceFullName & "'  and DeviceId <> " & DeviceId)
                objDeviceOleDbDataReader = MyExecuteReader(objDeviceOleDbCommand)
                If objDeviceOleDbDataReader.Read() Then
                    Return "Device Full Name is Already Exists"
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Matches on EmployeeCodeInDevice with no RecordStatus filter, so an inactive employee
        ''' with the code can be returned; with several matches, the first row read wins. EmpName is
        ''' unchanged when nothing matches.
        ''' </summary>
        Public Shared Sub GetEmpNameByEmpDeviceCode(ByVal EmpDeviceCode As String, ByRef EmpName As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objEmployeeOleDbDataReader As OleDbDataReader
                Dim objEmployeeOleDbCommand As New OleDbCommand
                objEmployeeOleDbCommand.CommandText = "select EmployeeName from torrania_Employees where EmployeeCodeInDevice= '" & EmpDeviceCode & "'"
                objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
                If objEmployeeOleDbDataReader.Read() Then
                    EmpName = objEmployeeOleDbDataReader("EmployeeName")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' ValidateEmpCode runs before the Try, so objError must already exist. A blank code
        ''' returns without touching the database or calling UnloadDB.
        ''' </summary>
        Public Shared Sub GetEmpNameByEmpCode(ByVal EmpCode As String, ByRef EmpName As String, ByRef objError As ErrorObj)
            objError.Message = ValidateEmpCode(EmpCode)
            Dim objEmployeeOleDbDataReader As OleDbDataReader
            Dim objEmployeeOleDbCommand As OleDbCommand
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                objEmployeeOleDbCommand = New OleDbCommand
                objEmployeeOleDbCommand.CommandType = CommandType.Text
                objEmployeeOleDbCommand.CommandText = "select EmployeeName from torrania_Employees where EmployeeCode= '" & EmpCode & "'"
                objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
                If objEmployeeOleDbDataReader.Read() Then
                    EmpName = objEmployeeOleDbDataReader("EmployeeName")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Builds comma-terminated lists of the employee's fingerprint templates and their BioIds
        ''' for BioVersion '9', appending to whatever FP and FPID already hold. Two templates with
        ''' ids 0 and 3 add "0,3," to FPID. When no employee has the device code, EmployeeId stays 0
        ''' and the bio query runs for id 0. The employee lookup ignores RecordStatus.
        ''' </summary>
        Public Shared Sub GetEmpFPByEmpDeviceCode(ByVal EmpDeviceCode As String, ByRef FP As String, ByRef FPID As String, ByRef objError As ErrorObj)
            Dim EmployeeId As Integer
            Try
                Dim objBioOleDbDataReader As OleDbDataReader
                Dim objEmployeeOleDbDataReader As OleDbDataReader
                Dim objBioOleDbCommand As OleDbCommand
                Dim objEmployeeOleDbCommand As OleDbCommand

                setupDB()
                objEmployeeOleDbCommand = New OleDbCommand("Select EmployeeId  From torrania_Employees where  EmployeeCodeInDevice='" & EmpDeviceCode & "'")
                objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
                If objEmployeeOleDbDataReader.Read() Then
                    EmployeeId = objEmployeeOleDbDataReader("EmployeeId")
                End If
                objBioOleDbCommand = New OleDbCommand("select Bio,BioId from torrania_EmployeesBio where EmployeeId= " & EmployeeId & " and BioType='FingerPrint' and BioVersion='9'")
                objBioOleDbDataReader = MyExecuteReader(objBioOleDbCommand)
                While objBioOleDbDataReader.Read()
                    FP = FP + objBioOleDbDataReader("Bio") + ","
                    FPID = FPID + CStr(objBioOleDbDataReader("BioId")) + ","
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the RFID number and device group of one employee by id. Both outputs are left
        ''' unchanged when no row matches. A NULL in either column makes the conversion throw, which
        ''' sets objError's Message.
        ''' </summary>
        Public Shared Sub GetEmpRFIDAndGroupByEmpId(ByVal EmpId As Integer, ByRef EmpRFID As String, ByRef EmpGroup As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objEmployeeOleDbDataReader As OleDbDataReader
                Dim objEmployeeOleDbCommand As New OleDbCommand
                objEmployeeOleDbCommand.CommandText = "SELECT EmployeeRFIDNumber,EmployeeDeviceGroup from torrania_Employees where EmployeeId= " & EmpId
                objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
                If objEmployeeOleDbDataReader.Read() Then
                    EmpRFID = objEmployeeOleDbDataReader("EmployeeRFIDNumber")
                    EmpGroup = objEmployeeOleDbDataReader("EmployeeDeviceGroup")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Fills name, company, department, designation and status into the caller's Employee by
        ''' device code. The inner joins return nothing when the company or department row is
        ''' missing, leaving the object unchanged.
        ''' </summary>
        Public Shared Sub GetEmpDetailsByEmpDeviceCode(ByVal EmpDeviceCode As String, ByRef objEmployee As Employee, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objEmployeeOleDbDataReader As OleDbDataReader
                Dim objEmployeeOleDbCommand As New OleDbCommand
                objEmployeeOleDbCommand.CommandText = "SELECT torrania_Employees.EmployeeName, torrania_Companies.CompanySName, torrania_Departments.DepartmentSname, torrania_Employees.Designation, torrania_Employees.Status FROM (torrania_Employees INNER JOIN torrania_Companies ON torrania_Employees.CompanyId = torrania_Companies.CompanyId) INNER JOIN torrania_Departments ON  torrania_Employees.DepartmentId = torrania_Departments.DepartmentId where EmployeeCodeInDevice= '" & EmpDeviceCode & "'"
                objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
                If objEmployeeOleDbDataReader.Read() Then
                    objEmployee.EmployeeName = objEmployeeOleDbDataReader("EmployeeName")
                    objEmployee.CompanySName = objEmployeeOleDbDataReader("CompanySName")
                    objEmployee.DepartmentSName = objEmployeeOleDbDataReader("DepartmentSname")
                    objEmployee.Designation = objEmployeeOleDbDataReader("Designation")
                    objEmployee.Status = objEmployeeOleDbDataReader("Status")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' The match is on EmployeeCodeInDevice. The inner join with torrania_EmployeesBio means an
        ''' employee without any bio row is not found. Only the first row is read: its name and
        ''' device code fill the DeviceUser, and the privilege is always "Normal User". The selected
        ''' BioId and Bio columns are not copied.
        ''' </summary>
        Public Shared Sub GetEmpDetailsByEmpCode(ByVal EmpDeviceCode As String, ByRef objDeviceUser As DeviceUser, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objEmployeeOleDbDataReader As OleDbDataReader
                Dim objEmployeeOleDbCommand As New OleDbCommand
                objEmployeeOleDbCommand.CommandText = "SELECT torrania_Employees.EmployeeCodeInDevice, torrania_Employees.EmployeeName, torrania_EmployeesBio.BioId, torrania_EmployeesBio.Bio FROM torrania_Employees INNER JOIN torrania_EmployeesBio ON torrania_Employees.EmployeeId = torrania_EmployeesBio.EmployeeId where EmployeeCodeInDevice= '" & EmpDeviceCode & "'"
                objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
                If objEmployeeOleDbDataReader.Read() Then
                    objDeviceUser.UserName = objEmployeeOleDbDataReader("EmployeeName")
                    objDeviceUser.UserPin = objEmployeeOleDbDataReader("EmployeeCodeInDevice")
                    objDeviceUser.Privilege = "Normal User"
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Removes every fingerprint row of the employee, whatever its version or BioId; face rows
        ''' stay.
        ''' </summary>
        Public Shared Sub DeleteEmployeeFpByEmployeeId(ByVal EmployeeId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDeleteOleDbCommand As New OleDbCommand("Delete From torrania_EmployeesBio where EmployeeId= " & EmployeeId & " and BioType= 'FingerPrint'")
                MyExecuteNonQuery(objDeleteOleDbCommand)
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the caller's already prepared connection, with no setupDB, UnloadDB or error
        ''' handling, so exceptions reach the caller. The query requires both the incoming
        ''' EmployeeId and the device code to match, so it can only confirm the id already passed
        ''' in. When they do not match, EmployeeId keeps its value.
        ''' </summary>
        Public Shared Sub GetEmployeeIdByEmployeeDeviceCode(ByVal EmployeeDeviceCode As String, ByRef EmployeeId As Integer)
            Dim objEmployeeOleDbCommand As OleDbCommand
            Dim objEmployeeOleDbDataReader As OleDbDataReader
            objEmployeeOleDbCommand = New OleDbCommand("Select EmployeeId  From torrania_Employees where EmployeeId= " & EmployeeId & " and EmployeeCodeInDevice='" & EmployeeDeviceCode & "'")
            objEmployeeOleDbDataReader = MyExecuteReader(objEmployeeOleDbCommand)
            If objEmployeeOleDbDataReader.Read() Then
                EmployeeId = objEmployeeOleDbDataReader("EmployeeId")
            End If
        End Sub

        ''' <summary>
        ''' Loads the export-format settings from the first row of torrania_LogRecordFormat into the
        ''' ByRef outputs, substituting defaults for NULL columns. The defaults are "True" for
        ''' Status, "yyyyMMdd" for both file names, "txt", "Space", "NONE" for the data fields, and
        ''' empty strings for the rest. SqlStatus, MSAccessStatus and OracleStatus have no default,
        ''' so a NULL there throws and is reported. setupDB runs before the Try, so its own failure
        ''' is not caught here. With no row, the outputs are untouched and a missing-settings
        ''' message is returned.
        ''' </summary>
        Public Shared Sub GetLogRecordsFormatSettings(ByRef Status As Boolean, ByRef FileName As String, ByRef PrefixFileName As String, ByRef FileFormat As String, ByRef Separator As String, ByRef DataField1 As String, ByRef DataField2 As String, ByRef DataField3 As String, ByRef DataField4 As String, ByRef DataField5 As String, ByRef DataField6 As String, ByRef DataField7 As String, ByRef DataField8 As String, ByRef Format1 As String, ByRef Format2 As String, ByRef Format3 As String, ByRef Format4 As String, ByRef Format5 As String, ByRef Format6 As String, ByRef Format7 As String, ByRef Format8 As String, ByRef Lbl1 As String, ByRef Lbl2 As String, ByRef InDir As String, ByRef OutDir As String, ByRef BreakIn As String, ByRef BreakOut As String, ByRef SqlStatus As Boolean, ByRef MSAccessStatus As Boolean, ByRef OracleStatus As Boolean, ByRef objErrorObj As ErrorObj)
            setupDB()
            Dim objFormatOleDbCommand As New OleDbCommand
            objErrorObj = New ErrorObj
            Try
                objFormatOleDbCommand = New OleDbCommand("select  *  from   torrania_LogRecordFormat")
                Dim objFormatOleDbDataReader As OleDbDataReader = MyExecuteReader(objFormatOleDbCommand)
                If objFormatOleDbDataReader.Read() Then
                    ' IIf evaluates both branches, which is harmless here because reading a NULL
                    ' column returns DBNull without throwing. The chosen value is then converted
                    ' to the output's type, so "True" becomes Boolean True.
                    Status = IIf(IsDBNull(objFormatOleDbDataReader("Status")), "True", objFormatOleDbDataReader("Status"))
                    FileName = IIf(IsDBNull(objFormatOleDbDataReader("FileName")), "yyyyMMdd", objFormatOleDbDataReader("FileName"))
                    PrefixFileName = IIf(IsDBNull(objFormatOleDbDataReader("PrefixFileName")), "yyyyMMdd", objFormatOleDbDataReader("PrefixFileName"))
                    FileFormat = IIf(IsDBNull(objFormatOleDbDataReader("FileFormat")), "txt", objFormatOleDbDataReader("FileFormat"))
                    Separator = IIf(IsDBNull(objFormatOleDbDataReader("Separator")), "Space", objFormatOleDbDataReader("Separator"))
                    DataField1 = IIf(IsDBNull(objFormatOleDbDataReader("DataField1")), "NONE", objFormatOleDbDataReader("DataField1"))
                    DataField2 = IIf(IsDBNull(objFormatOleDbDataReader("DataField2")), "NONE", objFormatOleDbDataReader("DataField2"))
                    DataField3 = IIf(IsDBNull(objFormatOleDbDataReader("DataField3")), "NONE", objFormatOleDbDataReader("DataField3"))
                    DataField4 = IIf(IsDBNull(objFormatOleDbDataReader("DataField4")), "NONE", objFormatOleDbDataReader("DataField4"))
                    DataField5 = IIf(IsDBNull(objFormatOleDbDataReader("DataField5")), "NONE", objFormatOleDbDataReader("DataField5"))
                    DataField6 = IIf(IsDBNull(objFormatOleDbDataReader("DataField6")), "NONE", objFormatOleDbDataReader("DataField6"))
                    DataField7 = IIf(IsDBNull(objFormatOleDbDataReader("DataField7")), "NONE", objFormatOleDbDataReader("DataField7"))
                    DataField8 = IIf(IsDBNull(objFormatOleDbDataReader("DataField8")), "NONE", objFormatOleDbDataReader("DataField8"))
                    Format1 = IIf(IsDBNull(objFormatOleDbDataReader("Format1")), "", objFormatOleDbDataReader("Format1"))
                    Format2 = IIf(IsDBNull(objFormatOleDbDataReader("Format2")), "", objFormatOleDbDataReader("Format2"))
                    Format3 = IIf(IsDBNull(objFormatOleDbDataReader("Format3")), "", objFormatOleDbDataReader("Format3"))
                    Format4 = IIf(IsDBNull(objFormatOleDbDataReader("Format4")), "", objFormatOleDbDataReader("Format4"))
                    Format5 = IIf(IsDBNull(objFormatOleDbDataReader("Format5")), "", objFormatOleDbDataReader("Format5"))
                    Format6 = IIf(IsDBNull(objFormatOleDbDataReader("Format6")), "", objFormatOleDbDataReader("Format6"))
                    Format7 = IIf(IsDBNull(objFormatOleDbDataReader("Format7")), "", objFormatOleDbDataReader("Format7"))
                    Format8 = IIf(IsDBNull(objFormatOleDbDataReader("Format8")), "", objFormatOleDbDataReader("Format8"))
                    Lbl1 = IIf(IsDBNull(objFormatOleDbDataReader("Lbl1")), "", objFormatOleDbDataReader("Lbl1"))
                    Lbl2 = IIf(IsDBNull(objFormatOleDbDataReader("Lbl2")), "", objFormatOleDbDataReader("Lbl2"))
                    InDir = IIf(IsDBNull(objFormatOleDbDataReader("InDir")), "", objFormatOleDbDataReader("InDir"))
                    OutDir = IIf(IsDBNull(objFormatOleDbDataReader("OutDir")), "", objFormatOleDbDataReader("OutDir"))
                    BreakIn = IIf(IsDBNull(objFormatOleDbDataReader("BreakIn")), "", objFormatOleDbDataReader("BreakIn"))
                    BreakOut = IIf(IsDBNull(objFormatOleDbDataReader("BreakOut")), "", objFormatOleDbDataReader("BreakOut"))
                    SqlStatus = objFormatOleDbDataReader("SqlStatus")
                    MSAccessStatus = objFormatOleDbDataReader("MSAccessStatus")
                    OracleStatus = objFormatOleDbDataReader("OracleStatus")
                    ' Exit Sub skips the missing-settings message, but the Finally still calls
                    ' UnloadDB.
                    Exit Sub
                End If
                objErrorObj.Message = "LogFormat  Setting Details Is Missing In Database"
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the export-format settings. After Validation passes, every row of
        ''' torrania_LogRecordFormat is deleted and one row is inserted, so
        ''' GetLogRecordsFormatSettings reads the latest save. A failed delete is recorded, but the
        ''' insert is still tried, and an insert failure overwrites that message. When validation
        ''' fails, nothing touches the database and objErrorObj holds the validation error.
        ''' </summary>
        Public Shared Sub SaveFormatSettings(ByVal objFormatSettings As FormatSettings, ByRef objErrorObj As ErrorObj)
            objErrorObj = New ErrorObj
            ' Validation takes objErrorObj ByRef and replaces it, so the caller receives the
            ' object that Validation filled.
            If Validation(objFormatSettings, objErrorObj) Then
                setupDB()
                Dim strDeleteQuery As String = " Delete from torrania_LogRecordFormat "
                Dim strInsertQuery As String
                Dim objFormatOleDbCommand As New OleDbCommand
                Try
                    objFormatOleDbCommand = New OleDbCommand(strDeleteQuery)
                    MyExecuteNonQuery(objFormatOleDbCommand)
                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                End Try

                ' Columns map to settings by position: Status from UploadlogToTxtFile; FileFormat
                ' from FileExtenstion; Separator from FieldSeperator; DataField1 to 8 and Format1
                ' to 8 from the field names and formats; Lbl1 and Lbl2 from Out_Dir_lbl_Name and
                ' Out_Dir_txtBox_name; InDir, OutDir, BreakIn and BreakOut from the value fields.
                ' The three status flags are written as "True" or "False" text. In VB, comparing a
                ' string with Nothing is also true for an empty string, so both map to ''.
                strInsertQuery = "Insert into  torrania_LogRecordFormat(Status,FileName,PrefixFileName,FileFormat,Separator,DataField1,DataField2,DataField3,DataField4,DataField5,DataField6,DataField7,DataField8,Format1,Format2,Format3,Format4,Format5,Format6,Format7,Format8,Lbl1,Lbl2,InDir,OutDir,BreakIn,BreakOut,SqlStatus,MSAccessStatus,OracleStatus)values('" _
                    + IIf(objFormatSettings.UploadlogToTxtFile.ToString() = Nothing, "", objFormatSettings.UploadlogToTxtFile.ToString()) + "','" _
                    + IIf(objFormatSettings.FileName = Nothing, "", objFormatSettings.FileName) + "','" _
                    + IIf(objFormatSettings.PrefixFileName = Nothing, "", objFormatSettings.PrefixFileName) + "','" _
                    + IIf(objFormatSettings.FileExtenstion = Nothing, "", objFormatSettings.FileExtenstion) + "','" _
                    + IIf(objFormatSettings.FieldSeperator = Nothing, "", objFormatSettings.FieldSeperator) + "','" _
                    + IIf(objFormatSettings.Field_1_Name = Nothing, "", objFormatSettings.Field_1_Name) + "','" _
                    + IIf(objFormatSettings.Field_2_Name = Nothing, "", objFormatSettings.Field_2_Name) + "','" _
                    + IIf(objFormatSettings.Field_3_Name = Nothing, "", objFormatSettings.Field_3_Name) + "','" _
                    + IIf(objFormatSettings.Field_4_Name = Nothing, "", objFormatSettings.Field_4_Name) + "','" _
                    + IIf(objFormatSettings.Field_5_Name = Nothing, "", objFormatSettings.Field_5_Name) + "','" _
                    + IIf(objFormatSettings.Field_6_Name = Nothing, "", objFormatSettings.Field_6_Name) + "','" _
                    + IIf(objFormatSettings.Field_7_Name = Nothing, "", objFormatSettings.Field_7_Name) + "','" _
                    + IIf(objFormatSettings.Field_8_Name = Nothing, "", objFormatSettings.Field_8_Name) + "','" _
                    + IIf(objFormatSettings.Field_1_Format = Nothing, "", objFormatSettings.Field_1_Format) + "','" _
                    + IIf(objFormatSettings.Field_2_Format = Nothing, "", objFormatSettings.Field_2_Format) + "','" _
                    + IIf(objFormatSettings.Field_3_Format = Nothing, "", objFormatSettings.Field_3_Format) + "','" _
                    + IIf(objFormatSettings.Field_4_Format = Nothing, "", objFormatSettings.Field_4_Format) + "','" _
                    + IIf(objFormatSettings.Field_5_Format = Nothing, "", objFormatSettings.Field_5_Format) + "','" _
                    + IIf(objFormatSettings.Field_6_Format = Nothing, "", objFormatSettings.Field_6_Format) + "','" _
                    + IIf(objFormatSettings.Field_7_Format = Nothing, "", objFormatSettings.Field_7_Format) + "','" _
                    + IIf(objFormatSettings.Field_8_Format = Nothing, "", objFormatSettings.Field_8_Format) + "','" _
                    + IIf(objFormatSettings.Out_Dir_lbl_Name = Nothing, "", objFormatSettings.Out_Dir_lbl_Name) + "','" _
                    + IIf(objFormatSettings.Out_Dir_txtBox_name = Nothing, "", objFormatSettings.Out_Dir_txtBox_name) + "','" _
                    + IIf(objFormatSettings.In_Dir_txtbox_Value = Nothing, "", objFormatSettings.In_Dir_txtbox_Value) + "','" _
                    + IIf(objFormatSettings.Out_Dir_txtbox_Value = Nothing, "", objFormatSettings.Out_Dir_txtbox_Value) + "','" _
                    + IIf(objFormatSettings.BreakIn_txtbx_value = Nothing, "", objFormatSettings.BreakIn_txtbx_value) + "','" _
                    + IIf(objFormatSettings.BreakOut_txtbx_value = Nothing, "", objFormatSettings.BreakOut_txtbx_value) + "','" _
                    + IIf(Not objFormatSettings.SqlStatus, objFormatSettings.SqlStatus.ToString(), objFormatSettings.SqlStatus.ToString()) + "','" _
                    + IIf(Not objFormatSettings.MSAccessStatus, objFormatSettings.MSAccessStatus.ToString(), objFormatSettings.MSAccessStatus.ToString()) + "','" _
                    + IIf(Not objFormatSettings.OracleStatus, objFormatSettings.OracleStatus.ToString(), objFormatSettings.OracleStatus.ToString()) + "')"

                objFormatOleDbCommand = New OleDbCommand
                Try
                    objFormatOleDbCommand = New OleDbCommand(strInsertQuery)
                    MyExecuteNonQuery(objFormatOleDbCommand)
                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                Finally
                    ' The Finally of the insert is the only UnloadDB call in this method, and it
                    ' runs only on the path where setupDB ran.
                    UnloadDB(False)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Checks run in order and stop at the first failure. The file extension must be non-empty
        ''' and at most three characters ("txt" passes, "json" fails), then the data-field rules
        ''' apply. objErrorObj is always replaced with a new object first.
        ''' </summary>
        Public Shared Function Validation(ByVal objFormatSettings As FormatSettings, ByRef objErrorObj As ErrorObj) As Boolean
            objErrorObj = New ErrorObj
            If objFormatSettings.FileExtenstion = "" Then
                objErrorObj.Message = "Please Enter File Extension."
                Return False
            ElseIf objFormatSettings.FileExtenstion.Length > 3 Then
                objErrorObj.Message = "File Extension Length must not be greater than 3"
                Return False
            ElseIf Not ValidateForDistinctDataFieldName(objFormatSettings, objErrorObj) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Counts how often each field name occurs among Field_1_Name to Field_7_Name; Field_8_Name
        ''' is not in the array. Only the Direction count decides the result. More than one
        ''' Direction field fails, and exactly one requires both the in and out direction values to
        ''' be non-empty. For example, Direction in fields 2 and 5 fails, while a single Direction
        ''' with both values set passes.
        ''' </summary>
        Public Shared Function ValidateForDistinctDataFieldName(ByVal objFormatSettings As FormatSettings, ByRef objErrorObj As ErrorObj) As Boolean
            Dim arrFieldNames() As String
            Dim PunchDateTimeCount, DeviceNameCount, DeviceIdCount, DirectionCount, EmployeeCodeCount As Integer
            Dim i As Integer = 0
            EmployeeCodeCount = 0
            Dim ReservedFieldCount As Integer
            PunchDateTimeCount = 0
            DirectionCount = 0
            DeviceNameCount = 0
            DeviceIdCount = 0
            Dim TimeInMinutesCount As Integer = 0
            ReservedFieldCount = 0
            objErrorObj = New ErrorObj
            arrFieldNames = New String() {objFormatSettings.Field_1_Name, objFormatSettings.Field_2_Name, objFormatSettings.Field_3_Name, objFormatSettings.Field_4_Name, objFormatSettings.Field_5_Name, objFormatSettings.Field_6_Name, objFormatSettings.Field_7_Name}

            For i = 0 To arrFieldNames.Length - 1
                If CStr(arrFieldNames.GetValue(i)) = "Direction" Then DirectionCount = DirectionCount + 1
                If CStr(arrFieldNames.GetValue(i)) = "Punch DateTime" Then PunchDateTimeCount = PunchDateTimeCount + 1
                If CStr(arrFieldNames.GetValue(i)) = "Employee code" Then EmployeeCodeCount = EmployeeCodeCount + 1
                If CStr(arrFieldNames.GetValue(i)) = "Device Id" Then DeviceIdCount = DeviceIdCount + 1
                If CStr(arrFieldNames.GetValue(i)) = "Device Name" Then DeviceNameCount = DeviceNameCount + 1
                If CStr(arrFieldNames.GetValue(i)) = "Time In Minutes" Then TimeInMinutesCount = TimeInMinutesCount + 1
                If CStr(arrFieldNames.GetValue(i)) = "Reserved Field" Then ReservedFieldCount = ReservedFieldCount + 1
            Next

            If DirectionCount > 1 Then
                objErrorObj.Message = "Please Select  distinct DIRECTION Data field."
                Return False
            Else
                If DirectionCount = 1 Then
                    ' Or evaluates both comparisons, and either blank value fails, so setting only
                    ' the in value is rejected.
                    If objFormatSettings.Out_Dir_txtbox_Value = "" Or objFormatSettings.In_Dir_txtbox_Value = "" Then
                        objErrorObj.Message = "In Direction Field Vlaue or Out Direction field Value Cannot be Blank."
                        Return False
                    End If
                End If
                Return True
            End If
        End Function

        ''' <summary>
        ''' Reads one Format column chosen by SequenceNumber, so "3" reads Format3. A value that
        ''' names no FormatN column makes the query fail, and the exception text is returned. A NULL
        ''' column gives an empty string, and FieldValue is unchanged when the table has no row.
        ''' setupDB runs outside the Try.
        ''' </summary>
        Public Shared Sub GetFieldValueBySequenceNumber(ByVal SequenceNumber As String, ByRef FieldValue As String, ByRef objErrorObj As ErrorObj)
            objErrorObj = New ErrorObj
            setupDB()
            Dim objFormatOleDbCommand As New OleDbCommand
            Try
                objFormatOleDbCommand = New OleDbCommand("select  Format" & SequenceNumber & " as FieldValue  from   torrania_LogRecordFormat ")
                Dim objFormatOleDbDataReader As OleDbDataReader = MyExecuteReader(objFormatOleDbCommand)
                If objFormatOleDbDataReader.Read() Then
                    FieldValue = IIf(IsDBNull(objFormatOleDbDataReader("FieldValue")), "", objFormatOleDbDataReader("FieldValue"))
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the export table name from the first line of TableName.txt under the application
        ''' base directory. Any error opening or reading the file, an empty file, or an empty first
        ''' line all give "LogRecords", because in VB comparing a string with Nothing is also true
        ''' for an empty string.
        ''' </summary>
        Public Shared Sub GetTableName(ByRef TableName As String)
            Try
                Using objStreamReader As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "\TableName.txt")
                    objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)
                    TableName = objStreamReader.ReadLine()
                End Using
            Catch ex As Exception
                TableName = "LogRecords"
            End Try
            If TableName = Nothing Then TableName = "LogRecords"
        End Sub

        ''' <summary>
        ''' MDBDatabaseSettings.txt holds a Boolean on its first line and the file name on its
        ''' second. The first line must convert with CBool; otherwise the exception sends the method
        ''' to the default "DB_Downloader.mdb" even when a second line exists. A missing or empty
        ''' second line also gives the default. The parsed Boolean is not returned.
        ''' </summary>
        Public Shared Sub GetMDBFileLocation(ByRef FileName As String)
            Dim IsMDBEnabled As Boolean
            Try
                Using objStreamReader As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "MDBDatabaseSettings.txt")
                    objStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)
                    IsMDBEnabled = CBool(objStreamReader.ReadLine())
                    FileName = objStreamReader.ReadLine()
                End Using
            Catch ex As Exception
                FileName = "DB_Downloader.mdb"
            End Try
            If FileName = Nothing Then FileName = "DB_Downloader.mdb"
        End Sub

        ''' <summary>
        ''' Derives a direction from how many logs the user already has earlier on the same day; the
        ''' count runs from midnight of Logdate up to, but not including, Logdate itself. An even
        ''' count gives "out" and an odd one "in", so no earlier punch gives "out", one gives "in",
        ''' and two give "out". On failure, the result is an empty string and the existing objError
        ''' gets the message.
        ''' </summary>
        Public Shared Function GetLastDirection(ByVal Logdate As DateTime, ByVal UserId As String, ByRef objError As ErrorObj) As String
            Dim Direction As String = ""
            Try
                Dim LogCount As Integer
                Dim objCountOleDbDataReader As OleDbDataReader
                Dim objCountOleDbCommand As OleDbCommand

                setupDB()
                LogCount = 0
                objCountOleDbCommand = New OleDbCommand
                With objCountOleDbCommand
                    .CommandText = "select Count(DeviceLogId) from  torrania_DeviceLogs where LogDate >= #" & Logdate.ToString("yyyy-MM-dd") & " 00:00# and LogDate < #" & Logdate.ToString("yyyy-MM-dd HH:mm:ss") & "# and UserId='" & UserId & "'"
                End With
                objCountOleDbDataReader = MyExecuteReader(objCountOleDbCommand)
                If objCountOleDbDataReader.Read() Then
                    LogCount = objCountOleDbDataReader(0)
                End If
                If LogCount Mod 2 = 0 Then
                    Direction = "out"
                Else
                    Direction = "in"
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return Direction
        End Function

        ''' <summary>
        ''' Saves the parallel-database settings after ValidateParallelDatabaseDetails passes. With
        ''' no row in torrania_ParallelDatabaseDetails, one is inserted; otherwise the UPDATE, which
        ''' has no WHERE, rewrites every row, so the table is kept as a single settings row. The
        ''' count is read as text and compared with 0 through VB's implicit conversion. objError
        ''' must already exist, as its Message is assigned at once.
        ''' </summary>
        Public Shared Sub UpdateParallelDatabaseDetails(ByRef ObjParallelDatabaseDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            Try
                Dim objOleDbCommand As OleDbCommand
                Dim objOleDbDataReader As OleDbDataReader

                objError.Message = ValidateParallelDatabaseDetails(ObjParallelDatabaseDetails)
                If objError.Message <> "" Then
                    Exit Sub
                End If
                setupDB()

                objOleDbCommand = New OleDbCommand("select count(*) from torrania_ParallelDatabaseDetails")
                objOleDbDataReader = MyExecuteReader(objOleDbCommand)


                If objOleDbDataReader.Read() Then
                    If objOleDbDataReader.Item(0).ToString = 0 Then
                        objOleDbCommand = New OleDbCommand("Insert Into torrania_ParallelDatabaseDetails(DatabaseName,DatabasePassword,DatabaseType,DatabaseUserName,Direction,EmployeeCode,IsReservedField1,IsReservedField2,LogDate,Port,ReservedField1,ReservedField1Value,ReservedField2,ReservedField2Value,Service,ServerName,TableName,WorkCode,IsParallelDatabaseDowload) values('" & ObjParallelDatabaseDetails.DatabaseName & "','" & ObjParallelDatabaseDetails.DatabasePassword & "','" & ObjParallelDatabaseDetails.DatabaseType & "','" & ObjParallelDatabaseDetails.DatabaseUserName & "','" & ObjParallelDatabaseDetails.Direction & "','" & ObjParallelDatabaseDetails.EmployeeCode & "'," & ObjParallelDatabaseDetails.IsReservedField1 & "," & ObjParallelDatabaseDetails.IsReservedField2 & ",'" & ObjParallelDatabaseDetails.LogDate & "','" & ObjParallelDatabaseDetails.Port & "','" & ObjParallelDatabaseDetails.ReservedField1 & "','" & ObjParallelDatabaseDetails.ReservedField1Value & "','" & ObjParallelDatabaseDetails.ReservedField2 & "','" & ObjParallelDatabaseDetails.ReservedField2Value & "','" & ObjParallelDatabaseDetails.Service & "','" & ObjParallelDatabaseDetails.ServerName & "','" & ObjParallelDatabaseDetails.TableName & "','" & ObjParallelDatabaseDetails.WorkCode & "'," & ObjParallelDatabaseDetails.IsParallelDatabaseDowload & ")")
                        MyExecuteNonQuery(objOleDbCommand)
                    Else
                        objOleDbCommand = New OleDbCommand("Update torrania_ParallelDatabaseDetails set DatabaseName = '" & ObjParallelDatabaseDetails.DatabaseName & "', DatabasePassword='" & ObjParallelDatabaseDetails.DatabasePassword & "',DatabaseType='" & ObjParallelDatabaseDetails.DatabaseType & "',DatabaseUserName='" & ObjParallelDatabaseDetails.DatabaseUserName & "',Direction='" & ObjParallelDatabaseDetails.Direction & "',EmployeeCode='" & ObjParallelDatabaseDetails.EmployeeCode & "',IsReservedField1=" & ObjParallelDatabaseDetails.IsReservedField1 & ",IsReservedField2= " & ObjParallelDatabaseDetails.IsReservedField2 & ",LogDate= '" & ObjParallelDatabaseDetails.LogDate & "',Port = '" & ObjParallelDatabaseDetails.Port & "',ReservedField1='" & ObjParallelDatabaseDetails.ReservedField1 & "',ReservedField1Value='" & ObjParallelDatabaseDetails.ReservedField1Value & "', ReservedField2='" & ObjParallelDatabaseDetails.ReservedField2 & "',ReservedField2Value='" & ObjParallelDatabaseDetails.ReservedField2Value & "',ServerName='" & ObjParallelDatabaseDetails.ServerName & "',Service='" & ObjParallelDatabaseDetails.Service & "',TableName='" & ObjParallelDatabaseDetails.TableName & "',WorkCode='" & ObjParallelDatabaseDetails.WorkCode & "',IsParallelDatabaseDowload=" & ObjParallelDatabaseDetails.IsParallelDatabaseDowload & "")
                        MyExecuteNonQuery(objOleDbCommand)
                    End If
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally

                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Same insert-or-update as UpdateParallelDatabaseDetails, but without validation. It can
        ''' therefore store the settings, including the download flag, even when other fields would
        ''' fail ValidateParallelDatabaseDetails.
        ''' </summary>
        Public Shared Sub UpdateIsParrelDatabaseDownloadEnabled(ByRef ObjParallelDatabaseDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            Try
                Dim objOleDbCommand As OleDbCommand
                Dim objOleDbDataReader As OleDbDataReader

                setupDB()

                objOleDbCommand = New OleDbCommand("select count(*) from torrania_ParallelDatabaseDetails")
                objOleDbDataReader = MyExecuteReader(objOleDbCommand)

                If objOleDbDataReader.Read() Then
                    If objOleDbDataReader.Item(0).ToString = 0 Then
                        objOleDbCommand = New OleDbCommand("Insert Into torrania_ParallelDatabaseDetails(DatabaseName,DatabasePassword,DatabaseType,DatabaseUserName,Direction,EmployeeCode,IsReservedField1,IsReservedField2,LogDate,Port,ReservedField1,ReservedField1Value,ReservedField2,ReservedField2Value,Service,ServerName,TableName,WorkCode,IsParallelDatabaseDowload) values('" & ObjParallelDatabaseDetails.DatabaseName & "','" & ObjParallelDatabaseDetails.DatabasePassword & "','" & ObjParallelDatabaseDetails.DatabaseType & "','" & ObjParallelDatabaseDetails.DatabaseUserName & "','" & ObjParallelDatabaseDetails.Direction & "','" & ObjParallelDatabaseDetails.EmployeeCode & "'," & ObjParallelDatabaseDetails.IsReservedField1 & "," & ObjParallelDatabaseDetails.IsReservedField2 & ",'" & ObjParallelDatabaseDetails.LogDate & "','" & ObjParallelDatabaseDetails.Port & "','" & ObjParallelDatabaseDetails.ReservedField1 & "','" & ObjParallelDatabaseDetails.ReservedField1Value & "','" & ObjParallelDatabaseDetails.ReservedField2 & "','" & ObjParallelDatabaseDetails.ReservedField2Value & "','" & ObjParallelDatabaseDetails.Service & "','" & ObjParallelDatabaseDetails.ServerName & "','" & ObjParallelDatabaseDetails.TableName & "','" & ObjParallelDatabaseDetails.WorkCode & "'," & ObjParallelDatabaseDetails.IsParallelDatabaseDowload & ")")
                        MyExecuteNonQuery(objOleDbCommand)
                    Else
                        objOleDbCommand = New OleDbCommand("Update torrania_ParallelDatabaseDetails set DatabaseName = '" & ObjParallelDatabaseDetails.DatabaseName & "', DatabasePassword='" & ObjParallelDatabaseDetails.DatabasePassword & "',DatabaseType='" & ObjParallelDatabaseDetails.DatabaseType & "',DatabaseUserName='" & ObjParallelDatabaseDetails.DatabaseUserName & "',Direction='" & ObjParallelDatabaseDetails.Direction & "',EmployeeCode='" & ObjParallelDatabaseDetails.EmployeeCode & "',IsReservedField1=" & ObjParallelDatabaseDetails.IsReservedField1 & ",IsReservedField2= " & ObjParallelDatabaseDetails.IsReservedField2 & ",LogDate= '" & ObjParallelDatabaseDetails.LogDate & "',Port = '" & ObjParallelDatabaseDetails.Port & "',ReservedField1='" & ObjParallelDatabaseDetails.ReservedField1 & "',ReservedField1Value='" & ObjParallelDatabaseDetails.ReservedField1Value & "', ReservedField2='" & ObjParallelDatabaseDetails.ReservedField2 & "',ReservedField2Value='" & ObjParallelDatabaseDetails.ReservedField2Value & "',ServerName='" & ObjParallelDatabaseDetails.ServerName & "',Service='" & ObjParallelDatabaseDetails.Service & "',TableName='" & ObjParallelDatabaseDetails.TableName & "',WorkCode='" & ObjParallelDatabaseDetails.WorkCode & "',IsParallelDatabaseDowload=" & ObjParallelDatabaseDetails.IsParallelDatabaseDowload & "")
                        MyExecuteNonQuery(objOleDbCommand)
                    End If
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Fills the caller's ParallelDatabaseDetails from the first settings row; with no row, the
        ''' object is unchanged. The user name is trimmed and every other column is copied as
        ''' stored, so a NULL column throws and the Catch replaces objError. objError must exist on
        ''' entry, because its Message is cleared before the Try.
        ''' </summary>
        Public Shared Sub GetParallelDatabaseDetails(ByRef objParallelDatabaseDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            objError.Message = ""
            Try
                setupDB()
                Dim objParallelDatabaseDetailsOleDbDataReader As OleDb.OleDbDataReader
                Dim objParallelDatabaseDetailsOleDbCommand As OleDb.OleDbCommand

                objParallelDatabaseDetailsOleDbCommand = New OleDbCommand
                objParallelDatabaseDetailsOleDbCommand.CommandText = "select * from torrania_ParallelDatabaseDetails"
                objParallelDatabaseDetailsOleDbDataReader = MyExecuteReader(objParallelDatabaseDetailsOleDbCommand)
                If objParallelDatabaseDetailsOleDbDataReader.Read() Then
                    objParallelDatabaseDetails.DatabaseName = objParallelDatabaseDetailsOleDbDataReader("DatabaseName")
                    objParallelDatabaseDetails.DatabasePassword = objParallelDatabaseDetailsOleDbDataReader("DatabasePassword")
                    objParallelDatabaseDetails.DatabaseType = objParallelDatabaseDetailsOleDbDataReader("DatabaseType")
                    objParallelDatabaseDetails.DatabaseUserName = Trim(objParallelDatabaseDetailsOleDbDataReader("DatabaseUserName"))
                    objParallelDatabaseDetails.Direction = objParallelDatabaseDetailsOleDbDataReader("Direction")
                    objParallelDatabaseDetails.EmployeeCode = objParallelDatabaseDetailsOleDbDataReader("EmployeeCode")
                    objParallelDatabaseDetails.IsReservedField1 = objParallelDatabaseDetailsOleDbDataReader("IsReservedField1")
                    objParallelDatabaseDetails.IsReservedField2 = objParallelDatabaseDetailsOleDbDataReader("IsReservedField2")
                    objParallelDatabaseDetails.LogDate = objParallelDatabaseDetailsOleDbDataReader("LogDate")
                    objParallelDatabaseDetails.Port = objParallelDatabaseDetailsOleDbDataReader("Port")
                    objParallelDatabaseDetails.ReservedField1 = objParallelDatabaseDetailsOleDbDataReader("ReservedField1")
                    objParallelDatabaseDetails.ReservedField1Value = objParallelDatabaseDetailsOleDbDataReader("ReservedField1Value")
                    objParallelDatabaseDetails.ReservedField2 = objParallelDatabaseDetailsOleDbDataReader("ReservedField2")
                    objParallelDatabaseDetails.ReservedField2Value = objParallelDatabaseDetailsOleDbDataReader("ReservedField2Value")
                    objParallelDatabaseDetails.ServerName = objParallelDatabaseDetailsOleDbDataReader("ServerName")
                    objParallelDatabaseDetails.Service = objParallelDatabaseDetailsOleDbDataReader("Service")
                    objParallelDatabaseDetails.TableName = objParallelDatabaseDetailsOleDbDataReader("TableName")
                    objParallelDatabaseDetails.WorkCode = objParallelDatabaseDetailsOleDbDataReader("WorkCode")
                    objParallelDatabaseDetails.IsParallelDatabaseDowload = objParallelDatabaseDetailsOleDbDataReader("IsParallelDatabaseDowload")
                End If
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes one log row to an external database over OLE DB, using a connection opened from
        ''' the caller's string rather than the inherited one. The caller supplies both queries, and
        ''' neither is changed here: the insert runs only when DuplicacyCheckQuery returns no row.
        ''' The connection is closed and disposed in the Finally.
        ''' </summary>
        Public Shared Sub AddDeviceLogsToParallelDatabase(ByVal InsertQuery As String, ByVal DuplicacyCheckQuery As String, ByVal strConnectionString As String, ByRef objError As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Dim objOleDbCommand As OleDbCommand
            Try
                objOleDbConnection = New OleDbConnection(strConnectionString)
                objOleDbCommand = New OleDbCommand
                objOleDbConnection.Open()
                objOleDbCommand.Connection = objOleDbConnection
                objOleDbCommand.CommandType = CommandType.Text
                objOleDbCommand.CommandText = DuplicacyCheckQuery
                Dim objOleDbDataReader As OleDbDataReader = objOleDbCommand.ExecuteReader()
                ' Any row returned by the caller's check counts as a duplicate. The insert runs on
                ' a second command over the same connection.
                If Not objOleDbDataReader.Read Then
                    Dim objoleCmd As New OleDbCommand
                    objoleCmd.Connection = objOleDbConnection
                    objoleCmd.CommandType = CommandType.Text
                    objoleCmd.CommandText = InsertQuery
                    objoleCmd.ExecuteNonQuery()
                End If
                objOleDbDataReader.Close()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objOleDbCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Same check-then-insert pattern over ODBC. The connection object and its string are set
        ''' before the Try, and Open is the first step inside it, so an Open failure is reported
        ''' through objError. The connection is closed and disposed in the Finally.
        ''' </summary>
        Public Shared Sub AddDeviceLogsToParallelMySqlDatabase(ByVal InsertQuery As String, ByVal DuplicacyCheckQuery As String, ByVal strConnectionString As String, ByRef objError As ErrorObj)
            Dim objOdbcConnection As New OdbcConnection
            Dim objOdbcCommand As New OdbcCommand
            objOdbcConnection.ConnectionString = strConnectionString

            Try
                objOdbcConnection.Open()
                objOdbcCommand.Connection = objOdbcConnection
                objOdbcCommand.CommandType = CommandType.Text
                objOdbcCommand.CommandText = DuplicacyCheckQuery

                Dim dr As OdbcDataReader = objOdbcCommand.ExecuteReader()
                If Not dr.Read Then
                    objOdbcCommand = New OdbcCommand
                    objOdbcCommand.Connection = objOdbcConnection
                    objOdbcCommand.CommandType = CommandType.Text
                    objOdbcCommand.CommandText = InsertQuery
                    objOdbcCommand.ExecuteNonQuery()
                End If
                dr.Close()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objOdbcConnection.Close()
                objOdbcConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Queues a command with Status 'Pending' for the device with the given serial number.
        ''' GetDeviceCommandsBySerialNumber later returns pending commands in id order, and
        ''' UpdateDeviceCommandStatus rewrites a command's Status and ExecutionDate. Creation and
        ''' execution dates are stored as the strings passed in.
        ''' </summary>
        Public Shared Sub AddDeviceCommand(ByVal SerialNumber As String, ByVal objDeviceCommand As DeviceCommand, ByVal CreationDate As String, ByVal ExecutionDate As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim InsertDeviceCommandsOleDbCommand As OleDbCommand
                InsertDeviceCommandsOleDbCommand = New OleDbCommand("insert into torrania_DeviceCommands(Title, DeviceCommand, SerialNumber, Status, Type, CreationDate, ExecutionDate) values('" & objDeviceCommand.Title & "','" & objDeviceCommand.DeviceCommand & "','" & SerialNumber & "','Pending','" & objDeviceCommand.Type & "','" & CreationDate & "','" & ExecutionDate & "')")
                MyExecuteNonQuery(InsertDeviceCommandsOleDbCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the device's pending commands oldest first, by ascending DeviceCommandId,
        ''' appending them to the caller's list. It uses its own connection from setupDB1, which it
        ''' opens here and always closes and disposes in the Finally. objError is passed ByVal, so
        ''' the Catch can set the Message of the caller's object but cannot replace it, and it must
        ''' not be Nothing.
        ''' </summary>
        Public Shared Sub GetDeviceCommandsBySerialNumber(ByVal SerialNumber As String, ByVal objDeviceCommands As ArrayList, ByVal objError As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim GetDeviceCommandsListOleDbCommand As OleDbCommand
                GetDeviceCommandsListOleDbCommand = New OleDbCommand("SELECT * FROM torrania_DeviceCommands WHERE SerialNumber=? AND Status='Pending' ORDER BY DeviceCommandId asc")
                ' Parameters are positional: each AddWebParameter call fills the next ?, so the
                ' calls must follow the placeholders' order in the SQL text. RefineQueryForWeb
                ' only rewrites the text and leaves the parameters in place.
                AddWebParameter(GetDeviceCommandsListOleDbCommand, SerialNumber, objOleDbConnection)
                GetDeviceCommandsListOleDbCommand.CommandType = CommandType.Text
                GetDeviceCommandsListOleDbCommand.Connection = objOleDbConnection
                GetDeviceCommandsListOleDbCommand.CommandText = RefineQueryForWeb(GetDeviceCommandsListOleDbCommand.CommandText, objOleDbConnection)

                Dim DeviceCommandsOleDbDataReader As OleDbDataReader
                DeviceCommandsOleDbDataReader = GetDeviceCommandsListOleDbCommand.ExecuteReader
                While DeviceCommandsOleDbDataReader.Read
                    Dim objDeviceCommand As New DeviceCommand
                    objDeviceCommand.DeviceCommandId = DeviceCommandsOleDbDataReader("DeviceCommandId")
                    objDeviceCommand.Type = DeviceCommandsOleDbDataReader("Type")
                    objDeviceCommand.Title = DeviceCommandsOleDbDataReader("Title")
                    objDeviceCommand.DeviceCommand = DeviceCommandsOleDbDataReader("DeviceCommand")
                    objDeviceCommands.Add(objDeviceCommand)
                End While
                DeviceCommandsOleDbDataReader.Close()
                GetDeviceCommandsListOleDbCommand.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Sets Status and ExecutionDate of one queued command. The two parameters are added in the
        ''' same order as their placeholders, while the id is concatenated as an integer.
        ''' </summary>
        Public Shared Sub UpdateDeviceCommandStatus(ByVal DeviceCommandId As Integer, ByVal Status As String, ByVal ExecutionDate As String, ByRef objErrorObj As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()


                Dim UpdateDeviceCommandsOleDbCommand As New OleDbCommand
                UpdateDeviceCommandsOleDbCommand.CommandType = CommandType.Text
                UpdateDeviceCommandsOleDbCommand.Connection = objOleDbConnection
                UpdateDeviceCommandsOleDbCommand.CommandText = "update torrania_DeviceCommands set Status=? , ExecutionDate=? WHERE DeviceCommandId=" & DeviceCommandId
                AddWebParameter(UpdateDeviceCommandsOleDbCommand, Status, objOleDbConnection)
                AddWebParameter(UpdateDeviceCommandsOleDbCommand, ExecutionDate, objOleDbConnection)
                UpdateDeviceCommandsOleDbCommand.CommandText = RefineQueryForWeb(UpdateDeviceCommandsOleDbCommand.CommandText, objOleDbConnection)
                UpdateDeviceCommandsOleDbCommand.ExecuteNonQuery()
                UpdateDeviceCommandsOleDbCommand.Dispose()
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Stores the OpStamp for the device with this serial number. OpStamp is ByRef but only
        ''' read, and an unknown serial number updates no row without raising an error.
        ''' </summary>
        Public Shared Sub UpdateDeviceOpStampBySerialNumber(ByVal SerialNumber As String, ByRef OpStamp As String, ByRef objErrorObj As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()
                Dim UpdateDeviceOpStampOleDbCommand As New OleDbCommand
                UpdateDeviceOpStampOleDbCommand.CommandType = CommandType.Text
                UpdateDeviceOpStampOleDbCommand.Connection = objOleDbConnection
                UpdateDeviceOpStampOleDbCommand.CommandText = "Update torrania_Devices set OpStamp=? where SerialNumber= ?"
                AddWebParameter(UpdateDeviceOpStampOleDbCommand, OpStamp, objOleDbConnection)
                AddWebParameter(UpdateDeviceOpStampOleDbCommand, SerialNumber, objOleDbConnection)
                UpdateDeviceOpStampOleDbCommand.CommandText = RefineQueryForWeb(UpdateDeviceOpStampOleDbCommand.CommandText, objOleDbConnection)
                UpdateDeviceOpStampOleDbCommand.ExecuteNonQuery()
                UpdateDeviceOpStampOleDbCommand.Dispose()
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Sets IsExists to True only when a device with the serial number exists. It never sets
        ''' False, so the caller must start with False.
        ''' </summary>
        Public Shared Sub CheckExistenceOfDevice(ByVal SerialNumber As String, ByRef IsExists As Boolean, ByRef objErrorObj As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim objOleDbCommand As OleDbCommand
                Dim objOleDbDataReader As OleDbDataReader

                objOleDbCommand = New OleDbCommand
                objOleDbCommand.CommandType = CommandType.Text
                objOleDbCommand.Connection = objOleDbConnection
                objOleDbCommand.CommandText = "select * from torrania_Devices where SerialNumber= ?"
                AddWebParameter(objOleDbCommand, SerialNumber, objOleDbConnection)
                objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                objOleDbDataReader = objOleDbCommand.ExecuteReader
                If objOleDbDataReader.Read Then
                    IsExists = True
                End If
                objOleDbDataReader.Close()
                objOleDbCommand.Dispose()
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the DeviceId of the device with this serial number, leaving DeviceId unchanged
        ''' when none exists; the first matching row wins.
        ''' </summary>
        Public Shared Sub GetDeviceIdBySerialNumber(ByVal SerialNumber As String, ByRef DeviceId As Integer, ByRef objError As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim objOleDbCommand As OleDbCommand
                Dim objOleDbDataReader As OleDbDataReader
                objOleDbCommand = New OleDbCommand
                objOleDbCommand.CommandType = CommandType.Text
                objOleDbCommand.Connection = objOleDbConnection
                objOleDbCommand.CommandText = "select * from torrania_Devices where SerialNumber= ?"
                AddWebParameter(objOleDbCommand, SerialNumber, objOleDbConnection)
                objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                objOleDbDataReader = objOleDbCommand.ExecuteReader
                If objOleDbDataReader.Read Then
                    DeviceId = CStr(objOleDbDataReader("DeviceId"))
                End If
                objOleDbDataReader.Close()
                objOleDbCommand.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Parameterized twin of SaveEmployeeBio on its own setupDB1 connection, with the same
        ''' rules. "" and "0" mean no password or card, and group 0 means no group. FromSensorId -1
        ''' numbers the fingerprints by list position, while any other value stores only the first
        ''' template under that id. Text values go through AddWebParameter; EmployeeId, the group
        ''' and the fingerprint id are concatenated as integers.
        ''' </summary>
        Public Shared Sub SaveEmployeeBioForWeb(ByVal EmployeeId As Integer, ByVal Password As String, ByVal Card As String, ByVal Group As Integer, ByVal arrFP As ArrayList, ByVal Face As String, ByVal BioVer As String, ByRef objErrorObj As ErrorObj, Optional ByVal FromSensorId As Integer = -1)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                If Password <> "" And Password <> "0" Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeDevicePassword=? where EmployeeId=" & EmployeeId)
                    AddWebParameter(objOleDbCommand, Password, objOleDbConnection)
                    objOleDbCommand.CommandType = CommandType.Text
                    objOleDbCommand.Connection = objOleDbConnection
                    objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                    objOleDbCommand.ExecuteNonQuery()
                    objOleDbCommand.Dispose()
                End If

                If Card <> "" And Card <> "0" Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeRFIDNumber=? where EmployeeId=" & EmployeeId)
                    AddWebParameter(objOleDbCommand, Card, objOleDbConnection)
                    objOleDbCommand.CommandType = CommandType.Text
                    objOleDbCommand.Connection = objOleDbConnection
                    objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                    objOleDbCommand.ExecuteNonQuery()
                    objOleDbCommand.Dispose()
                End If

                If Not Group = 0 Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Update torrania_Employees set EmployeeDeviceGroup='" & Group & "' where EmployeeId=" & EmployeeId)
                    objOleDbCommand.CommandType = CommandType.Text
                    objOleDbCommand.Connection = objOleDbConnection
                    objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                    objOleDbCommand.ExecuteNonQuery()
                    objOleDbCommand.Dispose()
                End If

                If arrFP.Count > 0 Then
                    Dim i As Integer
                    Dim fpid As Integer = FromSensorId

                    For i = 0 To arrFP.Count - 1
                        If FromSensorId = -1 Then fpid = i

                        Dim objOleDbCommand As OleDbCommand
                        objOleDbCommand = New OleDbCommand("Delete from torrania_EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Fingerprint' and BioVersion=? and BioId=" & fpid)
                        AddWebParameter(objOleDbCommand, BioVer, objOleDbConnection)
                        objOleDbCommand.CommandType = CommandType.Text
                        objOleDbCommand.Connection = objOleDbConnection
                        objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                        objOleDbCommand.ExecuteNonQuery()

                        Dim objOleDbCommand2 As OleDbCommand
                        ' The version and the template are bound in the order of their
                        ' placeholders; each template is converted with CStr before binding.
                        objOleDbCommand2 = New OleDbCommand("Insert into torrania_EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Fingerprint',?," & fpid & ",?)")
                        AddWebParameter(objOleDbCommand2, BioVer, objOleDbConnection)
                        AddWebParameter(objOleDbCommand2, CStr(arrFP(i)), objOleDbConnection)
                        objOleDbCommand2.CommandType = CommandType.Text
                        objOleDbCommand2.Connection = objOleDbConnection
                        objOleDbCommand2.CommandText = RefineQueryForWeb(objOleDbCommand2.CommandText, objOleDbConnection)
                        objOleDbCommand2.ExecuteNonQuery()
                        objOleDbCommand2.Dispose()
                        If Not FromSensorId = -1 Then Exit For
                    Next
                End If

                If Face <> "" Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Delete  from torrania_EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Face' and BioVersion=?")
                    AddWebParameter(objOleDbCommand, BioVer, objOleDbConnection)
                    objOleDbCommand.CommandType = CommandType.Text
                    objOleDbCommand.Connection = objOleDbConnection
                    objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                    objOleDbCommand.ExecuteNonQuery()
                    objOleDbCommand.Dispose()

                    Dim objOleDbCommand2 As OleDbCommand
                    objOleDbCommand2 = New OleDbCommand("Insert into torrania_EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Face',?,0,?)")
                    AddWebParameter(objOleDbCommand2, BioVer, objOleDbConnection)
                    AddWebParameter(objOleDbCommand2, Face, objOleDbConnection)
                    objOleDbCommand2.CommandType = CommandType.Text
                    objOleDbCommand2.Connection = objOleDbConnection
                    objOleDbCommand2.CommandText = RefineQueryForWeb(objOleDbCommand2.CommandText, objOleDbConnection)
                    objOleDbCommand2.ExecuteNonQuery()
                    objOleDbCommand2.Dispose()
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Web-path version of AddDeviceLogs on its own setupDB1 connection. It keeps the same
        ''' direction mapping, duplicate key, pruning of older rows and LastLogDownloadDate update,
        ''' but uses parameters and does not copy into torrania_PunchTimeDetails. objError is always
        ''' replaced: left without a message for a new punch and set to "duplicate" otherwise.
        ''' </summary>
        Public Shared Sub AddDeviceLogsForWeb(ByVal objDeviceLogs As DeviceLogs, ByRef objError As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Dim DeviceDirection As String
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim objOleDbCommand1 As OleDbCommand
                Dim objOleDbDataReader1 As OleDbDataReader
                objOleDbCommand1 = New OleDbCommand("Select DeviceDirection from torrania_Devices where DeviceId=" & objDeviceLogs.DeviceId)
                objOleDbCommand1.CommandType = CommandType.Text
                objOleDbCommand1.Connection = objOleDbConnection
                objOleDbCommand1.CommandText = RefineQueryForWeb(objOleDbCommand1.CommandText, objOleDbConnection)
                objOleDbDataReader1 = objOleDbCommand1.ExecuteReader

                If objOleDbDataReader1.Read() Then

                    Select Case objOleDbDataReader1("DeviceDirection")
                        Case "in"
                            DeviceDirection = "in"
                        Case "out"
                            DeviceDirection = "out"
                        Case "altinout"
                            DeviceDirection = ""

                        Case "inout"
                            DeviceDirection = objDeviceLogs.DeviceDirection
                    End Select
                End If
                objOleDbCommand1.Dispose()
                objOleDbDataReader1.Close()

                Dim objOleDbCommand As OleDbCommand
                Dim objOleDbDataReader2 As OleDbDataReader
                objOleDbCommand = New OleDbCommand("Select 1 from torrania_DeviceLogs where UserId=? and LogDate=?")
                AddWebParameter(objOleDbCommand, objDeviceLogs.DeviceEmpCode, objOleDbConnection)
                AddWebParameter(objOleDbCommand, objDeviceLogs.LogDateInString, objOleDbConnection)
                objOleDbCommand.CommandType = CommandType.Text
                objOleDbCommand.Connection = objOleDbConnection
                objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                objOleDbDataReader2 = objOleDbCommand.ExecuteReader
                If Not objOleDbDataReader2.Read Then
                    objOleDbCommand.Dispose()
                    objOleDbDataReader2.Close()
                    Dim objOleDbCommand2 As OleDbCommand
                    ' The six placeholders take, in order: LogDate, the trimmed employee code, the
                    ' mapped direction, DownloadDate and WorkCode as text, and the raw reported
                    ' direction for c1.
                    objOleDbCommand2 = New OleDbCommand("Insert into torrania_DeviceLogs(DeviceId,LogDate,UserId,Direction,DownloadDate,WorkCode,c1) values(" & objDeviceLogs.DeviceId & ",?,?,?,?,?,?)")
                    AddWebParameter(objOleDbCommand2, objDeviceLogs.LogDateInString, objOleDbConnection)
                    AddWebParameter(objOleDbCommand2, Trim(objDeviceLogs.DeviceEmpCode), objOleDbConnection)
                    AddWebParameter(objOleDbCommand2, DeviceDirection, objOleDbConnection)
                    AddWebParameter(objOleDbCommand2, CStr(objDeviceLogs.DownloadDate), objOleDbConnection)
                    AddWebParameter(objOleDbCommand2, CStr(objDeviceLogs.WorkCode), objOleDbConnection)
                    AddWebParameter(objOleDbCommand2, objDeviceLogs.DeviceDirection, objOleDbConnection)
                    objOleDbCommand2.CommandType = CommandType.Text
                    objOleDbCommand2.Connection = objOleDbConnection
                    objOleDbCommand2.CommandText = RefineQueryForWeb(objOleDbCommand2.CommandText, objOleDbConnection)
                    objOleDbCommand2.ExecuteNonQuery()
                    objOleDbCommand2.Dispose()

                    Dim objOleDbCommand3 As OleDbCommand
                    Dim objOleDbDataReader3 As OleDbDataReader
                    objOleDbCommand3 = New OleDbCommand("Select DeviceLogId from torrania_DeviceLogs where UserId=? and LogDate=?  order by DeviceLogId desc")
                    AddWebParameter(objOleDbCommand3, objDeviceLogs.DeviceEmpCode, objOleDbConnection)
                    AddWebParameter(objOleDbCommand3, objDeviceLogs.LogDateInString, objOleDbConnection)
                    objOleDbCommand3.CommandType = CommandType.Text
                    objOleDbCommand3.Connection = objOleDbConnection
                    objOleDbCommand3.CommandText = RefineQueryForWeb(objOleDbCommand3.CommandText, objOleDbConnection)
                    objOleDbDataReader3 = objOleDbCommand3.ExecuteReader
                    ' As in AddDeviceLogs, this first Read steps over the row with the largest
                    ' DeviceLogId, so that row is kept and only older rows with the same key reach
                    ' the delete.
                    objOleDbDataReader3.Read()

                    While objOleDbDataReader3.Read()
                        Dim objOleDbCommand5 As OleDbCommand
                        objOleDbCommand5 = New OleDbCommand("delete  from torrania_DeviceLogs where DeviceLogId=" & objOleDbDataReader3("DeviceLogId"))
                        objOleDbCommand5.CommandType = CommandType.Text
                        objOleDbCommand5.Connection = objOleDbConnection
                        objOleDbCommand3.Dispose()
                        objOleDbDataReader3.Close()
                        objOleDbCommand5.CommandText = RefineQueryForWeb(objOleDbCommand5.CommandText, objOleDbConnection)
                        objOleDbCommand5.ExecuteNonQuery()
                        objOleDbCommand5.Dispose()
                    End While

                    Dim objOleDbCommand4 As OleDbCommand
                    Dim objOleDbDataReader4 As OleDbDataReader
                    objOleDbCommand4 = New OleDbCommand("Update torrania_Devices set LastLogDownloadDate=?  where DeviceId= " & objDeviceLogs.DeviceId & "")
                    AddWebParameter(objOleDbCommand4, objDeviceLogs.LogDateInString, objOleDbConnection)
                    objOleDbCommand4.CommandType = CommandType.Text
                    objOleDbCommand4.Connection = objOleDbConnection
                    objOleDbCommand4.CommandText = RefineQueryForWeb(objOleDbCommand4.CommandText, objOleDbConnection)
                    objOleDbDataReader4 = objOleDbCommand4.ExecuteReader
                    objOleDbDataReader4.Close()
                    objOleDbCommand4.Dispose()


                    objError = New ErrorObj
                Else
                    objError = New ErrorObj
                    objError.Message = "duplicate"
                End If
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                ' The Finally also disposes the inherited objOleDBCommand before closing and
                ' disposing this method's own connection.
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Resolves a device code to the active employee's id, creating a default employee when
        ''' none exists. The trimmed code is matched against EmployeeCodeInDevice; when found,
        ''' EmployeeName and CompanyId are filled too. EmployeeId is reset to 0 and objError
        ''' replaced at the start, so a caller can tell an unresolved code from a value left over
        ''' from before.
        ''' </summary>
        Public Shared Sub getEmployeeIdbyDeviceCodeForWeb(ByVal DeviceCode As String, ByVal LoginUserId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, Optional ByRef EmployeeName As String = "", Optional ByRef CompanyId As Integer = 0)
            EmployeeId = 0
            objError = New ErrorObj
            objError.Message = ""
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim EmployeeIdByDeviceCodeOleDbCommand As OleDbCommand
                Dim EmployeeIdOleDbDataReader As OleDbDataReader
                EmployeeIdByDeviceCodeOleDbCommand = New OleDbCommand("Select EmployeeId,CompanyId, EmployeeName From torrania_Employees Where EmployeeCodeInDevice=?  and RecordStatus=1 ")
                AddWebParameter(EmployeeIdByDeviceCodeOleDbCommand, Trim(DeviceCode), objOleDbConnection)
                EmployeeIdByDeviceCodeOleDbCommand.CommandType = CommandType.Text
                EmployeeIdByDeviceCodeOleDbCommand.Connection = objOleDbConnection

                EmployeeIdByDeviceCodeOleDbCommand.CommandText = RefineQueryForWeb(EmployeeIdByDeviceCodeOleDbCommand.CommandText, objOleDbConnection)
                EmployeeIdOleDbDataReader = EmployeeIdByDeviceCodeOleDbCommand.ExecuteReader()
                If EmployeeIdOleDbDataReader.Read() Then
                    EmployeeId = EmployeeIdOleDbDataReader("EmployeeId")
                    EmployeeName = EmployeeIdOleDbDataReader("EmployeeName")
                    CompanyId = EmployeeIdOleDbDataReader("CompanyId")
                End If
                EmployeeIdByDeviceCodeOleDbCommand.Dispose()

                ' A new employee gets the trimmed code as name, code, numeric code and device
                ' code. The other defaults are company, department and category 1, "Permanent",
                ' "Male", "Working", holiday group -1 and shift group 0. EmployeeName and
                ' CompanyId are not filled for a newly created employee.
                If EmployeeId = 0 Then
                    Dim objEmployee As New Employee

                    objEmployee.EmployeeCode = Trim(DeviceCode)
                    objEmployee.EmployeeName = Trim(DeviceCode)
                    objEmployee.NumericCode = Trim(DeviceCode)
                    objEmployee.DeviceCode = Trim(DeviceCode)

                    objEmployee.CompanyId = 1
                    objEmployee.CompanySName = "Default"

                    objEmployee.DepartmentId = 1
                    objEmployee.DepartmentSName = "Default"

                    objEmployee.CategoryId = 1
                    objEmployee.CategorySName = "Default"

                    objEmployee.EmployementType = "Permanent"
                    objEmployee.Gender = "Male"
                    objEmployee.Status = "Working"
                    objEmployee.Designation = ""
                    objEmployee.HolidayGroup = -1
                    objEmployee.Grade = ""
                    objEmployee.ShiftGroupId = 0
                    objEmployee.Team = ""
                    Dim InsertEmployeeOleDbCommand As OleDbCommand
                    InsertEmployeeOleDbCommand = New OleDbCommand("Insert into torrania_Employees(EmployeeName,EmployeeCode,Gender,CompanyId,DepartmentId,Designation,CategoryId,EmployementType,Status,DOJ,DOR,DOC,EmployeeCodeInDevice,StringCode,NumericCode,Location,Grade,Team,HolidayGroup,ShiftGroupId) values(?,?,'" & Trim(objEmployee.Gender) & "','" & objEmployee.CompanyId & "','" & objEmployee.DepartmentId & "','" & objEmployee.Designation & "','" & objEmployee.CategoryId & "','" & objEmployee.EmployementType & "','" & objEmployee.Status & "','" & objEmployee.DOJ.ToString("yyyy-MM-dd") & "','" & objEmployee.DOR.ToString("yyyy-MM-dd") & "','" & objEmployee.DOC.ToString("yyyy-MM-dd") & "',?,'" & objEmployee.StringCode & "',? ,'" & objEmployee.Location & "','" & objEmployee.Grade & "','" & objEmployee.Team & "'," & objEmployee.HolidayGroup & "," & objEmployee.ShiftGroupId & ")")
                    ' These four values fill the four placeholders in order: name, employee code,
                    ' EmployeeCodeInDevice and NumericCode.
                    AddWebParameter(InsertEmployeeOleDbCommand, Trim(objEmployee.EmployeeName), objOleDbConnection)
                    AddWebParameter(InsertEmployeeOleDbCommand, Trim(objEmployee.EmployeeCode), objOleDbConnection)
                    AddWebParameter(InsertEmployeeOleDbCommand, Trim(objEmployee.DeviceCode), objOleDbConnection)
                    AddWebParameter(InsertEmployeeOleDbCommand, objEmployee.NumericCode, objOleDbConnection)
                    InsertEmployeeOleDbCommand.CommandType = CommandType.Text
                    InsertEmployeeOleDbCommand.Connection = objOleDbConnection
                    InsertEmployeeOleDbCommand.CommandText = RefineQueryForWeb(InsertEmployeeOleDbCommand.CommandText, objOleDbConnection)
                    InsertEmployeeOleDbCommand.ExecuteScalar()
                    ' The first lookup command is run again, with its parameter still holding the
                    ' trimmed code, to read the id of the row just inserted.
                    EmployeeIdOleDbDataReader = EmployeeIdByDeviceCodeOleDbCommand.ExecuteReader()
                    If EmployeeIdOleDbDataReader.Read() Then EmployeeId = EmployeeIdOleDbDataReader("EmployeeId")
                End If
                EmployeeIdOleDbDataReader.Close()

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Records a device operation unless a row with the same serial number and execution time
        ''' already exists, so a re-sent operation log is stored once. The operation code is
        ''' concatenated as an integer, and the other two values are bound in placeholder order.
        ''' </summary>
        Public Shared Sub AddDeviceOperationLogs(ByVal DeviceOperationLogCode As Integer, ByVal DeviceOperationLogExecutedOn As String, ByVal SerialNumber As String, ByRef objError As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim objOleDbCommand1 As OleDbCommand
                Dim objOleDbDataReader1 As OleDbDataReader
                objOleDbCommand1 = New OleDbCommand("Select 1 from torrania_DeviceOperationLogs where SerialNumber=? and DeviceOperationLogExecutedOn=?")
                AddWebParameter(objOleDbCommand1, SerialNumber, objOleDbConnection)
                AddWebParameter(objOleDbCommand1, DeviceOperationLogExecutedOn, objOleDbConnection)
                objOleDbCommand1.CommandType = CommandType.Text
                objOleDbCommand1.Connection = objOleDbConnection
                objOleDbCommand1.CommandText = RefineQueryForWeb(objOleDbCommand1.CommandText, objOleDbConnection)
                objOleDbDataReader1 = objOleDbCommand1.ExecuteReader()
                objOleDbCommand1.Dispose()
                If Not objOleDbDataReader1.Read() Then
                    Dim objOleDbCommand As OleDbCommand
                    objOleDbCommand = New OleDbCommand("Insert into torrania_DeviceOperationLogs(DeviceOperationLogCode, DeviceOperationLogExecutedOn, SerialNumber) values(" & DeviceOperationLogCode & ",?,?)")
                    AddWebParameter(objOleDbCommand, DeviceOperationLogExecutedOn, objOleDbConnection)
                    AddWebParameter(objOleDbCommand, SerialNumber, objOleDbConnection)
                    objOleDbCommand.CommandType = CommandType.Text
                    objOleDbCommand.Connection = objOleDbConnection
                    objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
                    objOleDbCommand.ExecuteNonQuery()
                End If
                objOleDbDataReader1.Close()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Parameter-free query on its own setupDB1 connection that fills the same fields as
        ''' GetParallelDatabaseDetails, with the same rules. Only the first row is read, the user
        ''' name is trimmed, and the object is unchanged when the table is empty. objError is
        ''' required on entry and replaced on failure.
        ''' </summary>
        Public Shared Sub GetParallelDatabaseDetailsForWeb(ByRef objParallelDatabaseDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
            objError.Message = ""
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim objParallelDatabaseDetailsOleDbCommand As OleDbCommand

                objParallelDatabaseDetailsOleDbCommand = New OleDbCommand
                objParallelDatabaseDetailsOleDbCommand.CommandText = "select * from torrania_ParallelDatabaseDetails"
                objParallelDatabaseDetailsOleDbCommand.CommandType = CommandType.Text
                objParallelDatabaseDetailsOleDbCommand.Connection = objOleDbConnection
                objParallelDatabaseDetailsOleDbCommand.CommandText = RefineQueryForWeb(objParallelDatabaseDetailsOleDbCommand.CommandText, objOleDbConnection)
                Dim objParallelDatabaseDetailsOleDbDataReader As OleDbDataReader = objParallelDatabaseDetailsOleDbCommand.ExecuteReader

                If objParallelDatabaseDetailsOleDbDataReader.Read() Then
                    objParallelDatabaseDetails.DatabaseName = objParallelDatabaseDetailsOleDbDataReader("DatabaseName")
                    objParallelDatabaseDetails.DatabasePassword = objParallelDatabaseDetailsOleDbDataReader("DatabasePassword")
                    objParallelDatabaseDetails.DatabaseType = objParallelDatabaseDetailsOleDbDataReader("DatabaseType")
                    objParallelDatabaseDetails.DatabaseUserName = Trim(objParallelDatabaseDetailsOleDbDataReader("DatabaseUserName"))
                    objParallelDatabaseDetails.Direction = objParallelDatabaseDetailsOleDbDataReader("Direction")
                    objParallelDatabaseDetails.EmployeeCode = objParallelDatabaseDetailsOleDbDataReader("EmployeeCode")
                    objParallelDatabaseDetails.IsReservedField1 = objParallelDatabaseDetailsOleDbDataReader("IsReservedField1")
                    objParallelDatabaseDetails.IsReservedField2 = objParallelDatabaseDetailsOleDbDataReader("IsReservedField2")
                    objParallelDatabaseDetails.LogDate = objParallelDatabaseDetailsOleDbDataReader("LogDate")
                    objParallelDatabaseDetails.Port = objParallelDatabaseDetailsOleDbDataReader("Port")
                    objParallelDatabaseDetails.ReservedField1 = objParallelDatabaseDetailsOleDbDataReader("ReservedField1")
                    objParallelDatabaseDetails.ReservedField1Value = objParallelDatabaseDetailsOleDbDataReader("ReservedField1Value")
                    objParallelDatabaseDetails.ReservedField2 = objParallelDatabaseDetailsOleDbDataReader("ReservedField2")
                    objParallelDatabaseDetails.ReservedField2Value = objParallelDatabaseDetailsOleDbDataReader("ReservedField2Value")
                    objParallelDatabaseDetails.ServerName = objParallelDatabaseDetailsOleDbDataReader("ServerName")
                    objParallelDatabaseDetails.Service = objParallelDatabaseDetailsOleDbDataReader("Service")
                    objParallelDatabaseDetails.TableName = objParallelDatabaseDetailsOleDbDataReader("TableName")
                    objParallelDatabaseDetails.WorkCode = objParallelDatabaseDetailsOleDbDataReader("WorkCode")
                    objParallelDatabaseDetails.IsParallelDatabaseDowload = objParallelDatabaseDetailsOleDbDataReader("IsParallelDatabaseDowload")
                End If
                objParallelDatabaseDetailsOleDbDataReader.Close()
                objParallelDatabaseDetailsOleDbCommand.Dispose()

            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Stores the TransactionStamp for the device with this serial number. The stamp is bound
        ''' first and the serial number second, to match the placeholders.
        ''' GetDeviceTransactionStampAndOpStampAndTimeZoneBySerialNumber reads it back.
        ''' </summary>
        Public Shared Sub UpdateDeviceTransactionStampBySerialNumber(ByVal SerialNumber As String, ByRef TransactionStamp As String, ByRef objErrorObj As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()
                Dim UpdateDeviceTransactionStampOleDbCommand As New OleDbCommand
                UpdateDeviceTransactionStampOleDbCommand.CommandType = CommandType.Text
                UpdateDeviceTransactionStampOleDbCommand.Connection = objOleDbConnection
                UpdateDeviceTransactionStampOleDbCommand.CommandText = "Update torrania_Devices set TransactionStamp=? where SerialNumber= ?"
                AddWebParameter(UpdateDeviceTransactionStampOleDbCommand, TransactionStamp, objOleDbConnection)
                AddWebParameter(UpdateDeviceTransactionStampOleDbCommand, SerialNumber, objOleDbConnection)
                UpdateDeviceTransactionStampOleDbCommand.CommandText = RefineQueryForWeb(UpdateDeviceTransactionStampOleDbCommand.CommandText, objOleDbConnection)
                UpdateDeviceTransactionStampOleDbCommand.ExecuteNonQuery()
                UpdateDeviceTransactionStampOleDbCommand.Dispose()
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Stores LastPing as the given text for the device with this serial number. Parameters
        ''' follow the placeholder order, and an unknown serial number changes nothing.
        ''' </summary>
        Public Shared Sub UpdateDeviceLastPingBySerialNumber(ByVal SerialNumber As String, ByRef LastPing As String, ByRef objErrorObj As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()
                Dim UpdateDeviceOpStampOleDbCommand As New OleDbCommand
                UpdateDeviceOpStampOleDbCommand.CommandText = "Update torrania_Devices set LastPing =? where SerialNumber= ?"
                AddWebParameter(UpdateDeviceOpStampOleDbCommand, LastPing, objOleDbConnection)
                AddWebParameter(UpdateDeviceOpStampOleDbCommand, SerialNumber, objOleDbConnection)
                UpdateDeviceOpStampOleDbCommand.CommandType = CommandType.Text
                UpdateDeviceOpStampOleDbCommand.Connection = objOleDbConnection
                UpdateDeviceOpStampOleDbCommand.CommandText = RefineQueryForWeb(UpdateDeviceOpStampOleDbCommand.CommandText, objOleDbConnection)
                UpdateDeviceOpStampOleDbCommand.ExecuteNonQuery()
                UpdateDeviceOpStampOleDbCommand.Dispose()

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Reads TransactionStamp, OpStamp and TimeZone of the device with this serial number; a
        ''' device added through AddDevice starts with both stamps "0". The outputs stay unchanged
        ''' for an unknown serial number. A NULL in any of the three columns throws during
        ''' conversion and is reported through objError.
        ''' </summary>
        Public Shared Sub GetDeviceTransactionStampAndOpStampAndTimeZoneBySerialNumber(ByVal SerialNumber As String, ByRef TransactionStamp As String, ByRef TimeZone As String, ByRef OpStamp As String, ByRef objError As ErrorObj)
            Dim objOleDbConnection As OleDbConnection
            Try
                setupDB1(objOleDbConnection)
                objOleDbConnection.Open()

                Dim GetDeviceStampsListOleDbCommand As OleDbCommand
                GetDeviceStampsListOleDbCommand = New OleDbCommand
                GetDeviceStampsListOleDbCommand.CommandText = "select * from torrania_Devices where SerialNumber= ?"
                AddWebParameter(GetDeviceStampsListOleDbCommand, SerialNumber, objOleDbConnection)
                GetDeviceStampsListOleDbCommand.CommandType = CommandType.Text
                GetDeviceStampsListOleDbCommand.Connection = objOleDbConnection
                GetDeviceStampsListOleDbCommand.CommandText = RefineQueryForWeb(GetDeviceStampsListOleDbCommand.CommandText, objOleDbConnection)
                Dim DeviceStampsOleDbDataReader As OleDbDataReader
                DeviceStampsOleDbDataReader = GetDeviceStampsListOleDbCommand.ExecuteReader
                If DeviceStampsOleDbDataReader.Read() Then
                    TransactionStamp = DeviceStampsOleDbDataReader("TransactionStamp")
                    OpStamp = DeviceStampsOleDbDataReader("OpStamp")
                    TimeZone = DeviceStampsOleDbDataReader("TimeZone")
                End If
                DeviceStampsOleDbDataReader.Close()
                GetDeviceStampsListOleDbCommand.Dispose()

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.objOleDBCommand.Dispose()
                If Not (objOleDbConnection.State = ConnectionState.Closed) Then
                    objOleDbConnection.Close()
                End If
                objOleDbConnection.Dispose()

            End Try

        End Sub

        ''' <summary>
        ''' Adapts SQL that uses # date literals to the connection's provider, chosen by exact
        ''' Provider string. For "sqloledb" and "OraOLEDB.Oracle", every # after the first "where"
        ''' becomes a single quote, so where LogDate=#x# becomes where LogDate='x'. For
        ''' "OraOLEDB.Oracle" and "PGNP.1", an empty literal '' becomes ' ', and 'del_'+ becomes
        ''' 'del_' || for string joining. Any other provider gets the text unchanged.
        ''' </summary>
        Private Shared Function RefineQueryForWeb(ByVal SQLString As String, ByVal objOLEConnection As OleDbConnection) As String
            If objOLEConnection.Provider = "sqloledb" Or objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                SQLString = ReplaceHashAfterWhereForWeb(SQLString)
            End If
            If objOLEConnection.Provider = "OraOLEDB.Oracle" Or objOLEConnection.Provider = "PGNP.1" Then
                SQLString = SQLString.Replace("''", "' '")
                SQLString = SQLString.Replace("'del_'+", "'del_' ||")
            End If
            Return SQLString
        End Function

        ''' <summary>
        ''' Adds Value as the next positional parameter. OleDbCommand binds ? placeholders by
        ''' position, so the name "?" carries no meaning and the call order must match the
        ''' placeholders. Nothing is sent as an empty string. For "OraOLEDB.Oracle" and "PGNP.1", an
        ''' empty string is sent as one space, matching the '' to ' ' rewrite in RefineQueryForWeb.
        ''' </summary>
        Private Shared Sub AddWebParameter(ByVal objCommand As OleDbCommand, ByVal Value As Object, ByVal objConnection As OleDbConnection)
            If Value Is Nothing Then Value = ""
            If TypeOf Value Is String AndAlso CStr(Value) = "" AndAlso (objConnection.Provider = "OraOLEDB.Oracle" Or objConnection.Provider = "PGNP.1") Then
                Value = " "
            End If
            objCommand.Parameters.AddWithValue("?", Value)
        End Sub

        ''' <summary>
        ''' Finds the first "where", ignoring case, and replaces # with ' only from there to the
        ''' end, leaving the select list and FROM clause as they were. For "select a from t where
        ''' d=#x#", the prefix "select a from t " is kept and the rest becomes "where d='x'". Text
        ''' with no "where" is returned unchanged.
        ''' </summary>
        Public Shared Function ReplaceHashAfterWhereForWeb(ByVal str As String) As String
            Dim WherePosition As Integer
            Dim RefinedString As String = ""
            WherePosition = 0
            WherePosition = str.ToLower().IndexOf("where")
            Dim BeforeWhere As String = ""
            Dim AfterWhere As String = ""
            If WherePosition > -1 Then
                BeforeWhere = str.Substring(0, WherePosition)
                ' The length argument is the full length minus the prefix, so the substring runs
                ' from "where" to the end of the text.
                AfterWhere = str.Substring(WherePosition, str.Length - BeforeWhere.Length)
                RefinedString = BeforeWhere & AfterWhere.Replace("#", "'")
            Else
                RefinedString = str
            End If
            Return RefinedString
        End Function

        ''' <summary>
        ''' Fills the caller's DataSet with the distinct employees found in the vw_DeviceLogList SQL
        ''' text, after the caller's FilterExperession is applied to it as a subquery. The filter
        ''' must be a non-empty condition over that view's columns.
        ''' </summary>
        Public Shared Sub GetDeviceUsersListByDeviceId(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
            Try
                Dim objDeviceUsersOleDbCommand As OleDbCommand
                setupDB()
                objDeviceUsersOleDbCommand = New OleDbCommand
                With objDeviceUsersOleDbCommand
                    .CommandText = "select distinct EmployeeId,EmployeeName,EmployeeCodeInDevice,EmployeeCode,CompanySName,DepartmentSName,Location,CategorySName,EmployeesStatus,EmployementType from (select * from  ( " & vw_DeviceLogList & " )  a  where " & FilterExperession & ") b"
                End With
                MyFill(objDeviceUsersOleDbCommand, SourceDataSet)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Wraps the vw_DeviceCommands SQL text as a subquery and applies the caller's
        ''' FilterExpression, which must be a non-empty condition on its columns. It then returns
        ''' the first filled table's default view.
        ''' </summary>
        Public Shared Sub GetDeviceCommands(ByRef objdataview As DataView, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDataSet As DataSet
                Dim objDeviceCommandsOleDbCommand As New OleDbCommand
                objDeviceCommandsOleDbCommand.CommandText = "select * from  ( " & vw_DeviceCommands & " )  a  where " & FilterExpression
                objDataSet = New DataSet
                MyFill(objDeviceCommandsOleDbCommand, objDataSet)
                objdataview = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Same wrapping for vw_DeviceOperationLogs. An empty FilterExpression leaves the WHERE
        ''' without a condition, and the resulting failure is reported through objError.
        ''' </summary>
        Public Shared Sub GetDeviceOperationLogs(ByRef objdataview As DataView, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDataSet As DataSet
                Dim objOperationLogsOleDbCommand As New OleDbCommand
                objOperationLogsOleDbCommand.CommandText = "select * from  ( " & vw_DeviceOperationLogs & " )  a  where " & FilterExpression
                objDataSet = New DataSet
                MyFill(objOperationLogsOleDbCommand, objDataSet)
                objdataview = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes one queued command by id, whatever its status. objError is replaced only when
        ''' the deletion throws.
        ''' </summary>
        Public Shared Sub DeleteDeviceCommandById(ByVal DeviceCommandId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDeleteOleDbCommand As New OleDbCommand
                objDeleteOleDbCommand.CommandText = "Delete  from torrania_DeviceCommands where DeviceCommandId= " & DeviceCommandId
                MyExecuteNonQuery(objDeleteOleDbCommand)
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up a command by the DeviceCommandId already set on the passed object. Because
        ''' objDeviceCommand is ByRef, a match hands back a new DeviceCommand holding id, type,
        ''' title and command text; other fields are not filled. With no match, the caller's object
        ''' is returned untouched.
        ''' </summary>
        Public Shared Sub GetDeviceCommandById(ByRef objDeviceCommand As DeviceCommand, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objDeviceCommandOleDbDataReader As OleDbDataReader
                Dim objDeviceCommandOleDbCommand As New OleDbCommand
                objDeviceCommandOleDbCommand.CommandText = "select * from torrania_DeviceCommands where DeviceCommandId= " & objDeviceCommand.DeviceCommandId
                objDeviceCommandOleDbDataReader = MyExecuteReader(objDeviceCommandOleDbCommand)
                While objDeviceCommandOleDbDataReader.Read()
                    objDeviceCommand = New DeviceCommand
                    objDeviceCommand.DeviceCommandId = objDeviceCommandOleDbDataReader("DeviceCommandId")
                    objDeviceCommand.Type = objDeviceCommandOleDbDataReader("Type")
                    objDeviceCommand.Title = objDeviceCommandOleDbDataReader("Title")
                    objDeviceCommand.DeviceCommand = objDeviceCommandOleDbDataReader("DeviceCommand")
                End While
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

#End Region

    End Class

End Namespace
