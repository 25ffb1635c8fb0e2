Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb


Namespace Manage
    ''' <summary>
    ''' Stores and reads vehicle gate log records in the VehicleLogs table: it inserts, updates and
    ''' deletes rows, looks one up by id or many by a caller-supplied filter, and lists the distinct
    ''' purposes and gate numbers already used. Every method is Shared and calls setupDB before its
    ''' database work and UnloadDB in a Finally block, so the cleanup runs even after an exception.
    ''' Exceptions are never rethrown: their text is written to objError.Message, so callers must
    ''' check that field for a non-empty string after each call. Add and update first run
    ''' ValidateVehicleLogs and skip the database entirely when it returns a message.
    ''' </summary>
    Public Class VehicleLogManagement
        Inherits DatabaseConnection

        Public Shared Sub AddVehicleLogs(ByRef objVehicleLogs As VehicleLogs, ByRef objError As ErrorObj)

            ' Any message the caller left in objError is overwritten here, and an empty string
            ' means the record passed validation.
            objError.Message = ValidateVehicleLogs(objVehicleLogs)

            If (objError.Message <> "") Then
                'Don't do anything
            Else
                Try
                    Call setupDB()
                    Dim oleDRGetId As OleDbDataReader
                    Dim oleDbCommandAdd, oleDbCommandGetId As OleDbCommand

                    'Insert in DB
                    Dim Query As String = "Insert into VehicleLogs(VehicleId,VehicleIntime,VehicleOutTime,PurposeOfEntry,GateNumber,MaterialCarriedInside,ConcernPerson,Status,BadgeValidity,BadgeRemarks) values('" & Trim(objVehicleLogs.VehicleId) & "','" & objVehicleLogs.VehicleIntime.ToString("yyyy-MM-dd HH:mm:ss") & "','" & objVehicleLogs.VehicleOutTime.ToString("yyyy-MM-dd HH:mm:ss") & "',?,?,?,'" & Trim(objVehicleLogs.EmployeeId) & "',?,?,?)"
                    ' The query mixes values built into the text (VehicleId, both times formatted
                    ' as yyyy-MM-dd HH:mm:ss, and EmployeeId stored as ConcernPerson) with ?
                    ' placeholders. OleDb binds placeholders by position and ignores parameter
                    ' names, so the AddWithValue calls below must stay in placeholder order:
                    ' PurposeOfEntry, GateNumber, MaterialCarriedInside, Status, BadgeValidity,
                    ' BadgeRemarks.
                    oleDbCommandAdd = New OleDbCommand(Query)
                    ' Purpose uses LTrim, so trailing spaces are stored, while every other field
                    ' is trimmed on both sides; a purpose of only spaces was already rejected by
                    ' validation.
                    oleDbCommandAdd.Parameters.AddWithValue("@PurposeOfEntry", LTrim(objVehicleLogs.Purpose))
                    oleDbCommandAdd.Parameters.AddWithValue("@GateNumber", Trim(objVehicleLogs.GateNumber))
                    oleDbCommandAdd.Parameters.AddWithValue("@MaterialCarriedInside", Trim(objVehicleLogs.MaterialCarriedInside))
                    oleDbCommandAdd.Parameters.AddWithValue("@Status", Trim(objVehicleLogs.Status))
                    oleDbCommandAdd.Parameters.AddWithValue("@BadgeValidity", Trim(objVehicleLogs.BadgeValidity))
                    oleDbCommandAdd.Parameters.AddWithValue("@BadgeRemarks", Trim(objVehicleLogs.BadgeRemarks))
                    Call MyExecuteNonQuery(oleDbCommandAdd)

                    'Get Id and return
                    oleDbCommandGetId = New OleDbCommand("Select max(VehicleLogId) From VehicleLogs where VehicleId=?")
                    ' The new row's id is taken as the highest VehicleLogId recorded for this
                    ' VehicleId; for example, if vehicle 2 already has rows 4 and 9, the result is
                    ' 9.
                    oleDbCommandGetId.Parameters.AddWithValue("@VehicleId", objVehicleLogs.VehicleId)
                    oleDRGetId = MyExecuteReader(oleDbCommandGetId)

                    If oleDRGetId.Read Then
                        ' objVehicleLogs is ByRef, so the caller sees the id assigned here; if
                        ' Read returns False, the id keeps its earlier value.
                        objVehicleLogs.VehicleLogId = CInt(oleDRGetId(0))
                    End If

                Catch ex As Exception
                    ' This replaces the empty validation message, so a non-empty message after the
                    ' call covers both validation failures and database errors.
                    objError.Message = ex.Message
                Finally
                    Call UnloadDB()
                End Try
            End If
        End Sub
        Public Shared Sub GetVehicleLogDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As ErrorObj)
            Try
                Call setupDB()

                Dim ds As DataSet
                Dim objCommand As New OleDbCommand

                ' FilterExperession is inserted verbatim after "where", so it must be a complete,
                ' non-empty condition over the columns returned by vw_VehicleLogs; an empty filter
                ' produces "where  order by", which fails and is reported through objError. Rows
                ' come newest in-time first, and ties are ordered by newest out-time.
                objCommand.CommandText = vw_VehicleLogs + " where  " + FilterExperession + " order by VehicleInTime desc , VehicleOutTime Desc"
                ds = New DataSet()
                Call MyFill(objCommand, ds)
                ' When the fill throws, this line is skipped and objdataview keeps whatever the
                ' caller passed in.
                objdataview = ds.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' The checks run in a fixed order and only the first failure is returned; a record with
        ''' both Purpose and EmployeeCode blank gets just the purpose message. Whitespace-only
        ''' values count as blank because each value is trimmed before comparing.
        ''' </summary>
        Public Shared Function ValidateVehicleLogs(ByVal objVehicleLogs As VehicleLogs) As String

            If (Trim(objVehicleLogs.Purpose) = "") Then
                Return "Please Enter Purpose of Entry."
            ElseIf (Trim(objVehicleLogs.EmployeeCode) = "") Then
                Return "Please Enter Concern Person Name ."
            ElseIf (Trim(objVehicleLogs.VehicleNumber) = "") Then
                Return "Please Enter Vehicle Number."
            End If
            Return ""
        End Function

        Public Shared Sub GetVehicleLogsDetailsById(ByRef objVehicleLogs As VehicleLogs, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim oleDR As OleDbDataReader
                Dim oleDbCommand As New OleDbCommand
                ' The numeric id is converted with CStr and appended to the vw_VehicleLogs text as
                ' the where condition.
                oleDbCommand.CommandText = vw_VehicleLogs + "  where VehicleLogId= " + CStr(objVehicleLogs.VehicleLogId)
                oleDR = MyExecuteReader(oleDbCommand)
                ' When no row matches, the object is left unchanged and no error message is set. A
                ' DBNull in any column makes its CStr, CInt or CDate conversion throw, which is
                ' caught, leaving only the fields assigned before that column filled in.
                If (oleDR.Read) Then
                    objVehicleLogs.VehicleNumber = CStr(oleDR.Item("VehicleNumber"))
                    objVehicleLogs.VehicleId = CInt(oleDR.Item("VehicleId"))
                    objVehicleLogs.VehicleModel = CStr(oleDR.Item("VehicleModel"))
                    objVehicleLogs.VehicleBrand = CStr(oleDR.Item("VehicleBrand"))
                    objVehicleLogs.VehicleOwnerName = CStr(oleDR.Item("VehicleOwnerName"))
                    objVehicleLogs.VehicleOwnerPhoneNumber = CStr(oleDR.Item("VehicleOwnerPhoneNumber"))
                    objVehicleLogs.VehicleType = CStr(oleDR.Item("VehicleType"))
                    objVehicleLogs.VehicleIntime = CDate(oleDR.Item("VehicleIntime"))
                    objVehicleLogs.VehicleOutTime = CDate(oleDR.Item("VehicleOutTime"))
                    objVehicleLogs.GateNumber = CStr(oleDR.Item("GateNumber"))
                    objVehicleLogs.Purpose = CStr(oleDR.Item("PurposeOfEntry"))
                    objVehicleLogs.MaterialCarriedInside = CStr(oleDR.Item("MaterialCarriedInside"))
                    objVehicleLogs.EmployeeCode = CStr(oleDR.Item("EmployeeCode"))
                    objVehicleLogs.DepartmentSName = CStr(oleDR.Item("DepartmentSName"))
                    objVehicleLogs.Status = CStr(oleDR.Item("Status"))
                    objVehicleLogs.EmployeeId = CInt(oleDR.Item("EmployeeId"))
                    objVehicleLogs.BadgeValidity = CStr(oleDR.Item("BadgeValidity"))
                    objVehicleLogs.BadgeRemarks = CStr(oleDR.Item("BadgeRemarks"))
                    objVehicleLogs.CompanySName = CStr(oleDR.Item("CompanySName"))
                    objVehicleLogs.EmployeeName = CStr(oleDR.Item("EmployeeName"))
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' PurposeList is passed ByVal, but ArrayList is a reference type, so the caller sees the
        ''' added items. Items are appended without clearing the list first. This method stores
        ''' ex.ToString rather than ex.Message, so the error text includes the stack trace.
        ''' </summary>
        Public Shared Sub GetPurposeList(ByVal PurposeList As ArrayList, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim oleDRPosition As OleDbDataReader
                Dim oleDB As New OleDbCommand("Select distinct PurposeOfEntry from VehicleLogs order by PurposeOfEntry ")
                oleDRPosition = MyExecuteReader(oleDB)
                While oleDRPosition.Read
                    PurposeList.Add(CStr(oleDRPosition.Item("PurposeOfEntry")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString
            Finally
                Call UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' This works like GetPurposeList but for GateNumber: values are appended to the caller's
        ''' list in sorted order, and the full exception text is stored on failure.
        ''' </summary>
        Public Shared Sub GetGateNumberList(ByVal GateNumberList As ArrayList, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim oleDRPosition As OleDbDataReader
                Dim oleDB As New OleDbCommand("Select distinct GateNumber from VehicleLogs order by GateNumber ")
                oleDRPosition = MyExecuteReader(oleDB)
                While oleDRPosition.Read
                    GateNumberList.Add(CStr(oleDRPosition.Item("GateNumber")))
                End While
            Catch ex As Exception
                objError.Message = ex.ToString
            Finally
                Call UnloadDB()
            End Try
        End Sub
        Public Shared Sub UpdateVehicleLogById(ByRef objVehicleLogs As VehicleLogs, ByRef objError As ErrorObj)

            ' Updates go through the same validation as inserts, and nothing is written when a
            ' message comes back.
            objError.Message = ValidateVehicleLogs(objVehicleLogs)

            If (objError.Message <> "") Then
                'Don't do anything
            Else
                Try
                    Call setupDB()
                    Dim oleDbCommand As OleDbCommand
                    ' The placeholder order here (MaterialCarriedInside, GateNumber,
                    ' PurposeOfEntry, Status, BadgeValidity, BadgeRemarks) differs from the
                    ' insert, so the parameters below follow this order instead. Purpose is fully
                    ' trimmed here, unlike the LTrim used on insert.
                    Dim Query As String = "update VehicleLogs set VehicleId=" + CStr(objVehicleLogs.VehicleId) + ",VehicleIntime='" + objVehicleLogs.VehicleIntime.ToString("yyyy-MM-dd HH:mm:ss") + "',VehicleOutTime='" + objVehicleLogs.VehicleOutTime.ToString("yyyy-MM-dd HH:mm:ss") + "',MaterialCarriedInside=?,GateNumber=?,PurposeOfEntry=?,ConcernPerson=" + CStr(objVehicleLogs.EmployeeId) + ",Status=?,BadgeValidity=?,BadgeRemarks=? where VehicleLogId= " + CStr(objVehicleLogs.VehicleLogId)
                    oleDbCommand = New OleDbCommand(Query)
                    oleDbCommand.Parameters.AddWithValue("@MaterialCarriedInside", Trim(objVehicleLogs.MaterialCarriedInside))
                    oleDbCommand.Parameters.AddWithValue("@GateNumber", Trim(objVehicleLogs.GateNumber))
                    oleDbCommand.Parameters.AddWithValue("@PurposeOfEntry", Trim(objVehicleLogs.Purpose))
                    oleDbCommand.Parameters.AddWithValue("@Status", Trim(objVehicleLogs.Status))
                    oleDbCommand.Parameters.AddWithValue("@BadgeValidity", Trim(objVehicleLogs.BadgeValidity))
                    oleDbCommand.Parameters.AddWithValue("@BadgeRemarks", Trim(objVehicleLogs.BadgeRemarks))
                    MyExecuteNonQuery(oleDbCommand)
                Catch ex As Exception
                    objError.Message = ex.Message
                Finally
                    Call UnloadDB()
                End Try
            End If
        End Sub


        ''' <summary>
        ''' VehicleLogId is passed ByRef but is never modified; the row is matched only by this id,
        ''' which is appended to the statement text.
        ''' </summary>
        Public Shared Sub DeleteVehicleLogById(ByRef VehicleLogId As Integer, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim oleDbCommand As OleDbCommand
                oleDbCommand = New OleDbCommand("Delete From VehicleLogs  where VehicleLogId= " + CStr(VehicleLogId))
                MyExecuteNonQuery(oleDbCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub

    End Class

End Namespace
