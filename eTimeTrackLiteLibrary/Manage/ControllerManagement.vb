Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Imports eTimeTrackLiteLibrary.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.MyBase
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
''' <summary>
''' Shared data-access methods for controllers, their doors and downloaded controller logs. Each
''' method works through the inherited setupDB, MyExecuteReader, MyExecuteNonQuery, MyFill and
''' UnloadDB. Most methods wrap their work in Try and release the connection in Finally. Failures
''' are reported by writing the exception text into objError.Message, or by returning it as a
''' string, rather than by throwing.
''' </summary>
Public Class ControllerManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' Reads active building locations (RecordStatus=1) sorted by name. Each row is added as a
    ''' RecordList whose Id is the location id converted to a string. Rows are appended to the
    ''' caller's list instead of replacing it, so passing the same list twice duplicates entries. If
    ''' an error occurs mid-read, rows already added stay in the list and the message is set.
    ''' </summary>
    Public Shared Sub GetBuildingLocationList(ByRef objarrBuildingLocation As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim ar As RecordList
            Dim sSql As String
            Dim cmd As New OleDbCommand
            Dim myReader As OleDbDataReader
            sSql = "Select BuildingLocationId,BuildingLocationName from BuildingLocations where RecordStatus=1 order by BuildingLocationName"
            cmd.CommandText = sSql
            myReader = MyExecuteReader(cmd)
            While myReader.Read()
                ar = New RecordList
                ar.Id = CStr(myReader("BuildingLocationId"))
                ar.Name = myReader("BuildingLocationName")
                objarrBuildingLocation.Add(ar)
                ' Clearing ar here has no effect on the list entry. Each iteration creates a fresh
                ' RecordList anyway.
                ar = Nothing
            End While
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new list of active controllers sorted by ControllerName. Only id, name, door count,
    ''' IP address and port are filled; other Controller properties keep their defaults. The
    ''' caller's variable is replaced only after every row has been read, so after an exception
    ''' arrControllerList still holds whatever it referenced before the call.
    ''' </summary>
    Public Shared Sub GetControllerList(ByRef arrControllerList As ArrayList, ByRef objError As ErrorObj)
        Try

            setupDB()
            Dim Sqlstr As String
            Dim objCmd As New System.Data.OleDb.OleDbCommand
            Dim myReader As OleDbDataReader
            Dim controllerList As ArrayList
            Dim objController As Data.Master.Controller
            Sqlstr = "select * from Controllers " & _
                     " where  RecordStatus=1 order by ControllerName"
            objCmd.CommandText = Sqlstr
            myReader = MyExecuteReader(objCmd)
            controllerList = New ArrayList
            objController = New Data.Master.Controller
            While myReader.Read
                objController.ControllerId = myReader("ControllerId")
                objController.ControllerName = myReader("ControllerName")
                objController.DoorCount = myReader("DoorCount")
                objController.IPAddress = myReader("IPAddress")
                objController.IPPortNo = myReader("PortNumber")
                ' ArrayList stores references, which is why a new Controller is created after each
                ' Add. Reusing one object would make every entry show the last row's values.
                controllerList.Add(objController)
                objController = Nothing
                objController = New Data.Master.Controller
            End While
            arrControllerList = controllerList
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the stored LastLogDownloadDate for one active controller. If no active row matches,
    ''' the ByRef argument is left unchanged. Unlike the other readers here, this method has no
    ''' Finally block calling UnloadDB, and the reader is closed only when no exception occurs.
    ''' </summary>
    Public Shared Sub GetControllerLastLogDownloadDate(ByVal ControllerId As Integer, ByRef LastLogDownloadDate As String, ByRef objError As ErrorObj)
        Try


            setupDB()
            Dim Sqlstr As String
            Dim objCmd As New System.Data.OleDb.OleDbCommand
            Dim myReader As OleDbDataReader
            ' ControllerId is an Integer, so concatenating it always yields a plain number in the
            ' WHERE clause.
            Sqlstr = "select LastLogDownloadDate " & _
                     " from Controllers " & _
                     " where  RecordStatus=1 and Controllerid=" & ControllerId
            objCmd.CommandText = Sqlstr
            myReader = MyExecuteReader(objCmd)

            If myReader.Read Then LastLogDownloadDate = myReader("LastLogDownloadDate")
            myReader.Close()
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same query and field mapping as GetControllerList. The result has the same shape
    ''' and the same ordering by ControllerName.
    ''' </summary>
    Public Shared Sub GetControllerListForLogs(ByRef arrControllerList As ArrayList, ByRef objError As ErrorObj)
        Try

            setupDB()
            Dim Sqlstr As String
            Dim objCmd As New System.Data.OleDb.OleDbCommand
            Dim myReader As OleDbDataReader
            Dim controllerList As ArrayList
            Dim objController As Data.Master.Controller
            Sqlstr = "select * from Controllers " & _
                     " where  RecordStatus=1 order by ControllerName"
            objCmd.CommandText = Sqlstr
            myReader = MyExecuteReader(objCmd)
            controllerList = New ArrayList
            objController = New Data.Master.Controller
            While myReader.Read
                objController.ControllerId = myReader("ControllerId")
                objController.ControllerName = myReader("ControllerName")
                objController.DoorCount = myReader("DoorCount")
                objController.IPAddress = myReader("IPAddress")
                objController.IPPortNo = myReader("PortNumber")
                controllerList.Add(objController)
                objController = Nothing
                objController = New Data.Master.Controller
            End While
            arrControllerList = controllerList
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Fills a DataSet with every column of active doors sorted by DoorName and hands back the
    ''' first table's DefaultView. Because a filled DataSet is disconnected, the view remains
    ''' readable after UnloadDB runs in Finally.
    ''' </summary>
    Public Shared Sub GetControllerDoorList(ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Try

            setupDB()
            Dim Sqlstr As String
            Dim ds As DataSet
            Dim objCmd As New System.Data.OleDb.OleDbCommand
            Sqlstr = "select * from ControllerDoors " & _
                     " where  RecordStatus=1 order by DoorName"
            objCmd.CommandText = Sqlstr
            ds = New DataSet
            MyFill(objCmd, ds)
            objdataView = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first failing rule's message, or "" when the controller passes. Field rules run
    ''' in order and stop at the first failure: name present, at most 50 characters, building
    ''' chosen, IP format, then transport-specific fields. Only then is the database checked for
    ''' another active controller with the same name or IP. Example: a valid name with
    ''' BuildingLocationId 0 returns "Please Select Building Location." without opening the
    ''' database.
    ''' </summary>
    Public Shared Function ValidateController(ByVal objController As Data.Master.Controller) As String

        If Trim(objController.ControllerName) = "" Then
            Return "Please enter Controller Name."
        ElseIf Len(objController.ControllerName) > 50 Then
            Return "Please enter Controller Name with less than 50 characters."
        ElseIf objController.BuildingLocationId = 0 Then
            Return "Please Select Building Location."

        ElseIf Not IsValidIPAddress(objController.IPAddress) Then
            Return "Please enter valid  IPAddress."
        ElseIf objController.IsTCTIP Then
            If objController.IPAddress = "" Then
                Return "Please enter IPAddress."
            End If
            If objController.IPPortNo = "" Then
                Return "Please enter IP PortNo ."
            End If
            If Not ValidateInteger(objController.IPPortNo) Then
                Return "Please enter Valid IP PortNo.It should be numeric value."
            End If

        Else
            If objController.SerialPortNo = "" Then
                Return "Please enter Serial Port Number."
            End If
            If objController.BaudRate = "" Then
                Return "Please enter BaudRate ."
            End If

        End If

        Try
            setupDB()
            Dim sSql As String
            Dim cmd As OleDbCommand
            Dim myReader As OleDbDataReader
            ' Matches on name or IP, but excludes the row whose id equals
            ' objController.ControllerId. This lets an update keep its own name and IP without
            ' being reported as a duplicate. OleDb binds ? placeholders by position, so the two
            ' parameters below must stay in name-then-IP order.
            sSql = "Select ControllerId From Controllers" & _
                   " where (ControllerName=? or (IpAddress =?)) and ControllerId <>" & objController.ControllerId & " and " & _
                   "  RecordStatus = 1"
            cmd = New OleDbCommand(sSql)
            ' If(x, "") substitutes an empty string when the value is Nothing, so the parameter
            ' always has a value.
            cmd.Parameters.AddWithValue("@ControllerName", If(objController.ControllerName, ""))
            cmd.Parameters.AddWithValue("@IpAddress", If(objController.IPAddress, ""))
            myReader = MyExecuteReader(cmd)
            If myReader.Read Then
                Return "Controller  already exists."

            End If
        Catch ex As Exception
            ' A database error is returned as the validation message, so AddController and
            ' UpdateController treat it as a failure and skip their writes. The Finally block
            ' still runs UnloadDB after this Return.
            Return ex.Message
        Finally
            UnloadDB()
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Validates first and exits before any write if a message comes back. It then inserts the
    ''' controller, reads back its new id, and inserts one door per DoorCount. Doors are named
    ''' "&lt;ControllerName&gt;-n" with DoorNumber n starting at 1. Example: controller "Main" with
    ''' DoorCount 4 gets doors Main-1 to Main-4 numbered 1 to 4. The new id is written back into
    ''' objController.
    ''' </summary>
    Public Shared Sub AddController(ByRef objController As Data.Master.Controller, ByRef objError As ErrorObj)
        objError.Message = ValidateController(objController)
        If objError.Message <> "" Then Exit Sub
        Try

            Dim NoOfDoors, NoOfRecords As Integer

            setupDB()
            Dim Sqlstr As String
            Dim cmd1, cmd3 As OleDbCommand
            Dim cmd2 As OleDbCommand
            Dim myreader As OleDbDataReader
            ' Text fields use ? placeholders, filled by cmd1's parameters in the exact order they
            ' appear: name, type, IP, port, baud rate, serial port, interlock. Numbers and flags
            ' are concatenated in quotes. CInt(True) is -1 in Visual Basic, so IsTCTIP,
            ' AutoSynchronizeDeviceTime and SwitchTwoDoorway are stored as -1 or 0.
            ' LastLogDownloadDate starts at 1900-01-01 00:00.
            Sqlstr = "Insert into Controllers" & _
                     "(ControllerName,Type,DoorCount,BuildingLocationId,IsTCTIP,IPAddress,PortNumber,BaudRate,SerialPortNumber,AntiPassback,AutoSynchronizeDeviceTime,SwitchTwoDoorway,Interlock,RecordStatus,LastLogDownloadDate) " & _
                     "values(" & _
                     "?,?,'" & _
                     objController.DoorCount & "','" & _
                     objController.BuildingLocationId & "','" & _
                     CInt(objController.IsTCTIP) & "',?,?,?,?,'" & _
                     objController.AntiPassBack & "','" & _
                     CInt(objController.AutoSynchronizeDeviceTime) & "','" & _
                     CInt(objController.SwitchTwoDoorTwoWay) & "',?,'1','1900-01-01 00:00')"
            cmd1 = New OleDbCommand(Sqlstr)
            cmd1.Parameters.AddWithValue("@ControllerName", Trim(objController.ControllerName))
            cmd1.Parameters.AddWithValue("@Type", ToParameterText(objController.Type))
            cmd1.Parameters.AddWithValue("@IPAddress", ToParameterText(objController.IPAddress))
            cmd1.Parameters.AddWithValue("@PortNumber", ToParameterText(objController.IPPortNo))
            cmd1.Parameters.AddWithValue("@BaudRate", ToParameterText(objController.BaudRate))
            cmd1.Parameters.AddWithValue("@SerialPortNumber", ToParameterText(objController.SerialPortNo))
            cmd1.Parameters.AddWithValue("@Interlock", ToParameterText(objController.InterLock))
            MyExecuteNonQuery(cmd1)

            ' The new controller's id is taken as the highest ControllerId in the table right
            ' after the insert.
            cmd2 = New OleDbCommand("Select max(ControllerId) From Controllers")
            myreader = MyExecuteReader(cmd2)
            If myreader.Read Then objController.ControllerId = myreader(0)

            NoOfRecords = 1
            NoOfDoors = objController.DoorCount
            ' The loop runs for NoOfRecords = 1 through NoOfDoors. A DoorCount of 0 inserts no
            ' doors.
            While NoOfRecords < NoOfDoors + 1
                ' Every new door gets the same fixed settings; only the ControllerId, the name and
                ' the DoorNumber vary per row. The single ? is the door name supplied by cmd3.
                Sqlstr = "Insert into ControllerDoors" & _
                     "(ControllerId,DoorName,DoorNumber,ValidTimeZoneId,NormalOpenTimeZoneId,LockDriveDuration,PunchInterval,SensorType,DoorStatusDelay,CloseAndReverseLock," & _
                       "VerifyMode,DuressPassword,EmergencyPassword,CurrentPanel,AllPanel,RecordStatus,IsAttendance) " & _
                       "values('" & _
                    objController.ControllerId & "',?,'" & _
                     NoOfRecords & "','" & _
                     "1" & "','" & _
                     "0" & "','" & _
                     "5" & "','" & _
                     "2" & "','" & _
                     "None" & "','" & _
                    "15" & "'," & _
                    0 & ",'" & _
                    "Card" & "','" & _
                    "0" & "','" & _
                    "0" & "'," & _
                    0 & "," & _
                    0 & ",'" & _
                     "1" & "',-1)"

                cmd3 = New OleDbCommand(Sqlstr)
                cmd3.Parameters.AddWithValue("@DoorName", objController.ControllerName & "-" & NoOfRecords)
                MyExecuteNonQuery(cmd3)
                NoOfRecords = NoOfRecords + 1
            End While

        Catch ex As Exception
            ' Nothing here is wrapped in a transaction. A failure partway through leaves the
            ' controller row and any doors already inserted in place, with the message set.
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Validates, then rewrites the controller row by id. It then renumbers the controller's active
    ''' doors in ascending ControllerDoorId order and renames them "&lt;ControllerName&gt;-n". Door
    ''' rows are never added or removed here, even if DoorCount changed. Example: active doors with
    ''' ids 7, 9 and 12 under "Lobby" become Lobby-1, Lobby-2 and Lobby-3 with DoorNumber 1, 2 and
    ''' 3.
    ''' </summary>
    Public Shared Sub UpdateController(ByRef objController As Data.Master.Controller, ByRef objError As ErrorObj)
        objError.Message = ValidateController(objController)
        If objError.Message <> "" Then Exit Sub
        Try
            Dim ControllerDoorList As ArrayList
            Dim NoOfRecords, i As Integer

            setupDB()
            Dim Sqlstr As String
            Dim cmd1 As OleDbCommand
            Dim cmd2 As OleDbCommand
            Dim cmd3 As OleDbCommand
            Dim myreader As OleDbDataReader
            ' Placeholder order is name, type, IP, port, baud rate, serial port, interlock,
            ' matching cmd1's parameters below. AntiPassback is concatenated without quotes; the
            ' other literal values are quoted.
            Sqlstr = "Update Controllers set ControllerName=?" & _
                     ",Type=?" & _
                     ",DoorCount='" & Trim(objController.DoorCount) & _
                     "',BuildingLocationId='" & objController.BuildingLocationId & _
                     "',IsTCTIP= " & CInt(objController.IsTCTIP) & _
                     ",IPAddress=?" & _
                     ",PortNumber=?" & _
                     ",BaudRate=?,SerialPortNumber=?" & _
                     " ,AntiPassback=" & objController.AntiPassBack & _
                     ",AutoSynchronizeDeviceTime='" & CInt(objController.AutoSynchronizeDeviceTime) & _
                     "', SwitchTwoDoorway='" & CInt(objController.SwitchTwoDoorTwoWay) & _
                     "', Interlock=?" & _
                     " where ControllerId=  " & objController.ControllerId & ""
            cmd1 = New OleDbCommand(Sqlstr)
            cmd1.Parameters.AddWithValue("@ControllerName", Trim(objController.ControllerName))
            cmd1.Parameters.AddWithValue("@Type", ToParameterText(objController.Type))
            cmd1.Parameters.AddWithValue("@IPAddress", ToParameterText(objController.IPAddress))
            cmd1.Parameters.AddWithValue("@PortNumber", ToParameterText(objController.IPPortNo))
            cmd1.Parameters.AddWithValue("@BaudRate", ToParameterText(objController.BaudRate))
            cmd1.Parameters.AddWithValue("@SerialPortNumber", ToParameterText(objController.SerialPortNo))
            cmd1.Parameters.AddWithValue("@Interlock", ToParameterText(objController.InterLock))
            MyExecuteNonQuery(cmd1)

            ControllerDoorList = New ArrayList
            cmd2 = New OleDbCommand
            ' Ordering by ControllerDoorId keeps the numbering stable between saves. All ids are
            ' collected before any door is updated.
            cmd2.CommandText = "Select ControllerDoorId from ControllerDoors where RecordStatus=1 and ControllerId= " & objController.ControllerId & " order by ControllerDoorId"
            myreader = MyExecuteReader(cmd2)
            While myreader.Read()
                ControllerDoorList.Add(myreader("ControllerDoorId"))

            End While
            i = 0
            NoOfRecords = 1
            ' Each door is updated individually by both its own id and the controller id. The
            ' counter runs once per active door found.
            While i < ControllerDoorList.Count
                cmd3 = New OleDbCommand("Update ControllerDoors set  " & _
                    " DoorName=?," & _
                     "DoorNumber='" & NoOfRecords & "'" & _
                    " where ControllerDoorId =" & ControllerDoorList(i) & " and ControllerId= " & objController.ControllerId & "")
                cmd3.Parameters.AddWithValue("@DoorName", objController.ControllerName & "-" & NoOfRecords)
                MyExecuteNonQuery(cmd3)
                NoOfRecords = NoOfRecords + 1
                i = i + 1
            End While


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub
    ''' <summary>
    ''' Looks up an active controller by the id already set on objController and fills the same
    ''' object. If no active row matches, the object is left as it was. PreviousControllerName also
    ''' receives the stored name, so once ControllerName is edited, the object carries both the old
    ''' and the new name.
    ''' </summary>
    Public Shared Sub GetControllerDetailsById(ByRef objController As Data.Master.Controller, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim Sqlstr As String
            Dim objcmd As New OleDbCommand
            Dim myreader As OleDbDataReader
            Sqlstr = "select * from Controllers where ControllerId= " & objController.ControllerId & " and RecordStatus=1 "

            objcmd.CommandText = Sqlstr
            myreader = MyExecuteReader(objcmd)
            If myreader.Read Then
                objController.ControllerName = myreader("ControllerName")
                objController.Type = myreader("Type")
                objController.DoorCount = myreader("DoorCount")
                objController.BuildingLocationId = myreader("BuildingLocationId")
                objController.AntiPassBack = myreader("AntiPassBack")
                ' The stored flag is converted with CInt before assignment. Stored values such as
                ' -1 or 0 from AddController come through as integers.
                objController.IsTCTIP = CInt(myreader("IsTCTIP"))
                objController.IPAddress = myreader("IPAddress")
                objController.IPPortNo = myreader("PortNumber")
                objController.SerialPortNo = myreader("SerialPortNumber")
                objController.BaudRate = myreader("BaudRate")
                objController.SwitchTwoDoorTwoWay = myreader("SwitchTwoDoorway")
                objController.AutoSynchronizeDeviceTime = myreader("AutoSynchronizeDeviceTime")
                objController.InterLock = myreader("InterLock")
                objController.PreviousControllerName = myreader("ControllerName")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Issues one query per entry in DoorIdList and returns the message at the first door that
    ''' appears in an active AccessGroupDoors row. Returns "" when no door matches or the list is
    ''' empty. The caller must fill DoorIdList, since this method does not load doors itself. Return
    ''' inside Try still passes through Finally, so UnloadDB runs on every path.
    ''' </summary>
    Public Shared Function ValidateDoorsInAccessGroup(ByVal objController As Data.Master.Controller) As String

        Try
            Dim i As Integer

            Dim myReader As OleDbDataReader
            Dim cmd As OleDbCommand
            setupDB()

            i = 0
            While i < objController.DoorIdList.Count


                cmd = New OleDbCommand("Select doorId From AccessGroupDoors" & _
                       " where DoorId=" & objController.DoorIdList(i) & " and " & _
                       "  RecordStatus = 1")
                myReader = MyExecuteReader(cmd)
                If myReader.Read Then
                    Return "Controller and Doors already exists in Access Groups."
                End If
                i = i + 1
            End While
        Catch ex As Exception
            Return ex.Message
        Finally
            UnloadDB()
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Soft delete, refused when any listed door belongs to an access group. Otherwise it sets
    ''' RecordStatus=0 on the controller, its doors, its linkage settings and its multi-card
    ''' combinations. It also prefixes "del_" to the controller, linkage and combination names, so
    ''' "Lobby" becomes "del_Lobby". Door names are not prefixed.
    ''' </summary>
    Public Shared Sub DeleteController(ByRef objController As Data.Master.Controller, ByRef objError As ErrorObj)


        Try
            objError.Message = ValidateDoorsInAccessGroup(objController)
            If objError.Message <> "" Then Exit Sub

            setupDB()


            Dim cmd As OleDbCommand
            Dim cmd2 As OleDbCommand
            Dim cmd3 As OleDbCommand
            Dim cmd4 As OleDbCommand

            ' The four updates run one after another with no transaction. If one fails, the
            ' earlier ones stay applied and objError receives the exception text.
            cmd = New OleDbCommand("Update Controllers set RecordStatus=0, ControllerName= 'del_'+ ControllerName   where ControllerId= " & objController.ControllerId & "")

            MyExecuteNonQuery(cmd)
            cmd2 = New OleDbCommand("Update ControllerDoors set RecordStatus=0   where ControllerId= " & objController.ControllerId & "")

            MyExecuteNonQuery(cmd2)

            cmd3 = New OleDbCommand("Update LinkageSettings set RecordStatus=0  ,LinkageSettingName= 'del_'+ LinkageSettingName where ControllerId= " & objController.ControllerId & "")

            MyExecuteNonQuery(cmd3)

            cmd4 = New OleDbCommand("Update MultiCardCombinations set RecordStatus=0  ,MultiCardCombinationName= 'del_'+ MultiCardCombinationName where ControllerId= " & objController.ControllerId & "")

            MyExecuteNonQuery(cmd4)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()

        End Try
    End Sub
    ''' <summary>
    ''' Takes no controller id. It returns every active door of every active controller, joined with
    ''' controller name, IP and port, and sorted by controller name then door name.
    ''' </summary>
    Public Shared Sub GetControllerDoorsByControllerId(ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Try

            setupDB()
            Dim Sqlstr As String
            Dim ds As DataSet
            Dim objCmd As New System.Data.OleDb.OleDbCommand
            Sqlstr = "SELECT Controllers.ControllerId, Controllers.ControllerName, Controllers.IpAddress,Controllers.PortNumber,ControllerDoors.ControllerDoorId, ControllerDoors.DoorName " & _
                     " FROM Controllers INNER JOIN " & _
                     "ControllerDoors ON Controllers.ControllerId = ControllerDoors.ControllerId" & _
                     " where Controllers.RecordStatus=1 and ControllerDoors.RecordStatus=1 order by Controllers.ControllerName,ControllerDoors.DoorName"
            objCmd.CommandText = Sqlstr
            ds = New DataSet
            MyFill(objCmd, ds)
            objdataView = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Treats a log as a duplicate when an active row has the same controller id, the same user id
    ''' and the same log time to the second. The date is formatted yyyy-MM-dd HH:mm:ss inside #
    ''' delimiters. Any error text is returned instead, which AddLogRecord treats as a rejection.
    ''' </summary>
    Public Shared Function ValidateControllerLogRecords(ByVal objControllerLogRecords As Master.ControllerLogRecords) As String

        Try
            Dim myreader As OleDbDataReader
            Dim cmd As OleDbCommand
            setupDB()
            cmd = New OleDbCommand("Select ControllerLogId From ControllerLogs" & _
               " where ControllerId=" & objControllerLogRecords.ControllerId & "  and LogDate=#" & CDate(objControllerLogRecords.LogDateTime).ToString("yyyy-MM-dd HH:mm:ss") & "# and UserId=" & objControllerLogRecords.UserId & " and " & _
                     "  RecordStatus = 1")

            myreader = MyExecuteReader(cmd)
            If myreader.Read() Then
                Return "Controller Log already exists."
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            UnloadDB()
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Runs these steps in order: reject duplicates, insert the ControllerLogs row, read its new id
    ''' back into the object, and stamp the controller's LastLogDownloadDate. When UserId is
    ''' non-zero, it then ensures an employee exists for that code and finds the door matching
    ''' DoorNo on this controller. It creates a Devices row named after the door if none exists, and
    ''' passes a device log to DeviceManagement.AddDeviceLogs.
    ''' </summary>
    Public Shared Sub AddLogRecord(ByRef objControllerLogRecords As Master.ControllerLogRecords, ByRef objError As ErrorObj)
        objError.Message = ValidateControllerLogRecords(objControllerLogRecords)
        If objError.Message <> "" Then Exit Sub
        Try
            setupDB()
            Dim sqlstring As String
            Dim myreader As OleDbDataReader
            Dim cmd, cmd1, cmd2 As OleDbCommand
            ' All values are concatenated as quoted literals, with both dates formatted to the
            ' second. RecordStatus is always 1.
            sqlstring = "Insert into ControllerLogs" & _
                       "(ControllerId,DownloadDate,LogDate,VerifyType,InOutState,UserId,EventType,RecordStatus) " & _
                       "values('" & _
                       Trim(objControllerLogRecords.ControllerId) & "','" & _
                       CDate(objControllerLogRecords.DownloadDateTime).ToString("yyyy-MM-dd HH:mm:ss") & "','" & _
                       CDate(objControllerLogRecords.LogDateTime).ToString("yyyy-MM-dd HH:mm:ss") & "','" & _
                       objControllerLogRecords.VerifyType & "','" & _
                       objControllerLogRecords.InOutState & "','" & _
                       objControllerLogRecords.UserId & "','" & _
                       objControllerLogRecords.EventType & "',1)"
            cmd = New OleDbCommand(sqlstring)
            MyExecuteNonQuery(cmd)

            cmd1 = New OleDbCommand
            ' The new log's id is taken as the highest ControllerLogId right after the insert.
            cmd1.CommandText = "Select max(ControllerLogId) From ControllerLogs"
            myreader = MyExecuteReader(cmd1)
            If myreader.Read Then objControllerLogRecords.ControllerLogId = myreader(0)


            ' The stamp is this log's own time formatted to the minute, so seconds are dropped. It
            ' is overwritten with every log added, so after processing a batch it holds the time
            ' of the last log processed, whatever its order.
            sqlstring = "Update Controllers set LastLogDownloadDate='" & CDate(objControllerLogRecords.LogDateTime).ToString("yyyy-MM-dd HH:mm") & _
                              "' where RecordStatus=1 and ControllerId=  " & objControllerLogRecords.ControllerId & ""

            cmd2 = New OleDbCommand(sqlstring)
            MyExecuteNonQuery(cmd2)

            ' Logs with UserId 0 skip employee creation and device logging entirely.
            If objControllerLogRecords.UserId <> 0 Then
                AddEmployeeIfNotExist(objControllerLogRecords.UserId)

                Dim cmdSel As OleDbCommand
                Dim reader As OleDbDataReader
                Dim objDevice As Data.Master.Device
                cmdSel = New OleDbCommand("SELECT Controllers.ControllerId,Controllers.SerialPortNumber,ControllerDoors.IsAttendance, ControllerDoors.DoorName, ControllerDoors.DoorNumber, Controllers.ControllerName, Controllers.IsTCTIP, Controllers.IPAddress, Controllers.BaudRate " & _
                       "FROM ControllerDoors INNER JOIN " & _
                       "Controllers ON ControllerDoors.ControllerId = Controllers.ControllerId where DoorNumber = " & objControllerLogRecords.DoorNo & " and Controllers.ControllerId=" & objControllerLogRecords.ControllerId)

                reader = MyExecuteReader(cmdSel)
                ' If no door on this controller has the given DoorNumber, no device or device log
                ' is written.
                If reader.Read Then
                    objDevice = New Data.Master.Device

                    objDevice.DeviceFName = reader("DoorName")
                    objDevice.DeviceSName = reader("DoorName")
                    ' CheckDeviceExists stores any matching device's id on objDevice, so an
                    ' existing device's id flows into the device log below. A return value of 0 is
                    ' taken to mean no device exists, and one is created.
                    If CheckDeviceExists(objDevice) = 0 Then
                        ' Fixed values for an auto-created device: serial number 0, direction
                        ' "inout", comm key 0, download type 0 and time zone "330". Connection
                        ' type and device type come from the door's controller flags.
                        objDevice.SerialNumber = 0
                        If CBool(reader("IsTCTIP")) Then
                            objDevice.ConnectionType = "Tcp/IP"
                        Else
                            objDevice.ConnectionType = "USB"
                        End If
                        If CBool(reader("IsAttendance")) Then
                            objDevice.DeviceType = "Attendance"
                        Else
                            objDevice.DeviceType = "Access"
                        End If

                        objDevice.BaudRate = CStr(reader("BaudRate"))
                        objDevice.IpAddress = CStr(reader("IpAddress"))
                        objDevice.ComPort = CStr(reader("SerialPortNumber"))
                        objDevice.DownLoadType = 0
                        objDevice.DeviceDirection = "inout"
                        objDevice.CommKey = 0
                        objDevice.TimeZone = "330"
                        ' Placeholder order is full name, short name, IP address, baud rate, COM
                        ' port, matching the five parameters added below.
                        sqlstring = "Insert into Devices(DeviceFName,DeviceSName,SerialNumber,DeviceDirection,ConnectionType,IpAddress,BaudRate,ComPort,CommKey,TransactionStamp,OpStamp,LastPing,DeviceType,DownLoadType,TimeZone" & _
                              ") values(?,?,'" & _
                              objDevice.SerialNumber & "','" & _
                              objDevice.DeviceDirection & "','" & _
                              objDevice.ConnectionType & "',?,?,?,'" & _
                              objDevice.CommKey & "','0','0','1900-01-01','" & _
                              objDevice.DeviceType & "'," & CInt(objDevice.DownLoadType) & ",'" & _
                              objDevice.TimeZone & "')"
                        cmd = New OleDbCommand(sqlstring)
                        cmd.Parameters.AddWithValue("@DeviceFName", objDevice.DeviceFName)
                        cmd.Parameters.AddWithValue("@DeviceSName", objDevice.DeviceSName)
                        cmd.Parameters.AddWithValue("@IpAddress", ToParameterText(objDevice.IpAddress))
                        cmd.Parameters.AddWithValue("@BaudRate", ToParameterText(objDevice.BaudRate))
                        cmd.Parameters.AddWithValue("@ComPort", ToParameterText(objDevice.ComPort))
                        MyExecuteNonQuery(cmd)

                        cmd1 = New OleDbCommand
                        cmd1.CommandText = "Select max(DeviceId) From Devices"
                        myreader = MyExecuteReader(cmd1)
                        If myreader.Read Then objDevice.DeviceId = myreader(0)
                    End If
                    Dim objDeviceLogs As Data.Master.DeviceLogs
                    objDeviceLogs = New Data.Master.DeviceLogs
                    objDeviceLogs.DeviceId = objDevice.DeviceId
                    objDeviceLogs.DeviceEmpCode = objControllerLogRecords.UserId
                    ' The log time is passed as given. Direction comes from the controller log's
                    ' InOutState, and the download stamp is the current time to the minute.
                    objDeviceLogs.LogDateInString = objControllerLogRecords.LogDateTime
                    objDeviceLogs.DeviceDirection = objControllerLogRecords.InOutState
                    objDeviceLogs.WorkCode = 0
                    objDeviceLogs.DownloadDate = Now.ToString("yyyy-MM-dd HH:mm")

                    ' objError is ByRef, so replacing it here also replaces the caller's object.
                    ' From this point the caller sees only what AddDeviceLogs reports.
                    objError = New Data.Common.ErrorObj
                    DeviceManagement.AddDeviceLogs(objDeviceLogs, objError)
                End If
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub
    ''' <summary>
    ''' Builds SQL by concatenation. NoofRecords is placed straight after SELECT, so it must begin
    ''' with a space: " TOP 100" gives "SELECT TOP 100 * ...", and "" gives "SELECT * ...".
    ''' FilterExpression sits before the fixed status conditions, so it must be empty or end with "
    ''' and ", for example "ControllerId=3 and ". vw_ControllerLogs supplies the inner query,
    ''' aliased a.
    ''' </summary>
    Public Shared Sub GetControllerLogs(ByRef objdataView As DataView, ByVal NoofRecords As String, ByVal FilterExpression As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim ds As DataSet
            Dim cmd As OleDbCommand
            cmd = New OleDbCommand
            cmd.CommandText = "SELECT" & NoofRecords & " * FROM ( " & vw_ControllerLogs & " )  a  where " & FilterExpression & " ControllerLogsRecordStatus=1 and ControllersRecordStatus=1 order by ControllerName,LogDate  desc "
            ds = New DataSet
            MyFill(cmd, ds)
            objdataView = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Looks for another device with the same full name and short name, excluding objDevice's own
    ''' id. If one is found, its id is written into objDevice and returned; with several matches,
    ''' the first row read wins. Otherwise, or on error, the id already on objDevice is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function CheckDeviceExists(ByVal objDevice As Data.Master.Device) As Integer
        Try
            Dim myreader As OleDbDataReader
            Dim cmd As OleDbCommand
            setupDB()
            cmd = New OleDbCommand("Select DeviceId From Devices " & _
                                 " Where DeviceFName=  ? and DeviceSName=  ?" & _
                                 "  and DeviceId <> " & objDevice.DeviceId)
            cmd.Parameters.AddWithValue("@DeviceFName", If(objDevice.DeviceFName, ""))
            cmd.Parameters.AddWithValue("@DeviceSName", If(objDevice.DeviceSName, ""))
            myreader = MyExecuteReader(cmd)
            If myreader.Read() Then
                objDevice.DeviceId = myreader("DeviceId")
            End If
        Catch ex As Exception
            Return objDevice.DeviceId
        Finally
            UnloadDB()
        End Try
        Return objDevice.DeviceId
    End Function

    ''' <summary>
    ''' Creates an employee for a device user code when no employee has that EmployeeCodeInDevice.
    ''' Code, name and device code all take the trimmed code, and the remaining fields get fixed
    ''' defaults such as company, department and category 1. The lookup uses the code untrimmed,
    ''' while the new record stores it trimmed. This method calls neither setupDB nor UnloadDB.
    ''' Errors from AddEmployee go to a local ErrorObj that is never returned.
    ''' </summary>
    Public Shared Sub AddEmployeeIfNotExist(ByVal DeviceCode As String)
        Dim cmdSel As OleDbCommand
        Dim reader As OleDbDataReader
        Dim objEmployee As Data.Master.Employee
        Dim objError As Data.Common.ErrorObj
        cmdSel = New OleDbCommand("Select EmployeeId  From Employees where  EmployeeCodeInDevice = ?")
        cmdSel.Parameters.AddWithValue("@EmployeeCodeInDevice", If(DeviceCode, ""))
        reader = MyExecuteReader(cmdSel)
        If Not reader.Read Then
            objEmployee = New Data.Master.Employee
            objError = New Data.Common.ErrorObj

            objEmployee.EmployeeCode = Trim(DeviceCode)
            objEmployee.EmployeeName = Trim(DeviceCode)
            objEmployee.DeviceCode = Trim(DeviceCode)
            objEmployee.CompanyId = 1
            objEmployee.DepartmentId = 1
            objEmployee.CategoryId = 1
            objEmployee.EmployementType = "Permanent"
            objEmployee.Gender = "Male"
            objEmployee.Status = "Working"
            objEmployee.Designation = ""
            objEmployee.HolidayGroup = -1
            objEmployee.Grade = ""
            objEmployee.Team = ""
            objEmployee.ShiftGroupId = 0
            objEmployee.Location = ""
            EmployeeManagement.AddEmployee(objEmployee, objError)
        End If

    End Sub

    ''' <summary>
    ''' Turns Nothing into "" and anything else into its CStr text, so each parameter built with it
    ''' receives a string rather than Nothing.
    ''' </summary>
    Private Shared Function ToParameterText(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        Return CStr(value)
    End Function
End Class
End Namespace
