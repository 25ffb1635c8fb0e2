' Reads and writes rows of the ControllerHolidays table through OleDb commands, using the
' inherited setupDB, MyFill, MyExecuteReader, MyExecuteNonQuery and UnloadDB helpers. Each public
' method calls UnloadDB(False) in a Finally block and reports failures by putting the exception
' text into objError.Message instead of throwing. Add and update call ValidateControllerHoliday
' first and write only when it returns an empty string. Deletion is soft: it sets RecordStatus to
' 0, and the lookups and duplicate check only see rows with RecordStatus 1.
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
Public Class ControllerHolidayManagement
    Inherits DatabaseConnection
    Public Shared Sub GetControllerHolidays(ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objDbCommand As New OleDbCommand()
            ' Only active rows are listed, sorted by name. If the query fails, objdataView keeps
            ' whatever the caller passed in.
            objDbCommand.CommandText = "select * from ControllerHolidays  where  RecordStatus=1 order by HolidayName"
            Dim objdataSet As New DataSet
            MyFill(objDbCommand, objdataSet)
            objdataView = objdataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    Public Shared Sub AddControllerHoliday(ByRef objHoliday As ControllerHoliday, ByRef objError As ErrorObj)
        ' Validation opens and closes its own connection before this method opens another one.
        objError.Message = ValidateControllerHoliday(objHoliday)
        If (objError.Message <> "") Then

        Else
            Try
                setupDB()
                Dim objDbCommand As OleDbCommand
                ' OleDb binds the ? placeholders by position, not by name, so the three
                ' AddWithValue calls must stay in the order HolidayName, HolidayType, HolidayDate.
                ' CInt of a VB Boolean gives -1 for True and 0 for False, so that is what
                ' IsAnnualCycle stores.
                objDbCommand = New OleDbCommand("Insert into ControllerHolidays(HolidayName,HolidayType,HolidayTypeId,HolidayDate,IsAnnualCycle,RecordStatus) values(?,?,'" & objHoliday.HolidayTypeId & "',?,'" & CInt(objHoliday.IsAnnualCycle) & "',1)")
                objDbCommand.Parameters.AddWithValue("@HolidayName", Trim(objHoliday.HolidayName))
                objDbCommand.Parameters.AddWithValue("@HolidayType", If(objHoliday.HolidayType, ""))
                objDbCommand.Parameters.AddWithValue("@HolidayDate", "" & objHoliday.HolidayDate)
                MyExecuteNonQuery(objDbCommand)
                ' The new row's id is taken as the largest HolidayId and written back into the
                ' caller's object through ByRef.
                Dim objOleDbCommand As New OleDbCommand("Select max(HolidayId) From ControllerHolidays")
                Dim objOleDbDataReader As OleDbDataReader
                objOleDbDataReader = MyExecuteReader(objOleDbCommand)
                If objOleDbDataReader.Read() Then
                    objHoliday.HolidayId = CInt(objOleDbDataReader.Item(0))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End If
    End Sub

    Public Shared Sub UpdateControllerHoliday(ByRef objHoliday As ControllerHoliday, ByRef objError As ErrorObj)
        objError.Message = ValidateControllerHoliday(objHoliday)
        If (objError.Message <> "") Then
        Else
            Try
                setupDB()
                Dim objDbCommand As OleDbCommand
                ' The ? values bind by position here as well. The WHERE clause is built from the
                ' caller's HolidayId, so that id must already be set.
                objDbCommand = New OleDbCommand("Update ControllerHolidays set HolidayName=?,HolidayType=?,HolidayTypeId='" & objHoliday.HolidayTypeId & "',HolidayDate=?,IsAnnualCycle='" & CInt(objHoliday.IsAnnualCycle) & "' where HolidayId=  " & objHoliday.HolidayId & "")
                objDbCommand.Parameters.AddWithValue("@HolidayName", Trim(objHoliday.HolidayName))
                objDbCommand.Parameters.AddWithValue("@HolidayType", If(objHoliday.HolidayType, ""))
                objDbCommand.Parameters.AddWithValue("@HolidayDate", Trim(objHoliday.HolidayDate))
                MyExecuteNonQuery(objDbCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End If
    End Sub
    Public Shared Sub GetControllerHolidayDetailsById(ByRef objHoliday As ControllerHoliday, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objDbCommand As New OleDbCommand
            ' If no active row has this id, objHoliday is left unchanged and no error is reported.
            objDbCommand.CommandText = "select * from ControllerHolidays where HolidayId= " & objHoliday.HolidayId & " and RecordStatus=1 "
            Dim mrEmp As OleDbDataReader
            mrEmp = MyExecuteReader(objDbCommand)
            If mrEmp.Read Then
                objHoliday.HolidayName = CStr(mrEmp("HolidayName"))
                objHoliday.HolidayType = CStr(mrEmp("HolidayType"))
                objHoliday.HolidayDate = CStr(mrEmp("HolidayDate"))
                ' Any nonzero stored value reads back as True, so the -1 written on insert becomes
                ' True.
                objHoliday.IsAnnualCycle = CInt(mrEmp("IsAnnualCycle")) <> 0
                objHoliday.HolidayTypeId = CInt(mrEmp("HolidayTypeId"))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    Public Shared Sub DeleteControllerHoliday(ByRef HolidayId As Integer, ByRef objError As ErrorObj)
        Try
            ' A message already in objError stops the delete before any database work. The Finally
            ' block still calls UnloadDB.
            If objError.Message <> "" Then
                Exit Sub
            End If
            setupDB()
            Dim objDbCommand As OleDbCommand
            ' The row is kept but hidden, and its name gets a prefix, so "Diwali" becomes
            ' "del_Diwali".
            objDbCommand = New OleDbCommand("Update ControllerHolidays set RecordStatus=0, HolidayName= 'del_'+ HolidayName   where HolidayId= " & HolidayId & "")
            MyExecuteNonQuery(objDbCommand)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    Public Shared Function ValidateControllerHoliday(ByVal objHoliday As ControllerHoliday) As String
        If (Trim(objHoliday.HolidayName) = "") Then
            ValidateControllerHoliday = "Please enter Holiday Name."
        ElseIf (Len(objHoliday.HolidayName) > 50) Then
            ValidateControllerHoliday = "Please enter Holiday Name with less than 50 characters."
        Else
            Try
                setupDB()
                Dim mOleDbCommand As OleDbCommand
                ' A clash on either the name or the date among active rows rejects the holiday.
                ' Excluding the row's own HolidayId lets an update keep its current name and date.
                mOleDbCommand = New OleDbCommand("Select HolidayId From ControllerHolidays where ((HolidayName =?) or (HolidayDate=? )) and HolidayId<>" & objHoliday.HolidayId & " and  RecordStatus = 1")
                mOleDbCommand.Parameters.AddWithValue("@HolidayName", Trim(objHoliday.HolidayName))
                mOleDbCommand.Parameters.AddWithValue("@HolidayDate", "" & objHoliday.HolidayDate)
                Dim mrReader As OleDbDataReader
                mrReader = MyExecuteReader(mOleDbCommand)
                If mrReader.Read Then
                    ValidateControllerHoliday = "Holiday exists on that date."
                Else
                    ValidateControllerHoliday = ""
                End If
            Catch ex As Exception
                ' A database error comes back as the validation message, so Add and Update skip
                ' their writes.
                ValidateControllerHoliday = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End If
    End Function
End Class
End Namespace
