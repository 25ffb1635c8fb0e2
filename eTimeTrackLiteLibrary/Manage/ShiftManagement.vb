' Creates, updates, soft-deletes and reads shift rows in the Shifts table over OleDb, using the
' connection helpers inherited from DatabaseConnection. AddShift and UpdateShift share one
' pipeline: ValidateShift checks names, time text, numeric fields and name uniqueness; CheckShift
' turns clock times into calendar DateTimes on objShift and checks break placement; durations in
' minutes are then derived from those DateTimes and written with the row. No method here throws to
' its caller: each reports problems through ErrorObj.Message or a returned string, and an empty
' message means success. Each database call opens with setupDB and closes with UnloadDB(False) in
' a Finally block.
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb

Namespace Manage
    ''' <summary>
    ''' All members are Shared; inheriting DatabaseConnection lets them call setupDB,
    ''' MyExecuteReader, MyExecuteNonQuery, MyFill and UnloadDB without qualification.
    ''' </summary>
    Public Class ShiftManagement : Inherits DatabaseConnection

#Region "Add Shift"

        ''' <summary>
        ''' This Method is used to add Shift
        ''' </summary>
        ''' <param name="objShift"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub AddShift(ByRef objShift As Shift, ByRef objError As ErrorObj)
            Dim objDataReader As OleDbDataReader
            Dim objCommand As OleDbCommand

            ' Validation must run before CheckShift, because CheckShift calls CDate on the time
            ' strings without any Try. It depends on ValidateShift having already proved that they
            ' parse, and this call sits outside the Try below.
            objError.Message = ValidateShift(objShift)
            If (Not objError.Message = "") Then
                Exit Sub
            End If

            ' CheckShift fills ShiftBeginDateTime, ShiftEndDateTime and the break DateTimes that
            ' the duration lines below read, so it must come first.
            objError.Message = CheckShift(objShift)
            If (Not objError.Message = "") Then
                Exit Sub
            End If

            ' Worked example: 09:00–17:30 gives 510 minutes. For an overnight 22:00–06:00 shift,
            ' CheckShift puts the end on the next day, giving 480 rather than a negative span.
            objShift.ShiftDuration = CInt(Math.Abs(DateDiff(DateInterval.Minute, objShift.ShiftBeginDateTime, objShift.ShiftEndDateTime)))

            ' A break's duration is computed only when its flag is set. Otherwise the value
            ' already on objShift is written to the row unchanged.
            If objShift.Break1 = True Then
                objShift.Break1Duration = CInt(Math.Abs(DateDiff(DateInterval.Minute, objShift.Break1BeginDateTime, objShift.Break1EndDateTime)))
            End If

            If objShift.Break2 = True Then
                objShift.Break2Duration = CInt(Math.Abs(DateDiff(DateInterval.Minute, objShift.Break2BeginDateTime, objShift.Break2EndDateTime)))
            End If


            Try
                setupDB()
                ' Flags and integer durations are concatenated into the SQL as literals, where
                ' CInt(True) yields -1 in VB. Text values go through 13 positional ? placeholders.
                ' OleDb binds them by position, not by name, so the AddWithValue calls below must
                ' keep exactly this column order, including Break1Begin, Break2Begin, Break1End,
                ' Break2End.
                Dim str As String = "Insert into Shifts(ShiftFName,ShiftSName,BeginTime,EndTime,Break1,Break2,Break1BeginTime,Break2BeginTime,Break1EndTime,Break2EndTime,ShiftType,ShiftDuration,Break1duration,Break2Duration,PunchBeginDuration,PunchEndDuration,IsGraceTimeApplicable,GraceTime,IsPartialDayApplicable,PartialDay,PartialDayBeginTime,PartialDayEndTime) values(?,?,?,?," & CInt(objShift.Break1) & "," & CInt(objShift.Break2) & ",?,?,?,?,?," & objShift.ShiftDuration & "," & objShift.Break1Duration & "," & objShift.Break2Duration & "," & objShift.PunchBeginDuration & "," & objShift.punchEndDuration & "," & CInt(objShift.IsGraceTimeApplicable) & ",?," & CInt(objShift.IsPartialDayApplicable) & ",?,?,? )"

                objCommand = New OleDbCommand(str)
                objCommand.Parameters.AddWithValue("?", Trim(objShift.ShiftFullName))
                objCommand.Parameters.AddWithValue("?", Trim(objShift.ShiftShortName))
                ' Appending "" turns a Nothing property into an empty string, so the parameter is
                ' always a String.
                objCommand.Parameters.AddWithValue("?", objShift.ShiftBeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.ShiftEndTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break1BeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break2BeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break1EndTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break2EndTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.ShiftType & "")
                objCommand.Parameters.AddWithValue("?", objShift.GraceTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.PartialDay & "")
                objCommand.Parameters.AddWithValue("?", objShift.PartialDayBeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.PartialDayEndTime & "")
                MyExecuteNonQuery(objCommand)
                ' The new row's id is taken as max(ShiftId). This depends on the inserted row
                ' having the largest id, and the query must run on the same open connection before
                ' UnloadDB.
                Dim str2 As String = "Select max(ShiftId) From Shifts"

                objCommand = New OleDbCommand(str2)
                objDataReader = MyExecuteReader(objCommand)
                ' If no row comes back, objShift.ShiftId keeps the value the caller passed in.
                If objDataReader.Read Then
                    objShift.ShiftId = CInt(objDataReader(0))
                End If

            Catch ex As Exception
                ' Database exceptions become the error message. The caller checks objError.Message
                ' rather than catching.
                objError.Message = ex.Message

            Finally
                ' Runs whether the Try finishes, throws or returns early, so the connection opened
                ' by setupDB is always released.
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Update Shift"


        ''' <summary>
        ''' This Methid Is used to update the Shift 
        ''' </summary>
        ''' <param name="objShift"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateShift(ByRef objShift As Shift, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand

            ' The duplicate-name check in ValidateShift excludes objShift.ShiftId, so a shift
            ' being updated may keep its own names.
            objError.Message = ValidateShift(objShift)
            If (Not objError.Message = "") Then
                Exit Sub
            End If

            objError.Message = CheckShift(objShift)
            If (Not objError.Message = "") Then
                Exit Sub
            End If

            ' Durations are recomputed on every update from the fresh CheckShift DateTimes, e.g.
            ' 22:00–06:00 gives 480.
            objShift.ShiftDuration = CInt(Math.Abs(DateDiff(DateInterval.Minute, objShift.ShiftBeginDateTime, objShift.ShiftEndDateTime)))

            If objShift.Break1 = True Then
                objShift.Break1Duration = CInt(Math.Abs(DateDiff(DateInterval.Minute, objShift.Break1BeginDateTime, objShift.Break1EndDateTime)))
            End If

            If objShift.Break2 = True Then
                objShift.Break2Duration = CInt(Math.Abs(DateDiff(DateInterval.Minute, objShift.Break2BeginDateTime, objShift.Break2EndDateTime)))
            End If

            Try
                setupDB()
                ' ShiftType is not part of the SET list, so an update never changes it. The row is
                ' picked by ShiftId, and an id that matches nothing changes no row and sets no
                ' error. There are 12 placeholders here, one fewer than the insert.
                Dim str As String = "Update Shifts set ShiftFName=?,ShiftSName=?,BeginTime=?,EndTime=?,Break1=" & CInt(objShift.Break1) & ",Break2=" & CInt(objShift.Break2) & ",Break1BeginTime=?,Break2BeginTime=?,Break1EndTime=?,Break2EndTime=? , ShiftDuration=" & objShift.ShiftDuration & ", Break1Duration=" & objShift.Break1Duration & ", Break2Duration=" & objShift.Break2Duration & " , PunchBeginDuration=" & objShift.PunchBeginDuration & " , punchEndDuration=" & objShift.punchEndDuration & ",IsGraceTimeApplicable= " & CInt(objShift.IsGraceTimeApplicable) & ",GraceTime=?,IsPartialDayApplicable= " & CInt(objShift.IsPartialDayApplicable) & ",PartialDay=?,PartialDayBeginTime=?,PartialDayEndTime=? where ShiftId=  " & objShift.ShiftId & ""
                objCommand = New OleDbCommand(str)
                ' The order must match the ? order above: names, shift times, Break1Begin,
                ' Break2Begin, Break1End, Break2End, GraceTime, then the three partial-day values.
                objCommand.Parameters.AddWithValue("?", Trim(objShift.ShiftFullName))
                objCommand.Parameters.AddWithValue("?", Trim(objShift.ShiftShortName))
                objCommand.Parameters.AddWithValue("?", objShift.ShiftBeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.ShiftEndTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break1BeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break2BeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break1EndTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.Break2EndTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.GraceTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.PartialDay & "")
                objCommand.Parameters.AddWithValue("?", objShift.PartialDayBeginTime & "")
                objCommand.Parameters.AddWithValue("?", objShift.PartialDayEndTime & "")
                MyExecuteNonQuery(objCommand)

            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Delete Shift"


        ''' <summary>
        ''' This Method Is used to delete Shift
        ''' </summary>
        ''' <param name="ShiftId"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub DeleteShift(ByRef ShiftId As Integer, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objCommand1 As OleDbCommand
            Dim objCommand2 As OleDbCommand
            Dim objCommand3 As OleDbCommand
            Dim objDataReader As OleDbDataReader

            Try
                setupDB()
                ' A shift is refused for deletion while any of four tables still references it.
                ' The checks run in order, and the first match sets the message. Exit Sub inside
                ' the Try still passes through Finally, so UnloadDB runs.
                objCommand1 = New OleDbCommand("select 1 as DepartmentShiftStatus From CompanyDepartmentShifts where ShiftId= " & ShiftId & "")
                objDataReader = MyExecuteReader(objCommand1)
                If objDataReader.Read() Then
                    objError.Message = "You Can't delete as Department Shift exists for selected Shift."
                    Exit Sub
                End If

                objCommand2 = New OleDbCommand("select 2 as EmployeeShiftStatus From EmployeeShift where ShiftId= " & ShiftId & "")
                objDataReader = MyExecuteReader(objCommand2)
                If objDataReader.Read() Then
                    objError.Message = "You Can't delete as EmployeeShift exists for  selected Shift."
                    Exit Sub
                End If

                objCommand3 = New OleDbCommand("select 4 as ShiftCalendarStatus From ShiftCalendarShifts where ShiftId= " & ShiftId & "")
                objDataReader = MyExecuteReader(objCommand3)
                If objDataReader.Read() Then
                    objError.Message = "You Can't delete as Shift Calendar Shift exists for  selected Shift."
                    Exit Sub
                End If
                ' The reader is closed before objCommand3 is reused with new CommandText for the
                ' next check.
                objDataReader.Close()

                objCommand3.CommandText = "select 5 as ShiftGroupStatus From ShiftGroupShifts where ShiftId= " & ShiftId & ""
                objDataReader = MyExecuteReader(objCommand3)
                If objDataReader.Read() Then
                    objError.Message = "You Can't delete as Shift Group Shift exists for  selected Shift."
                    Exit Sub
                End If

                ' This is a soft delete: RecordStatus=0 hides the row from every reader in this
                ' class, since they all filter on RecordStatus=1. Both names get a 'del_' prefix,
                ' e.g. "General" becomes "del_General", so the old names no longer match later
                ' uniqueness checks. ShiftId is ByRef but never changed.
                objCommand = New OleDbCommand("Update Shifts set RecordStatus=0 , ShiftFName= 'del_'+ ShiftFName, ShiftSName = 'del_'+ ShiftSName Where ShiftId= " & ShiftId & "")
                MyExecuteNonQuery(objCommand)

            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Get Shift Details"


        ''' <summary>
        ''' This Method Is used to get the Shift Details
        ''' </summary>
        ''' <param name="ObjDataview"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetShiftDetails(ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim ObjDataSet As DataSet

            Try
                setupDB()
                objCommand = New OleDbCommand
                ' Returns only active rows whose ShiftType is 'Shift', leaves out ShiftIds 1 to 4,
                ' and sorts by short name.
                objCommand.CommandText = "select * from Shifts where RecordStatus=1 and ShiftType= 'Shift' and ShiftId not in(1,2,3,4) order by ShiftSName"

                ObjDataSet = New DataSet
                MyFill(objCommand, ObjDataSet)

                ' The caller receives the DefaultView of the filled table. If an exception occurs
                ' first, ObjDataview keeps whatever the caller passed in.
                ObjDataview = ObjDataSet.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Get Shift Details By Id"


        ''' <summary>
        ''' This Method Is used to get the Shift Details By Id 
        ''' </summary>
        ''' <param name="objShift"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetShiftDetailsById(ByRef objShift As Shift, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objDataReader As OleDbDataReader


            Try
                setupDB()
                objCommand = New OleDbCommand()
                objCommand.CommandType = CommandType.Text

                ' Looks up an active row by the id already on objShift and fills the remaining
                ' properties in place. If no active row matches, objShift is left unchanged and no
                ' error is set.
                objCommand.CommandText = "select * from Shifts where RecordStatus = 1 and ShiftId= " & objShift.ShiftId & " "

                objDataReader = MyExecuteReader(objCommand)
                If objDataReader.Read() Then
                    ' CStr, CInt and CBool raise an exception on a DBNull column. The Catch then
                    ' reports it, leaving any properties assigned before that column already
                    ' filled.
                    objShift.ShiftFullName = CStr(objDataReader("ShiftFName"))
                    objShift.ShiftShortName = CStr(objDataReader("ShiftSName"))
                    objShift.Break1 = CBool(objDataReader("Break1"))
                    objShift.Break2 = CBool(objDataReader("Break2"))
                    objShift.ShiftBeginTime = CStr(objDataReader("BeginTime"))
                    objShift.ShiftEndTime = CStr(objDataReader("EndTime"))
                    ' The break times use ToString instead, so a DBNull column becomes an empty
                    ' string rather than an error.
                    objShift.Break1BeginTime = objDataReader("Break1BeginTime").ToString
                    objShift.Break1EndTime = objDataReader("Break1EndTime").ToString
                    objShift.Break2BeginTime = objDataReader("Break2BeginTime").ToString
                    objShift.Break2EndTime = objDataReader("Break2EndTime").ToString
                    ' ShiftType and the stored durations are not read back here. The *DateTime
                    ' properties are also left unset until CheckShift runs again.
                    objShift.PunchBeginDuration = CInt(objDataReader("PunchBeginDuration"))
                    objShift.punchEndDuration = CInt(objDataReader("punchEndDuration"))
                    objShift.IsPartialDayApplicable = CBool(objDataReader("IsPartialDayApplicable"))
                    objShift.IsGraceTimeApplicable = CBool(objDataReader("IsGraceTimeApplicable"))
                    objShift.PartialDayBeginTime = CStr(objDataReader("PartialDayBeginTime"))
                    objShift.PartialDayEndTime = CStr(objDataReader("PartialDayEndTime"))
                    objShift.PartialDay = CStr(objDataReader("PartialDay"))
                    objShift.GraceTime = CStr(objDataReader("GraceTime"))


                End If


            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Get Shift Names List By ShiftType"


        ''' <summary>
        ''' This Method Is used to get the Shift Names List by Using Shift Type 
        ''' </summary>
        ''' <param name="ShiftType"></param>
        ''' <param name="objShiftList"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetShiftNamesListByShiftType(ByVal ShiftType As String, ByRef objShiftList As ArrayList, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objDataReader As OleDbDataReader

            Try
                setupDB()
                objCommand = New OleDbCommand()
                objCommand.CommandType = CommandType.Text

                ' ShiftType is bound as a parameter. ShiftId 1 is kept here, while
                ' GetShiftNamesListByShiftTypewithoutWeeklyOff leaves it out.
                objCommand.CommandText = "select * from Shifts Where RecordStatus=1 and ShiftType=? and ShiftId not in(2,3,4) order by ShiftSName"
                objCommand.Parameters.AddWithValue("?", ShiftType & "")
                objDataReader = MyExecuteReader(objCommand)

                ' Rows are appended to the caller's list without clearing it first, so the caller
                ' must pass an existing ArrayList. Each entry carries only the id and the short
                ' name.
                Do While objDataReader.Read()
                    Dim objRecordList As New RecordList
                    objRecordList.Id = CInt(objDataReader("ShiftId"))
                    objRecordList.Name = CStr(objDataReader("ShiftSName"))

                    objShiftList.Add(objRecordList)
                Loop
            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Get Shift Names List"


        ''' <summary>
        ''' This Method Is used to get the Shift Names List
        ''' </summary>
        ''' <param name="objShiftList"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetShiftNamesList(ByRef objShiftList As ArrayList, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objDataReader As OleDbDataReader

            Try
                setupDB()
                objCommand = New OleDbCommand()
                objCommand.CommandType = CommandType.Text

                ' Unlike the other list methods, this query has no ShiftType filter and no ORDER
                ' BY, so items arrive in the order the provider returns them.
                objCommand.CommandText = "select * from Shifts where shiftId not in (2,3,4) and RecordStatus=1 "
                objDataReader = MyExecuteReader(objCommand)

                ' Appends to the caller's existing list, one RecordList of id and short name per
                ' active row.
                Do While objDataReader.Read()
                    Dim objRecordList As New RecordList
                    objRecordList.Id = CInt(objDataReader("ShiftId"))
                    objRecordList.Name = CStr(objDataReader("ShiftSName"))

                    objShiftList.Add(objRecordList)
                Loop
            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Get Shift Names List By ShiftType without weeklyoff"

        ''' <summary>
        ''' This Method Is used to get the Shift Names List By Shift Type Withou WeeklyOff
        ''' </summary>
        ''' <param name="ShiftType"></param>
        ''' <param name="objShiftList"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetShiftNamesListByShiftTypewithoutWeeklyOff(ByVal ShiftType As String, ByRef objShiftList As ArrayList, ByRef objError As ErrorObj)
            Dim objCommand As OleDbCommand
            Dim objDataReader As OleDbDataReader

            Try
                setupDB()
                objCommand = New OleDbCommand()
                objCommand.CommandType = CommandType.Text

                ' Same as GetShiftNamesListByShiftType, except that ShiftId 1 is also left out
                ' alongside 2 to 4.
                objCommand.CommandText = "select * from Shifts Where RecordStatus=1 and ShiftType=? and ShiftId not in(1,2,3,4) order by ShiftSName"
                objCommand.Parameters.AddWithValue("?", ShiftType & "")
                objDataReader = MyExecuteReader(objCommand)

                ' Items come back sorted by short name and are appended to whatever objShiftList
                ' already holds.
                Do While objDataReader.Read()
                    Dim objRecordList As New RecordList
                    objRecordList.Id = CInt(objDataReader("ShiftId"))
                    objRecordList.Name = CStr(objDataReader("ShiftSName"))

                    objShiftList.Add(objRecordList)
                Loop
            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB(False)
            End Try

        End Sub

#End Region

#Region "Validate Shift"


        ''' <summary>
        ''' This Method Is used to Validate the Shift
        ''' </summary>
        ''' <param name="objShift"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ValidateShift(ByVal objShift As Shift) As String
            Dim ShiftBT As DateTime

            Dim BreakT1B As DateTime

            Dim BreakT2B As DateTime

            Dim objCommand As OleDbCommand
            Dim objDataReader As OleDbDataReader
            Dim PartialT1B As DateTime

            ' The function returns the first failing check's message, or "" when every check
            ' passes. The ElseIf chain fixes which message wins when several fields are wrong.
            Dim str As String = ""

            If Trim(objShift.ShiftFullName) = "" Then
                str = "Please enter Shift Name "
            ElseIf Trim(objShift.ShiftShortName) = "" Then
                str = "Please enter Short Name "
            ElseIf CheckSpecialCharacters(objShift.ShiftShortName) Then
                str = "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf CheckSpecialCharacters(objShift.ShiftFullName) Then
                str = "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf objShift.ShiftBeginTime.Replace(" :", "") = " " Then
                str = "Please enter Begin Time. "
            ElseIf objShift.ShiftEndTime.Replace(" :", "") = " " Then
                str = "Please enter End Time. "
            ElseIf (Not ValidateNumeric(objShift.PunchBeginDuration)) Then
                str = "Please enter Punch Begin Duration  as a Numeric value."
            ElseIf (Not ValidateNumeric(objShift.punchEndDuration)) Then
                str = "Please enter punch End Duration  as a Numeric value."
            Else
                Try
                    ' CDate is used only to prove the text parses. The result is thrown away, and
                    ' ShiftBT is simply overwritten by the next parse.
                    ShiftBT = CDate(objShift.ShiftBeginTime)
                Catch ex As Exception
                    str = "Please enter valid Begin Time."
                    Return str
                End Try

                Try
                    ShiftBT = CDate(objShift.ShiftEndTime)
                Catch ex As Exception
                    str = "Please enter valid End Time. "
                    Return str
                End Try

                ' This compares raw text, not times. "9:00" and "09:00" therefore pass, and
                ' CheckShift then treats the end as the next day, giving a 1440-minute shift.
                If objShift.ShiftBeginTime = objShift.ShiftEndTime Then
                    str = "Shift End Time should be greater than shift begin time."
                Else
                    ' Break fields are checked only when their flag is set, so stale break text on
                    ' a disabled break is ignored.
                    If objShift.Break1 = True Then
                        If objShift.Break1BeginTime.Replace(" :", "") = " " Then
                            str = "Please enter Break1 Begin Time. "
                            Return str
                        ElseIf objShift.Break1EndTime.Replace(" :", "") = " " Then
                            str = "Please enter Break1 End Time."
                            Return str
                        End If
                        Try
                            BreakT1B = CDate(objShift.Break1BeginTime)
                        Catch ex As Exception
                            str = "Please enter valid Break1 Begin Time."
                            Return str
                        End Try
                        Try
                            BreakT1B = CDate(objShift.Break1EndTime)
                        Catch ex As Exception
                            str = "Please enter valid Break1 End Time. "
                            Return str
                        End Try
                    End If

                    If objShift.Break2 = True Then

                        If objShift.Break2BeginTime.Replace(" :", "") = " " Then
                            str = "Please enter Break2 Begin Time."
                            Return str
                        ElseIf objShift.Break2EndTime.Replace(" :", "") = " " Then
                            str = "Please enter Break2 End Time. "
                            Return str
                        End If
                        Try
                            BreakT2B = CDate(objShift.Break2BeginTime)
                        Catch ex As Exception
                            str = "Please enter valid Break2 Begin Time. "
                            Return str
                        End Try
                        Try
                            BreakT2B = CDate(objShift.Break2EndTime)
                        Catch ex As Exception
                            str = "Please enter valid Break2 End Time. "
                            Return str
                        End Try
                    End If

                    ' Grace time must be both non-blank and numeric, but only when grace time is
                    ' enabled.
                    If objShift.IsGraceTimeApplicable = True Then

                        If Trim(objShift.GraceTime) = "" Then
                            str = "Please enter GraceTime. "
                            Return str
                        ElseIf (Not ValidateNumeric(objShift.GraceTime)) Then
                            str = "GraceTime Should be Numreic value only . "
                            Return str
                        End If
                    End If
                    If objShift.IsPartialDayApplicable = True Then
                        ' Unlike the shift time checks, Trim is applied after removing " :", so
                        ' whitespace-only partial-day times are also reported as not entered.
                        If Trim(objShift.PartialDayBeginTime.Replace(" :", "")) = "" Then
                            str = "Please enter Partial Day Begin Time. "
                            Return str
                        ElseIf Trim(objShift.PartialDayEndTime.Replace(" :", "")) = "" Then
                            str = "Please enter Partial Day End Time. "
                            Return str
                        End If
                        Try
                            PartialT1B = CDate(objShift.PartialDayBeginTime)
                        Catch ex As Exception
                            str = "Please enter valid Partial Day Begin Time."
                            Return str
                        End Try
                        Try
                            PartialT1B = CDate(objShift.PartialDayEndTime)
                        Catch ex As Exception
                            str = "Please enter valid Partial Day End Time."
                            Return str
                        End Try

                    End If

                    ' This check opens and closes its own connection, so AddShift and UpdateShift
                    ' later call setupDB again on a fresh one.
                    Try
                        setupDB()

                        ' A clash occurs when another active 'Shift' row has the same full name or
                        ' the same short name. The current ShiftId is excluded so that an update
                        ' can keep its own names.
                        objCommand = New OleDbCommand("Select ShiftId From Shifts Where  RecordStatus = 1 and ShiftType='Shift' and (ShiftFName=  ? or ShiftSName=  ?) and ShiftId <> " & objShift.ShiftId & "")
                        objCommand.Parameters.AddWithValue("?", Trim(objShift.ShiftFullName))
                        objCommand.Parameters.AddWithValue("?", Trim(objShift.ShiftShortName))
                        objDataReader = MyExecuteReader(objCommand)

                        If objDataReader.Read Then
                            str = "Shift Full Name or Shift Short Name already exists."
                            Return str
                        End If
                    Catch ex As Exception
                        str = ex.Message
                        Return str
                    Finally
                        ' Finally releases the connection even when the Return above has already
                        ' fired.
                        UnloadDB(False)
                    End Try

                    ' Reaching this point means every check passed.
                    str = ""
                End If

            End If
            Return str

        End Function

#End Region

#Region "Check Shift"


        ''' <summary>
        ''' This Method Is used to Check  the Shift 
        ''' </summary>
        ''' <param name="objShift"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function CheckShift(ByRef objShift As Shift) As String

            Dim strShiftBeginTime As String
            Dim strShiftEndTime As String
            Dim strBreak1BeginTime As String
            Dim strBreak1EndTime As String
            Dim strBreak2BeginTime As String
            Dim strBreak2EndTime As String

            ' Both times are normalised to zero-padded 24-hour "HH:mm" so that plain string
            ' comparison orders them correctly. For example, "09:00" < "17:30", whereas unpadded
            ' "9:00" would sort after "17:30".
            strShiftBeginTime = CDate(objShift.ShiftBeginTime).ToString("HH:mm")
            strShiftEndTime = CDate(objShift.ShiftEndTime).ToString("HH:mm")

            ' When begin < end, both ends fall on today. Otherwise the shift crosses midnight and
            ' the end goes to tomorrow, e.g. 22:00–06:00 becomes today 22:00 to tomorrow 06:00.
            If strShiftBeginTime < strShiftEndTime Then
                ' Today's date text plus the time is parsed, formatted to minute precision, and
                ' parsed again. The resulting DateTimes therefore carry no seconds.
                objShift.ShiftBeginDateTime = CDate(CDate(Today() & " " & objShift.ShiftBeginTime).ToString("yyyy-MM-dd HH:mm"))
                objShift.ShiftEndDateTime = CDate(CDate(Today() & " " & objShift.ShiftEndTime).ToString("yyyy-MM-dd HH:mm"))
            Else
                objShift.ShiftBeginDateTime = CDate(CDate(Today() & " " & objShift.ShiftBeginTime).ToString("yyyy-MM-dd HH:mm"))
                objShift.ShiftEndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, Today()) & " " & objShift.ShiftEndTime).ToString("yyyy-MM-dd HH:mm"))
            End If


            If objShift.Break1 = True Then

                strBreak1BeginTime = CDate(objShift.Break1BeginTime).ToString("HH:mm")
                strBreak1EndTime = CDate(objShift.Break1EndTime).ToString("HH:mm")

                ' For a day shift, the break is placed on today. For an overnight shift, a break
                ' starting after the shift's begin clock stays on today, and its end moves to
                ' tomorrow if the break itself wraps. A break starting at or before the begin
                ' clock goes wholly to tomorrow.
                If (strShiftBeginTime < strShiftEndTime) Then
                    objShift.Break1BeginDateTime = CDate(CDate(Today() & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break1EndDateTime = CDate(CDate(Today() & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
                ElseIf (strBreak1BeginTime > strShiftBeginTime) Then
                    If strBreak1BeginTime < strBreak1EndTime Then
                        objShift.Break1BeginDateTime = CDate(CDate(Today() & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                        objShift.Break1EndDateTime = CDate(CDate(Today() & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
                    Else
                        objShift.Break1BeginDateTime = CDate(CDate(Today() & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                        ' Worked example: shift 22:00–06:00 with break 23:30–00:30. "23:30" >
                        ' "22:00" but "23:30" < "00:30" is false, so the break runs from today
                        ' 23:30 to tomorrow 00:30.
                        objShift.Break1EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, Today()) & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
                    End If
                Else
                    ' Worked example: shift 22:00–06:00 with break 02:00–02:30. "02:00" > "22:00"
                    ' is false, so both ends go to tomorrow, inside the shift's span.
                    objShift.Break1BeginDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, Today()) & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break1EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, Today()) & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
                End If

                ' The break must end after it begins and lie strictly inside the shift. A break
                ' starting exactly at shift begin, e.g. 09:00 in a 09:00–17:00 shift, is rejected.
                If (objShift.Break1BeginDateTime >= objShift.Break1EndDateTime) Then
                    Return "Break1 Begin Time should be less Than Break1 EndTime."
                ElseIf (objShift.Break1BeginDateTime <= objShift.ShiftBeginDateTime) Or (objShift.Break1BeginDateTime >= objShift.ShiftEndDateTime) Then
                    Return "Break1 Begin Time should be in between Shift time."
                ElseIf (objShift.Break1EndDateTime <= objShift.ShiftBeginDateTime) Or (objShift.Break1EndDateTime >= objShift.ShiftEndDateTime) Then
                    Return "Break1 End Time should be in between Shift time."
                End If
            End If

            ' Break2 is anchored to dates by the same rules as Break1.
            If objShift.Break2 = True Then

                strBreak2BeginTime = CDate(objShift.Break2BeginTime).ToString("HH:mm")
                strBreak2EndTime = CDate(objShift.Break2EndTime).ToString("HH:mm")

                If strShiftBeginTime < strShiftEndTime Then
                    objShift.Break2BeginDateTime = CDate(CDate(Today() & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break2EndDateTime = CDate(CDate(Today() & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
                ElseIf (strBreak2BeginTime > strShiftBeginTime) Then
                    If strBreak2BeginTime < strBreak2EndTime Then
                        objShift.Break2BeginDateTime = CDate(CDate(Today() & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                        objShift.Break2EndDateTime = CDate(CDate(Today() & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
                    Else
                        objShift.Break2BeginDateTime = CDate(CDate(Today() & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                        objShift.Break2EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, Today()) & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
                    End If
                Else
                    objShift.Break2BeginDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, Today()) & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break2EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, Today()) & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
                End If

                ' Break2 must start and end strictly after Break1EndDateTime. When Break1 is off,
                ' this method does not set that value, so whatever objShift already holds is used.
                ' Placement is checked before begin < end here, the reverse of the Break1 order.
                If (objShift.Break2BeginDateTime <= objShift.Break1EndDateTime) Or (objShift.Break2BeginDateTime >= objShift.ShiftEndDateTime) Then
                    Return "Break2 Begin Time  should be in between Break1 End Time and Shift End Time."
                ElseIf (objShift.Break2EndDateTime <= objShift.Break1EndDateTime) Or (objShift.Break2EndDateTime >= objShift.ShiftEndDateTime) Then
                    Return "Break2 End Time should be in between Break1 End Time and Shift End Time."
                ElseIf (objShift.Break2BeginDateTime >= objShift.Break2EndDateTime) Then
                    Return "Break2 Begin Time  should be less Than Break2 EndTime."
                End If

            End If

            ' On success the DateTimes set above stay on objShift, and the callers compute the
            ' stored durations from them.
            Return ""

        End Function


#End Region

    End Class
End Namespace
