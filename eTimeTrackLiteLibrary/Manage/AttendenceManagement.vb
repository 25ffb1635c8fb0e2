Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities
Namespace Manage
    Public Class AttendenceManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Fills objdataview with attendance rows from the vw_AttendanceLogs query whose
        ''' AttendanceDate falls between StartDate and EndDate inclusive, restricted to the company
        ''' ids in ObjCompanyIdList, which is pasted inside IN(...) and so must be a comma separated
        ''' id list. FilterExpression must already be a complete condition, because the date range
        ''' is appended to it with a leading "and".
        ''' </summary>
        Public Shared Sub GetEmployeeAttendenceDetails(ByVal StartDate As Date, ByVal EndDate As Date, ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExpression As String, ByVal AccessI As Boolean, ByRef objError As ErrorObj)
            Try
                setupDB()
                ' The dates are written as #yyyy-MM-dd# literals so the range is built the same
                ' way whatever the machine's date format.
                FilterExpression = FilterExpression + " and ( AttendanceDate >=#" + StartDate.ToString("yyyy-MM-dd") + "#  And  AttendanceDate <=#" + EndDate.ToString("yyyy-MM-dd") + "# )"
                Dim objOleDbCommand As New OleDbCommand
                ' In this branch CInt(AccessI) is 0, so the extra condition reads
                ' CompanyIsVisible<>0; when AccessI is True that condition is left out and rows
                ' are returned regardless of CompanyIsVisible.
                If AccessI = False Then
                    objOleDbCommand.CommandText = "select * from ( " + vw_AttendanceLogs + " )  a where RecordStatus =1 and a.CompanyId In(" + ObjCompanyIdList + ") And CompanyIsVisible<>" & CInt(AccessI) & " and " + FilterExpression + " order By AttendanceDate Desc,StringCode,NumericCode"
                Else
                    objOleDbCommand.CommandText = "select * from ( " + vw_AttendanceLogs + " )  a " & _
                                                  " where RecordStatus =1 and a.CompanyId In(" + ObjCompanyIdList + ") And " + FilterExpression + " order By AttendanceDate Desc,StringCode,NumericCode"
                End If

                Dim objDataSet As New DataSet
                MyFill(objOleDbCommand, objDataSet)
                ' Only the first table of the filled set is used; on error objdataview is left as
                ' passed in and the message carries the full exception text from ex.ToString,
                ' while the other methods keep only ex.Message.
                objdataview = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.ToString
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the same trimmed minute value into OverTime for every log id in the list; with
        ''' IsPreserved the value is also copied to OverTimeE, otherwise OverTimeE is set to -1, the
        ''' same value DeletePreservedOverTime writes.
        ''' </summary>
        Public Shared Sub UpdateOverTime(ByVal arrAttendanceLogsId As ArrayList, ByVal OverTimeMin As String, ByVal IsPreserved As Boolean, ByRef objErrorObj As ErrorObj)
            Try
                If Not CommonFunctions.ValidateNumeric(Trim(OverTimeMin)) Then
                    objErrorObj.Message = "Please enter OverTime Minutes as a Numeric value only."
                End If
                ' A message already present in objErrorObj on entry also stops the update, and
                ' Exit Sub inside Try still runs the Finally block, so UnloadDB is called even
                ' though setupDB was never reached.
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                Dim icount As Int32 = 0
                Dim objOleDbCommand As New OleDbCommand
                ' One UPDATE is executed per id; if one fails the loop ends in the Catch and the
                ' ids before it stay updated.
                While arrAttendanceLogsId.Count > icount
                    If IsPreserved Then
                        objOleDbCommand = New OleDbCommand("Update AttendanceLogs set OverTime='" & Trim(OverTimeMin) & "',OverTimeE='" & Trim(OverTimeMin) & "'where AttendanceLogId=" & arrAttendanceLogsId(icount))
                    Else
                        objOleDbCommand = New OleDbCommand("Update AttendanceLogs set OverTime='" & Trim(OverTimeMin) & "',OverTimeE=-1 where AttendanceLogId=" & arrAttendanceLogsId(icount))
                    End If
                    MyExecuteNonQuery(objOleDbCommand)
                    icount = icount + 1
                End While
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Sets OverTimeE to -1 for each listed log and leaves OverTime as it is, so only the
        ''' preserved copy is cleared.
        ''' </summary>
        Public Shared Sub DeletePreservedOverTime(ByVal arrAttendanceLogsId As ArrayList, ByRef objErrorObj As ErrorObj)
            Try
                setupDB()
                Dim icount As Int32 = 0
                Dim objOleDbCommand As New OleDbCommand
                While arrAttendanceLogsId.Count > icount
                    objOleDbCommand = New OleDbCommand("Update AttendanceLogs set OverTimeE=-1 where AttendanceLogId=" & arrAttendanceLogsId(icount))
                    MyExecuteNonQuery(objOleDbCommand)
                    icount = icount + 1
                End While
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the same trimmed remark to every listed log; single quotes are doubled so that a
        ''' remark such as it's is stored as it''s inside the SQL literal.
        ''' </summary>
        Public Shared Sub UpdateAttRemarks(ByVal arrAttendanceLogsId As ArrayList, ByVal Remarks As String, ByRef objErrorObj As ErrorObj)
            Try
                setupDB()
                Dim icount As Int32 = 0
                Dim objOleDbCommand As New OleDbCommand
                While arrAttendanceLogsId.Count > icount
                    objOleDbCommand = New OleDbCommand("Update AttendanceLogs set Remarks='" & Replace(Trim(Remarks), "'", "''") & "' where AttendanceLogId=" & arrAttendanceLogsId(icount))
                    MyExecuteNonQuery(objOleDbCommand)
                    icount = icount + 1
                End While
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the AttendanceLogId of the first row read for the employee on that date, or 0
        ''' when no row matches or an exception occurs, in which case objErrorObj.Message is set.
        ''' </summary>
        Public Shared Function GetAttLogIdByEmployeeIdAndAttDate(ByVal EmployeeId As Integer, ByVal AttendanceDate As Date, ByRef objErrorObj As ErrorObj) As Integer
            Try
                setupDB()
                Dim objOleDbCommand As New OleDbCommand("Select AttendanceLogId from AttendanceLogs Where EmployeeId=" & EmployeeId & " and AttendanceDate= #" & AttendanceDate.ToString("yyyy-MM-dd") & "#")
                Dim objOleDbDataReader As OleDbDataReader = MyExecuteReader(objOleDbCommand)
                If objOleDbDataReader.Read Then
                    Return CType(objOleDbDataReader("AttendanceLogId"), Integer)
                Else
                    Return 0
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
                Return 0
            Finally
                UnloadDB(False)
            End Try
        End Function

        ''' <summary>
        ''' Loads the in and out punch data of every attendance log in the range, joined to
        ''' Employees for the EmployeeCode, for payroll export.
        ''' </summary>
        Public Shared Sub LoadPayrollExportData(ByVal FromDate As String, ByVal ToDate As String, ByRef SourceDataSet As DataSet, ByRef varErrorObj As ErrorObj)
            Try
                setupDB()
                Dim objOleDbCommand As New OleDbCommand
                ' OleDb binds the ? markers by position, so FromDate must be added before ToDate;
                ' the parameter names themselves are not used for matching.
                objOleDbCommand.CommandText = "SELECT  AttendanceDate,InDeviceId,OutDeviceId, MissedOutPunch,InTime, OutTime,EmployeeCode FROM   AttendanceLogs INNER JOIN Employees ON AttendanceLogs.EmployeeId = Employees.EmployeeId where AttendanceDate>=? and AttendanceDate<=? order By AttendanceDate Desc,StringCode,NumericCode"
                objOleDbCommand.Parameters.AddWithValue("@FromDate", FromDate)
                objOleDbCommand.Parameters.AddWithValue("@ToDate", ToDate)
                ' The caller's DataSet is replaced before the fill, so after a failure it holds a
                ' new, empty or partly filled set rather than the earlier data; this method has no
                ' Finally that calls UnloadDB.
                SourceDataSet = New DataSet
                MyFill(objOleDbCommand, SourceDataSet)
            Catch ex As Exception
                varErrorObj.Message = ex.Message
            End Try
        End Sub
    End Class
End Namespace
