Imports eTimeTrackLiteLibrary.Data
Namespace Manage
''' <summary>
''' Methods here manage rows of torrania_DeviceLogs that are entered by hand. Each public method
''' opens the connection with Setupdb, closes it with UnloadDB in Finally, and reports failures by
''' putting a new ErrorObj into the caller's ByRef objError.
''' </summary>
Public Class ManualEntryManagement
    Inherits DatabaseConnection
    Dim objError As New Data.Common.ErrorObj
    ''' <summary>
    ''' One log row is inserted per user id in EmployeeList, all sharing the entry's device,
    ''' timestamp, direction and work code. Any user who already has a log at exactly that timestamp
    ''' is skipped.
    ''' </summary>
    Public Shared Sub AddManualEntry(ByVal objManualEntry As Data.Master.ManualEntry, ByRef objError As Data.Common.ErrorObj)
        Try
            Dim rs As OleDb.OleDbDataReader
            Dim mysqlcmd As OleDb.OleDbCommand
            Dim rs1 As OleDb.OleDbDataReader
            Dim mysqlcmd1 As OleDb.OleDbCommand
            Dim mysqlcmd2 As OleDb.OleDbCommand

            Setupdb()

            Dim empcount As Integer = 0
            While objManualEntry.EmployeeList.Count <> empcount
                'Check if a log for the given employee and date has been already added.
                mysqlcmd1 = New OleDb.OleDbCommand("Select 1 from torrania_DeviceLogs where UserId=? and LogDate=#" & objManualEntry.ManualEntryDate.ToString("yyyy-MM-dd HH:mm:ss") & "#")
                ' The list item is passed as a string to match UserId. The timestamp sits inside
                ' an Access #...# date literal, so the duplicate check matches to the second.
                mysqlcmd1.Parameters.AddWithValue("?", CStr(objManualEntry.EmployeeList(empcount)))
                rs1 = MyExecuteReader(mysqlcmd1)
                If rs1.HasRows = False Then
                    ' DeviceId is inlined as a bare number and LogDate as a quoted string.
                    ' DownloadDate records the current time to the minute, and a Nothing Direction
                    ' or WorkCode is stored as "".
                    mysqlcmd2 = New OleDb.OleDbCommand("Insert into torrania_DeviceLogs(DeviceId,LogDate,UserId,Direction,DownloadDate,WorkCode) values(" & objManualEntry.DeviceId & ",'" & objManualEntry.ManualEntryDate.ToString("yyyy-MM-dd HH:mm:ss") & "',?,?,'" & Now.ToString("yyyy-MM-dd HH:mm") & "',?)")
                    mysqlcmd2.Parameters.AddWithValue("?", CStr(objManualEntry.EmployeeList(empcount)))
                    mysqlcmd2.Parameters.AddWithValue("?", If(objManualEntry.Direction, ""))
                    mysqlcmd2.Parameters.AddWithValue("?", If(objManualEntry.WorkCode, ""))
                    MyExecuteNonQuery(mysqlcmd2)
                End If
                empcount += 1
            End While

            ' This takes the largest DeviceLogId in the whole table rather than an id tied to a
            ' particular insert. If every employee was skipped, ManualEntryId still gets the value
            ' of an existing older row.
            mysqlcmd = New OleDb.OleDbCommand("Select max(DeviceLogId) From torrania_DeviceLogs")
            rs = MyExecuteReader(mysqlcmd)
            If rs.Read Then
                objManualEntry.ManualEntryId = rs(0)
            End If

        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' A clash with another row for the same UserId and timestamp is reported as "Duplicate entry".
    ''' The validation's Finally has already called UnloadDB, which is why Setupdb follows it.
    ''' UserId itself is not changed by the update.
    ''' </summary>
    Public Shared Sub UpdateManualEntryById(ByVal objManualEntry As Data.Master.ManualEntry, ByRef objError As Data.Common.ErrorObj)

        Try
            If ValidateManualEntry(objManualEntry) = False Then
                objError = New Data.Common.ErrorObj
                objError.Message = "Duplicate entry"
                Exit Sub
            End If
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand("update  torrania_DeviceLogs set DeviceId='" & objManualEntry.DeviceId & "',LogDate='" & objManualEntry.ManualEntryDate.ToString("yyyy-MM-dd HH:mm:ss") & "',Direction=?,WorkCode=? where DeviceLogId= " & objManualEntry.ManualEntryId)
            mysqlcmd.Parameters.AddWithValue("?", If(objManualEntry.Direction, ""))
            mysqlcmd.Parameters.AddWithValue("?", If(objManualEntry.WorkCode, ""))
            MyExecuteNonQuery(mysqlcmd)
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' An id that matches no row deletes nothing and raises no error.
    ''' </summary>
    Public Shared Sub DeleteManualEntryById(ByVal ManualEntryId As Integer, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand("Delete From torrania_DeviceLogs where DeviceLogId= " & ManualEntryId & "")
            MyExecuteNonQuery(mysqlcmd)
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' One RecordList with the device's id and short name is appended per device, sorted by short
    ''' name. The list is appended to, not cleared, so the caller must supply an existing ArrayList.
    ''' </summary>
    Public Shared Sub GetDeviceList(ByRef objEmployeeList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand
            mysqlcmd.CommandText = "select * from torrania_Devices order By DeviceSName"
            Dim dataelementreader As OleDb.OleDbDataReader
            dataelementreader = MyExecuteReader(mysqlcmd)
            While dataelementreader.Read
                Dim obj As New Data.Common.RecordList
                obj.Id = dataelementreader("DeviceId")
                obj.Name = dataelementreader("DeviceSName")
                objEmployeeList.Add(obj)
            End While
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' This works like GetDeviceList but returns only the devices whose DeviceId is 1 or 2.
    ''' </summary>
    Public Shared Sub GetManualEntriersDeviceList(ByRef objEmployeeList As ArrayList, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand
            mysqlcmd.CommandText = "select * from torrania_Devices where DeviceId in (1,2) order By DeviceSName"
            Dim dataelementreader As OleDb.OleDbDataReader
            dataelementreader = MyExecuteReader(mysqlcmd)
            While dataelementreader.Read
                Dim obj As New Data.Common.RecordList
                obj.Id = dataelementreader("DeviceId")
                obj.Name = dataelementreader("DeviceSName")
                objEmployeeList.Add(obj)
            End While
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub GetDeviceLogEntryDetailsByFromAndTodate(ByRef objdataview As DataView, ByVal FromDate As String, ByVal ToDate As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand
            Dim dataset As DataSet
            mysqlcmd.CommandText = "select * from  torrania_devicelogs where Logdate>=? and Logdate<=? order by Logdate"
            ' Both bounds are parsed with the invariant culture. The time part of FromDate is
            ' dropped, so the range starts at midnight.
            mysqlcmd.Parameters.Add("?", OleDb.OleDbType.Date).Value = Date.Parse(FromDate, System.Globalization.CultureInfo.InvariantCulture).Date
            ' ToDate is moved to 23:59:59 of its day, so logs from anywhere in that last day are
            ' included. A log at 23:59:30 is in the range, and a log at midnight of the next day
            ' is not.
            mysqlcmd.Parameters.Add("?", OleDb.OleDbType.Date).Value = Date.Parse(ToDate, System.Globalization.CultureInfo.InvariantCulture).Date.Add(New TimeSpan(23, 59, 59))
            dataset = New DataSet
            MyFill(mysqlcmd, dataset)
            ' Only the first table's default view is returned. On any failure, including a date
            ' string that will not parse, objdataview keeps its previous value.
            objdataview = dataset.Tables(0).DefaultView
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    Public Shared Sub GetManualEntryDetailsById(ByRef objManualEntry As Data.Master.ManualEntry, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand
            ' The row comes from the vw_DeviceLogList query wrapped as a subselect, which supplies
            ' employee fields alongside the log columns. An id with no row leaves objManualEntry
            ' unchanged.
            mysqlcmd.CommandText = "select * from  ( " & vw_DeviceLogList & " )  a  where DeviceLogId= " & objManualEntry.ManualEntryId & ""
            Dim dataelementreader As OleDb.OleDbDataReader
            dataelementreader = MyExecuteReader(mysqlcmd)
            If dataelementreader.Read = True Then
                objManualEntry.EmployeeName = dataelementreader("EmployeeName")
                objManualEntry.EmployeeId = dataelementreader("EmployeeId")
                objManualEntry.ManualEntryDate = CDate(dataelementreader("LogDate"))
                objManualEntry.DeviceId = dataelementreader("DeviceId")
                ' A null Direction or WorkCode in the row fails the assignment, and the error
                ' comes back through objError.
                objManualEntry.Direction = dataelementreader("Direction")
                objManualEntry.UserId = dataelementreader("UserId")
                objManualEntry.WorkCode = dataelementreader("WorkCode")
            End If
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    Public Shared Sub GetEmployeeLogDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal CompanyIdList As String, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand
            Dim dataset As DataSet
            ' CompanyIdList is placed directly inside IN (...) and must be a comma-separated list
            ' of ids. FilterExperession is inserted as a raw SQL condition and must be non-empty
            ' valid SQL, or the statement fails. Results are ordered newest first.
            mysqlcmd.CommandText = "select * from  ( " & vw_DeviceLogList & " )  a  where CompanyId in (" & CompanyIdList & " ) and " & FilterExperession & " order by Logdate desc"
            dataset = New DataSet
            MyFill(mysqlcmd, dataset)
            objdataview = dataset.Tables(0).DefaultView
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns False when a different row (DeviceLogId not equal to this entry's id) has the same
    ''' UserId and the exact same timestamp. Errors are rethrown to the caller's Catch. The Finally
    ''' always calls UnloadDB, so callers must run Setupdb after it.
    ''' </summary>
    Private Shared Function ValidateManualEntry(ByVal objManualEntry As Data.Master.ManualEntry) As Boolean
        Dim IsValid As Boolean = True
        Try
            Dim rs As OleDb.OleDbDataReader
            Dim mysqlcmd As OleDb.OleDbCommand

            mysqlcmd = New OleDb.OleDbCommand("Select 1 from torrania_DeviceLogs  where  DeviceLogId <>" & objManualEntry.ManualEntryId & " and UserId=? and LogDate=#" & objManualEntry.ManualEntryDate.ToString("yyyy-MM-dd HH:mm:ss") & "#")
            mysqlcmd.Parameters.AddWithValue("?", If(objManualEntry.UserId, ""))
            rs = MyExecuteReader(mysqlcmd)
            If rs.HasRows = True Then
                IsValid = False
            End If
            rs.Close()
            Return IsValid
        Catch ex As Exception
            Throw
        Finally
            UnloadDB()
        End Try
    End Function
    ''' <summary>
    ''' A duplicate makes this return silently with objError untouched. Otherwise a single row is
    ''' inserted for UserId, using the same column layout as AddManualEntry.
    ''' </summary>
    Public Shared Sub RestoreDeviceLogs(ByVal objManualEntry As Data.Master.ManualEntry, ByRef objError As Data.Common.ErrorObj)
        Try
            If ValidateManualEntry(objManualEntry) = False Then
                Exit Sub
            End If
            Setupdb()
            Dim mysqlcmd As OleDb.OleDbCommand
            mysqlcmd = New OleDb.OleDbCommand("Insert into torrania_DeviceLogs(DeviceId,LogDate,UserId,Direction,DownloadDate,WorkCode) values(" & objManualEntry.DeviceId & ",'" & objManualEntry.ManualEntryDate.ToString("yyyy-MM-dd HH:mm:ss") & "',?,?,'" & Now.ToString("yyyy-MM-dd HH:mm") & "',?)")
            mysqlcmd.Parameters.AddWithValue("?", If(objManualEntry.UserId, ""))
            mysqlcmd.Parameters.AddWithValue("?", If(objManualEntry.Direction, ""))
            mysqlcmd.Parameters.AddWithValue("?", If(objManualEntry.WorkCode, ""))
            MyExecuteNonQuery(mysqlcmd)
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' This works like GetEmployeeLogDetailsWithFilterExperession, but orders by oldest first, then
    ''' by StringCode and NumericCode within the same timestamp.
    ''' </summary>
    Public Shared Sub GetEmployeeLogsForCustomExport(ByRef objdataview As DataView, ByVal CompanyIdList As String, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj)
        Try
            Setupdb()
            Dim mysqlcmd As New OleDb.OleDbCommand
            Dim dataset As DataSet
            mysqlcmd.CommandText = "select * from  ( " & vw_DeviceLogList & " )  a  where CompanyId in (" & CompanyIdList & " ) and " & FilterExperession & " order by Logdate asc,StringCode,NumericCode"
            dataset = New DataSet
            MyFill(mysqlcmd, dataset)
            objdataview = dataset.Tables(0).DefaultView
        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
End Class
End Namespace
