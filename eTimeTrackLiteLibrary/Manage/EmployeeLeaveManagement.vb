' Reads and maintains each employee's yearly leave allowances in the EmployeeLeaves table, and
' fetches approved leave entries and leave types filtered by gender. Each shared method opens the
' shared connection with DatabaseConnection.setupDB and builds its SQL by string concatenation. It
' runs that SQL through the inherited MyFill, MyExecuteReader or MyExecuteNonQuery helpers, and
' its Finally block calls UnloadDB(False) whether or not the work failed. Exceptions are not
' rethrown; their text goes into the ByRef error object, so callers must check it. The allowance
' writers perform an upsert keyed by employee, leave type and year: they look up the existing row,
' then either update it or insert one.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
Public Class EmployeeLeaveManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Returns every EmployeeLeaves row for the employee whose LeaveYear equals Year. CInt throws
    ''' on a non-numeric Year, which lands in the Catch and leaves objdataview unassigned.
    ''' </summary>
    Public Shared Sub GetEmployeeLeaveSummary(ByVal EmployeeId As Integer, ByVal Year As String, ByRef objdataview As DataView, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim objcmd As New OleDbCommand
            objcmd.CommandText = "select * from EmployeeLeaves where EmployeeId=" & EmployeeId & " and LeaveYear=" & CInt(Year) & ""
            Dim myds As New DataSet
            MyFill(objcmd, myds)
            objdataview = myds.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' A row matching employee, leave type and year gets its AllowedLeaves overwritten; if none
    ''' matches, a new row is inserted with these four values.
    ''' </summary>
    Public Shared Sub UpdateActualLeavesByEmployeeIdAndYear(ByVal EmployeeId As Integer, ByVal LeaveTypeId As Integer, ByVal Year As String, ByVal AllowedLeaves As Double, ByRef objErrorObj As Data.Common.ErrorObj)
        Try
            If Not CommonFunctions.ValidateNumeric(Trim(AllowedLeaves)) = True Then objErrorObj.Message = "Please enter Allowed Leaves as a Numeric value."
            DatabaseConnection.setupDB()
            Dim objcmd As New OleDbCommand("Select EmployeeLeavesId from EmployeeLeaves where EmployeeId= " & EmployeeId & " and LeaveYear=" & CInt(Year) & " and LeaveTypeId=" & LeaveTypeId & "")
            Dim objdr As OleDbDataReader
            objdr = MyExecuteReader(objcmd)
            If objdr.Read() Then
                ' The id is read from the reader before Close, because a closed reader cannot be
                ' read. The reader is closed before the update runs on the same connection.
                Dim objcmd1 As New OleDbCommand("Update EmployeeLeaves set AllowedLeaves=" & AllowedLeaves & " where EmployeeLeavesId=" & objdr("EmployeeLeavesId"))
                objdr.Close()
                MyExecuteNonQuery(objcmd1)
            Else
                ' The reader must be closed on this branch too, before the insert executes.
                objdr.Close()
                Dim objcmd2 As New OleDbCommand("Insert into EmployeeLeaves(EmployeeId,LeaveTypeId,LeaveYear,AllowedLeaves) values(" & EmployeeId & "," & LeaveTypeId & "," & CInt(Year) & "," & AllowedLeaves & ")")
                MyExecuteNonQuery(objcmd2)
            End If
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' This is the batch form: arrEmployeeId and arrLeaveTypeId are paired by index and every pair
    ''' receives the same AllowedLeaves. If arrLeaveTypeId is shorter, indexing throws partway
    ''' through, and pairs already processed stay written. An empty arrEmployeeId runs no
    ''' statements.
    ''' </summary>
    Public Shared Sub UpdateActualLeavesByEmployeeIdAndYear(ByVal arrEmployeeId As ArrayList, ByVal arrLeaveTypeId As ArrayList, ByVal Year As String, ByVal AllowedLeaves As Double, ByRef objErrorObj As Data.Common.ErrorObj)
        Try

            If Not CommonFunctions.ValidateNumeric(Trim(AllowedLeaves)) = True Then objErrorObj.Message = "Please enter Allowed Leaves  a Numeric value."
            DatabaseConnection.setupDB()
            Dim objdr As OleDbDataReader
            Dim index As Integer = 0
            Do While arrEmployeeId.Count > index
                Dim objcmd As New OleDbCommand("Select EmployeeLeavesId from EmployeeLeaves where EmployeeId= " & arrEmployeeId(index) & " and LeaveYear=" & CInt(Year) & " and LeaveTypeId=" & arrLeaveTypeId(index) & "")
                objdr = MyExecuteReader(objcmd)
                If objdr.Read() Then
                    Dim objcmd1 As New OleDbCommand("Update EmployeeLeaves set AllowedLeaves=" & AllowedLeaves & " where EmployeeLeavesId=" & objdr("EmployeeLeavesId"))
                    objdr.Close()
                    MyExecuteNonQuery(objcmd1)
                Else
                    objdr.Close()
                    Dim objcmd2 As New OleDbCommand("Insert into EmployeeLeaves(EmployeeId,LeaveTypeId,LeaveYear,AllowedLeaves) values(" & arrEmployeeId(index) & "," & arrLeaveTypeId(index) & "," & CInt(Year) & "," & AllowedLeaves & ")")
                    MyExecuteNonQuery(objcmd2)
                End If
                index = index + 1
            Loop
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the employee's approved leave entries that touch the attendance year beginning in
    ''' Year, with their dates clipped to that year.
    ''' </summary>
    Public Shared Sub GetLeaveSummary(ByVal EmployeeId As Integer, ByVal Year As String, ByRef objdataview As DataView, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim objcmd2 As New OleDbCommand("Select AttendanceYearStartMonth,AttendanceYearStartDate From MasterSettings")
            Dim objdr As OleDbDataReader = MyExecuteReader(objcmd2)
            Dim index, index1 As Integer
            index = 0 : index1 = 0
            Dim DateStartStr As String = ""
            Dim DateEndStr As String = ""
            Dim objleaveEntry As New Master.LeaveEntry
            If objdr.Read Then
                ' The start date comes from Year plus the day and month stored in the first
                ' MasterSettings row. The end is one year later minus one day, so a start of
                ' 2023-04-01 gives an end of 2024-03-31.
                Dim dtVal As DateTime = CDate(Year & " " & objdr("AttendanceYearStartMonth") & " " & objdr("AttendanceYearStartDate"))
                DateStartStr = dtVal.ToString("yyyy-MM-dd")
                dtVal = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, CDate(DateStartStr)))
                DateEndStr = dtVal.ToString("yyyy-MM-dd")
            End If
            objdr.Close()
            ' An entry matches when its FromDate or its ToDate falls inside the year, written as
            ' #date# literals. A leave running from before the start to after the end has neither
            ' date inside, so it is not matched.
            Dim vwwhere As String = "EmployeeId =" & EmployeeId & " and (FromDate Between #" & DateStartStr & "# And #" & DateEndStr & "# or ToDate  between #" & DateStartStr & "# And #" & DateEndStr & "#)"
            Dim cmdFetchLeavesEmployeeWise As New OleDbCommand
            With cmdFetchLeavesEmployeeWise
                ' IsApproved=-1 tests for a true Boolean, which Access-style storage holds as -1.
                .CommandText = "select * from  ( " & DatabaseConnection.vw_LeaveEntries & " )  a  where " & vwwhere & " and IsApproved=" & -1
            End With
            Dim objdataset As New DataSet
            MyFill(cmdFetchLeavesEmployeeWise, objdataset)
            objdataview = objdataset.Tables(0).DefaultView
            ' Each row's dates are clamped to the year's bounds by comparing them with the
            ' yyyy-MM-dd strings. For example, an entry from 2023-03-20 to 2023-04-05 becomes
            ' 2023-04-01 to 2023-04-05. Only the returned DataView rows change, not the database.
            Do While objdataview.Count <> index
                If objdataview(index).Item("FromDate") < DateStartStr Then
                    objdataview(index).Item("FromDate") = DateStartStr
                End If
                If objdataview(index).Item("ToDate") > DateEndStr Then
                    objdataview(index).Item("ToDate") = DateEndStr
                End If
                index = index + 1
            Loop

        Catch ex As Exception
            ' Unlike the other methods, this stores ex.ToString, which includes the stack trace,
            ' not just the message.
            objError.Message = ex.ToString
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns active leave types (Recordstatus=1) whose Gender is 'All' or matches the argument,
    ''' ordered by short name. Single quotes in Gender are doubled so the value stays inside the SQL
    ''' literal.
    ''' </summary>
    Public Shared Sub GetLeaveTypeDetailsByGender(ByRef objdataView As DataView, ByVal Gender As String, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim cmdFetchLeaveTypeData As New OleDbCommand
            With cmdFetchLeaveTypeData
                .CommandText = "select * from LeaveTypes where Recordstatus=1 and (Gender = 'All' or Gender = '" & Replace(Gender, "'", "''") & "') order by LeaveTypeSName"
            End With
            Dim dsLeaveTypes As New DataSet
            Call MyFill(cmdFetchLeaveTypeData, dsLeaveTypes)
            objdataView = dsLeaveTypes.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the allowance for the employee, leave type and year, or -1 when no row exists or an
    ''' error occurs. retVal is a Double but the function returns Integer, so a fractional allowance
    ''' is rounded to the nearest even integer: 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Shared Function GetEmployeeLeaveLimitByLeaveTypeID(ByVal EmployeeId As Integer, ByVal LeaveTypeId As Integer, ByVal Year As String, ByRef objError As ErrorObj) As Integer
        Dim retVal As Double = -1
        Try
            DatabaseConnection.setupDB()
            Dim objdr As OleDbDataReader
            Dim cmdFetchLeaveLimit As New OleDbCommand
            With cmdFetchLeaveLimit
                .CommandText = "select AllowedLeaves from EmployeeLeaves where EmployeeId=" & EmployeeId & " and LeaveYear=" & CInt(Year) & " and LeaveTypeId=" & LeaveTypeId & ""
            End With
            objdr = MyExecuteReader(cmdFetchLeaveLimit)
            If objdr.Read Then
                retVal = objdr("AllowedLeaves")
            End If
            objdr.Close()

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
        Return retVal
    End Function
End Class
End Namespace
