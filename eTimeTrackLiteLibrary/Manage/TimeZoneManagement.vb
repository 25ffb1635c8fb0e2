' Reads and writes time zone rows in the TimeZones table over the OLE DB connection that
' DatabaseConnection provides. Each method opens that connection with setupDB, runs its SQL
' through the MyFill, MyExecuteReader or MyExecuteNonQuery helpers, and reports failures by
' copying the exception message into the caller's ErrorObj instead of throwing. Rows are
' soft-deleted, so RecordStatus=1 marks live rows and the reading queries filter on it.
' AddTimeZone and UpdateTimeZone call ValidateTimeZone first, and DeleteTimeZone calls
' ValidateTimeZoneInAccessGroup first. Each validator opens and unloads the connection itself
' before the write opens it again.
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common


Namespace Manage

''' <summary>
''' Every member is Shared, so the only state is the connection held by the base class.
''' </summary>
Public Class TimeZoneManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Hands back the DefaultView of the first table filled by MyFill. On failure objdataView keeps
    ''' whatever it held before, and objError.Message is set.
    ''' </summary>
    Public Shared Sub GetTimeZones(ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand
            objCommand.CommandText = "select * from TimeZones  where  RecordStatus=1 order by TimeZoneName"
            Dim dsReader As DataSet = New DataSet
            MyFill(objCommand, dsReader)
            objdataView = dsReader.Tables(0).DefaultView
        Catch e As Exception
            objError.Message = e.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Validation runs before any connection is opened, and a non-empty message stops the insert.
    ''' After a successful insert, the highest TimeZoneId is read back and stored on objTimeZone as
    ''' the new row's id.
    ''' </summary>
    Public Shared Sub AddTimeZone(ByRef objTimeZone As TimeZone, ByRef objError As ErrorObj)
        objError.Message = ValidateTimeZone(objTimeZone)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            ' OLE DB binds "?" placeholders by position, not by name, so the order of the
            ' AddWithValue calls below must match this column list. RecordStatus is written as the
            ' literal 1, which makes the new row live.
            Dim objcommand As OleDbCommand = New OleDbCommand("Insert into TimeZones(TimeZoneName,Description,SundayTiming,MondayTiming,TuesdayTiming,WednesdayTiming,ThursdayTiming,FridayTiming,SaturdayTiming,HolidayType1Timing,HolidayType2Timing,HolidayType3Timing,RecordStatus) values(?,?,?,?,?,?,?,?,?,?,?,?,1)")
            objcommand.Parameters.AddWithValue("?", Trim(objTimeZone.TimeZoneName))
            ' If(x, "") stores an empty string instead of Nothing when a field was never set.
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.Description, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.SundayTiming, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.MondayTiming, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.TuesdayTiming, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.WeddayTiming, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.ThursdayTiming, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.FridayTiming, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.SatdayTiming, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.HoliDayType1Timing, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.HoliDayType2Timing, ""))
            objcommand.Parameters.AddWithValue("?", If(objTimeZone.HoliDayType3Timing, ""))
            MyExecuteNonQuery(objcommand)
            ' The insert returns no id, so the new id is taken to be the largest id in the table.
            Dim objGetIdCommand As OleDbCommand = New OleDbCommand("Select max(TimeZoneId) From TimeZones")
            Dim objGetIdReader As OleDbDataReader
            objGetIdReader = MyExecuteReader(objGetIdCommand)
            If (objGetIdReader.Read()) Then
                objTimeZone.TimeZoneId = CInt(objGetIdReader.Item(0))
            End If
        Catch e As Exception
            objError.Message = e.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same validation as AddTimeZone. Because ValidateTimeZone excludes the row's own
    ''' TimeZoneId, keeping the current name passes the duplicate check.
    ''' </summary>
    Public Shared Sub UpdateTimeZone(ByRef objTimeZone As TimeZone, ByRef objError As ErrorObj)
        objError.Message = ValidateTimeZone(objTimeZone)
        If objError.Message <> "" Then                                  ' check the objError object is empty or not.
            Exit Sub
        End If
        Try
            setupDB()
            ' TimeZoneId is concatenated into the SQL text, while the other twelve values are
            ' positional parameters in SET-list order. VB's Trim returns "" for Nothing, so the
            ' Trim-wrapped fields also never store Nothing, and they additionally lose leading and
            ' trailing spaces.
            Dim objCommand As OleDbCommand = New OleDbCommand("Update TimeZones set TimeZoneName=?,Description=?,SundayTiming=?,MondayTiming=?,TuesdayTiming=?,WednesdayTiming=?,ThursdayTiming=?,FridayTiming=?,SaturdayTiming=?,HoliDayType1Timing=?,HoliDayType2Timing=?,HoliDayType3Timing=? where TimeZoneId=  " & objTimeZone.TimeZoneId & "")
            objCommand.Parameters.AddWithValue("?", Trim(objTimeZone.TimeZoneName))
            objCommand.Parameters.AddWithValue("?", If(objTimeZone.Description, ""))
            objCommand.Parameters.AddWithValue("?", Trim(objTimeZone.SundayTiming))
            objCommand.Parameters.AddWithValue("?", If(objTimeZone.MondayTiming, ""))
            objCommand.Parameters.AddWithValue("?", If(objTimeZone.TuesdayTiming, ""))
            objCommand.Parameters.AddWithValue("?", Trim(objTimeZone.WeddayTiming))
            objCommand.Parameters.AddWithValue("?", If(objTimeZone.ThursdayTiming, ""))
            objCommand.Parameters.AddWithValue("?", If(objTimeZone.FridayTiming, ""))
            objCommand.Parameters.AddWithValue("?", Trim(objTimeZone.SatdayTiming))
            objCommand.Parameters.AddWithValue("?", If(objTimeZone.HoliDayType1Timing, ""))
            objCommand.Parameters.AddWithValue("?", If(objTimeZone.HoliDayType2Timing, ""))
            objCommand.Parameters.AddWithValue("?", Trim(objTimeZone.HoliDayType3Timing))
            MyExecuteNonQuery(objCommand)
        Catch e As Exception
            objError.Message = e.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the row by the TimeZoneId already on objTimeZone and copies its columns into that
    ''' same object. If no live row matches, the object is left unchanged and no error is set. A
    ''' NULL column makes CStr throw, so the fields assigned before it keep their new values and
    ''' objError gets the message.
    ''' </summary>
    Public Shared Sub GetTimeZoneDetailsById(ByRef objTimeZone As TimeZone, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand
            objCommand.CommandText = "select * from TimeZones where TimeZoneId= " & objTimeZone.TimeZoneId & " and RecordStatus=1 "
            Dim objReader As OleDbDataReader
            objReader = MyExecuteReader(objCommand)
            If (objReader.Read()) Then
                objTimeZone.TimeZoneName = CStr(objReader.Item("TimeZoneName"))
                objTimeZone.Description = CStr(objReader.Item("Description"))
                objTimeZone.SundayTiming = CStr(objReader.Item("SundayTiming"))
                objTimeZone.MondayTiming = CStr(objReader.Item("MondayTiming"))
                objTimeZone.TuesdayTiming = CStr(objReader.Item("TuesdayTiming"))
                objTimeZone.WeddayTiming = CStr(objReader.Item("WednesdayTiming"))
                objTimeZone.ThursdayTiming = CStr(objReader.Item("ThursdayTiming"))
                objTimeZone.FridayTiming = CStr(objReader.Item("FridayTiming"))
                objTimeZone.SatdayTiming = CStr(objReader.Item("SaturdayTiming"))
                objTimeZone.HoliDayType1Timing = CStr(objReader.Item("HoliDayType1Timing"))
                objTimeZone.HoliDayType2Timing = CStr(objReader.Item("HoliDayType2Timing"))
                objTimeZone.HoliDayType3Timing = CStr(objReader.Item("HoliDayType3Timing"))
            End If
        Catch e As Exception
            objError.Message = e.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Refuses deletion while a live access group still refers to this time zone. Exit Sub inside
    ''' Try still runs Finally, so UnloadDB is called even on the early return.
    ''' </summary>
    Public Shared Sub DeleteTimeZone(ByRef TimeZoneId As Integer, ByRef objError As ErrorObj)
        Try
            objError.Message = ValidateTimeZoneInAccessGroup(TimeZoneId)
            If objError.Message <> "" Then
                Exit Sub
            End If
            setupDB()
            ' Soft delete: RecordStatus becomes 0 and the name gets a prefix. For example, "Night"
            ' becomes "del_Night", and the row disappears from every RecordStatus=1 query.
            Dim objCommand As OleDbCommand = New OleDbCommand("Update TimeZones set RecordStatus=0, TimeZoneName= 'del_'+ TimeZoneName   where TimeZoneId= " & TimeZoneId & "")
            MyExecuteNonQuery(objCommand)
        Catch e As Exception
            objError.Message = e.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the zone is valid, otherwise the first failing message. The checks run in
    ''' order: blank name after trimming, untrimmed name longer than 50, description longer than
    ''' 250, then duplicate name. Len(Nothing) is 0, so a missing description passes. A name of
    ''' exactly 50 characters passes and one of 51 fails.
    ''' </summary>
    Public Shared Function ValidateTimeZone(ByVal objTimeZone As TimeZone) As String
        If Trim(objTimeZone.TimeZoneName) = "" Then
            Return "Please enter TimeZone Name."
        End If
        If Len(objTimeZone.TimeZoneName) > 50 Then
            Return "Please enter TimeZone Name with less than 50 characters."
        End If
        If Len(objTimeZone.Description) > 250 Then
            Return "Please enter Description  with less than 250 characters."
        End If


        Try
            setupDB()
            ' The duplicate check compares the trimmed name against live rows other than this one.
            ' For example, " Day " matches an existing live "Day" and is rejected.
            Dim objCommand As OleDbCommand = New OleDbCommand("Select TimeZoneId From TimeZones where TimeZoneName=? and TimeZoneId <>" & objTimeZone.TimeZoneId & " and  RecordStatus = 1")
            objCommand.Parameters.AddWithValue("?", Trim(objTimeZone.TimeZoneName))
            Dim objReader As OleDbDataReader
            objReader = MyExecuteReader(objCommand)

            If (objReader.Read()) Then
                Return "TimeZone already  exists."
            End If
        Catch e As Exception
            ' A database error is returned as the validation message, so the caller treats it as a
            ' failure and skips the write.
            Return e.Message
        Finally
            UnloadDB(False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Returns "" when no live access group uses TimeZoneId, otherwise a message that
    ''' DeleteTimeZone passes back unchanged.
    ''' </summary>
    Public Shared Function ValidateTimeZoneInAccessGroup(ByVal TimeZoneId As Integer) As String
        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand("Select AccessGroupId from  AccessGroups where RecordStatus=1 and TimeZoneId= " & TimeZoneId & "")
            Dim objReader As OleDbDataReader
            objReader = MyExecuteReader(objCommand)
            If (objReader.Read()) Then
                Return "Access Group exists for this TimeZone."
            End If
        Catch e As Exception
            Return e.Message
        Finally
            UnloadDB(False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Appends to the caller's list without clearing it. The first entry is Id 0 named "None",
    ''' followed by each live zone in name order. Unlike the methods above, this one has no Finally
    ''' block and never calls UnloadDB, and the reader is closed only when the loop completes.
    ''' </summary>
    Public Shared Sub GetTimeZoneList(ByRef objarrTimeZone As ArrayList, ByRef objError As ErrorObj)
        Dim objobjRecd As RecordList
        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand
            objCommand.CommandText = "Select TimeZoneId,TimeZoneName from TimeZones where RecordStatus=1 order by TimeZoneName"
            Dim objReader As OleDbDataReader
            objReader = MyExecuteReader(objCommand)
            objobjRecd = New RecordList()
            objobjRecd.Id = 0
            objobjRecd.Name = "None"
            objarrTimeZone.Add(objobjRecd)
            objobjRecd = Nothing
            Do While objReader.Read()
                objobjRecd = New RecordList()
                ' The id is converted to text and then to Integer.
                objobjRecd.Id = CInt(CStr(objReader.Item("TimeZoneId")))
                objobjRecd.Name = CStr(objReader.Item("TimeZoneName"))
                objarrTimeZone.Add(objobjRecd)
                objobjRecd = Nothing
            Loop
            objReader.Close()
        Catch e As Exception
            objError.Message = e.Message
        End Try
    End Sub
    ''' <summary>
    ''' Same query and loop as GetTimeZoneList, but without the leading "None" entry, so the list
    ''' holds only real time zones.
    ''' </summary>
    Public Shared Sub GetTimeZoneListWithoutNoneValue(ByRef objarrTimeZone As ArrayList, ByRef objError As ErrorObj)
        Dim objobjRecd As RecordList
        Try
            setupDB()
            Dim objCommand As OleDbCommand = New OleDbCommand
            objCommand.CommandText = "Select TimeZoneId,TimeZoneName from TimeZones where RecordStatus=1 order by TimeZoneName"
            Dim objReader As OleDbDataReader
            objReader = MyExecuteReader(objCommand)
            Do While objReader.Read()
                objobjRecd = New RecordList()
                objobjRecd.Id = CInt(CStr(objReader.Item("TimeZoneId")))
                objobjRecd.Name = CStr(objReader.Item("TimeZoneName"))
                objarrTimeZone.Add(objobjRecd)
                objobjRecd = Nothing
            Loop
            objReader.Close()
        Catch e As Exception
            objError.Message = e.Message
        End Try
    End Sub

End Class
End Namespace
