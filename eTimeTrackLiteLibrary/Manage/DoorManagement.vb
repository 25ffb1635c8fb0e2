' Reads, validates and saves door settings kept in the ControllerDoors table, touching only rows
' whose RecordStatus is 1. GetDoorDetailsById fills a caller-supplied Door from one row,
' GetDoorListByControllerId appends id and name pairs for a controller's doors, and UpdateDoor
' runs ValidateDoor before it writes anything. The data routines open the shared connection
' through setupDB and catch exceptions, putting the message into the caller's ErrorObj instead of
' throwing. ValidateDoor returns its message directly, and an empty string means the door passed.
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions

Namespace Manage
Public Class DoorManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' Looks up the door by the ControllerDoorId already set on objDoor and copies that row's
    ''' settings back into the same object. If no active row matches, objDoor is left as it was and
    ''' objError is not touched.
    ''' </summary>
    Public Shared Sub GetDoorDetailsById(ByRef objDoor As Door, ByRef objError As ErrorObj)
        Try
            Call setupDB()
            Dim objCmd As New OleDbCommand
            Dim objRdr As OleDbDataReader
            objCmd.CommandText = "select * from ControllerDoors where ControllerDoorId= " & objDoor.ControllerDoorId & " and RecordStatus=1 "
            objRdr = MyExecuteReader(objCmd)
            ' Only the first matching row is read. A null column makes a conversion throw, which
            ' is caught below after the earlier fields have already been assigned.
            If objRdr.Read Then
                objDoor.LockDriveDuration = CInt(objRdr("LockDriveDuration"))
                objDoor.PunchInterval = CInt(objRdr("PunchInterval"))
                objDoor.NormalOpenTimeZoneId = CInt(objRdr("NormalOpenTimeZoneId"))
                objDoor.ValidTimeZoneId = CInt(objRdr("ValidTimeZoneId"))
                objDoor.VerifyMode = CStr(objRdr("VerifyMode"))
                objDoor.SensorType = CStr(objRdr("SensorType"))
                objDoor.DuressPassword = CInt(objRdr("DuressPassword"))
                objDoor.EmergencyPassword = CInt(objRdr("EmergencyPassword"))
                objDoor.CurrentPanel = CInt(objRdr("CurrentPanel"))
                objDoor.AllPanel = CInt(objRdr("AllPanel"))
                objDoor.DoorStatusDelay = CInt(objRdr("DoorStatusDelay"))
                objDoor.CloseAndReverseLock = CInt(objRdr("CloseAndReverseLock"))
                objDoor.DoorNumber = CStr(objRdr("DoorNumber"))
                objDoor.IsAttendance = objRdr("IsAttendance")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' How many rows change depends on the panel flags. When both flags are set, or only AllPanel
    ''' is set, every active door is updated. When only CurrentPanel is set, the active doors of
    ''' objDoor.ControllerId are updated. When neither is set, only this door is updated.
    ''' </summary>
    Public Shared Sub UpdateDoor(ByRef objDoor As Door, ByRef objError As ErrorObj)
        ' Validation runs before any connection is opened, so a failed check returns with its
        ' message and nothing is written.
        objError.Message = ValidateDoor(objDoor)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            Call setupDB()
            Dim objCmd As New OleDbCommand
            If objDoor.CurrentPanel And objDoor.AllPanel Then
                objCmd.CommandText = "Update ControllerDoors set SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & Val(objDoor.DuressPassword) & "',EmergencyPassword='" & Val(objDoor.EmergencyPassword) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & ", IsAttendance=" & CInt(objDoor.IsAttendance) & " where  RecordStatus=1"
            ElseIf objDoor.AllPanel Then
                objCmd.CommandText = "Update ControllerDoors set SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & Val(objDoor.DuressPassword) & "',EmergencyPassword='" & Val(objDoor.EmergencyPassword) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & " , IsAttendance=" & CInt(objDoor.IsAttendance) & " where  RecordStatus=1"
            ElseIf objDoor.CurrentPanel Then
                objCmd.CommandText = "Update ControllerDoors set SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & Val(objDoor.DuressPassword) & "',EmergencyPassword='" & Val(objDoor.EmergencyPassword) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & " , IsAttendance=" & CInt(objDoor.IsAttendance) & "  where ControllerId=  " & objDoor.ControllerId & "  and RecordStatus=1"
            Else
                ' DoorName is set only in this single-door branch. The broader updates copy
                ' settings across many doors but leave each door's name alone, which keeps names
                ' unique as ValidateDoor requires.
                objCmd.CommandText = "Update ControllerDoors set DoorName=?,SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & Val(objDoor.DuressPassword) & "',EmergencyPassword='" & Val(objDoor.EmergencyPassword) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & " , IsAttendance=" & CInt(objDoor.IsAttendance) & "  where ControllerDoorId=  " & objDoor.ControllerDoorId & " and RecordStatus=1"
                ' OleDb binds ? placeholders by position, not by name. DoorName must therefore be
                ' added before SensorType and VerifyMode to match the placeholder order in this
                ' statement.
                objCmd.Parameters.AddWithValue("@DoorName", Trim(objDoor.DoorName))
            End If
            ' A Nothing sensor type is sent as an empty string rather than as a null value.
            objCmd.Parameters.AddWithValue("@SensorType", If(objDoor.SensorType, ""))
            objCmd.Parameters.AddWithValue("@VerifyMode", Trim(objDoor.VerifyMode))
            MyExecuteNonQuery(objCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one RecordList per active door of the controller to the caller's list, sorted by
    ''' door name. Entries already in objArrDoor are kept, and each door id is stored as text.
    ''' </summary>
    Public Shared Sub GetDoorListByControllerId(ByVal ControllerId As Integer, ByRef objArrDoor As ArrayList, ByRef objError As ErrorObj)
        Try
            Call setupDB()
            Dim objCmd As New OleDbCommand
            Dim objRdr As OleDbDataReader
            Dim objList As RecordList
            objCmd.CommandText = "Select ControllerDoorId,DoorName from ControllerDoors where ControllerId=" & ControllerId & " and RecordStatus=1 order by DoorName"
            objRdr = MyExecuteReader(objCmd)
            Do While objRdr.Read
                objList = New RecordList
                objList.Id = CStr(objRdr("ControllerDoorId"))
                objList.Name = CStr(objRdr("DoorName"))
                objArrDoor.Add(objList)
                objList = Nothing
            Loop
            objRdr.Close()
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order and the message for the first failure is returned, so a
    ''' caller sees one problem at a time.
    ''' </summary>
    Public Shared Function ValidateDoor(ByVal objDoor As Door) As String
        If Trim(objDoor.DoorName) = "" Then
            Return "Please enter Door Name."
        ElseIf Len(objDoor.DoorName) > 50 Then
            Return "Please enter Door Name with in 50 characters."
        ElseIf objDoor.ValidTimeZoneId = 0 Then
            Return "Please Select Timezone."
        ElseIf Trim(objDoor.PunchInterval) = "" Then
            Return "Please enter Punch Interval."
        ElseIf Not ValidateInteger(objDoor.PunchInterval) Then
            Return "Please enter Punch Interval as numeric value."
        ElseIf Trim(objDoor.LockDriveDuration) = "" Then
            Return "Please enter Lock Drive Duration."
        ElseIf Not ValidateInteger(objDoor.LockDriveDuration) Then
            Return "Please enter Lock Drive Duration as numeric value."
        ElseIf Not ValidateInteger(objDoor.LockDriveDuration) Then
            Return "Please enter Lock Drive Duration as numeric value."
        Else
            ' The duress and emergency passwords are optional, and an empty value skips the
            ' numeric check.
            If objDoor.DuressPassword <> "" Then
                If Not ValidateInteger(objDoor.DuressPassword) Then
                    Return "Please enter Duress Password as numeric value."
                End If
            End If
            If objDoor.EmergencyPassword <> "" Then
                If Not ValidateInteger(objDoor.EmergencyPassword) Then
                    Return "Please enter Emergency Password as numeric value."
                End If
            End If
            If Not ValidateInteger(objDoor.DoorStatusDelay) Then
                Return "Please enter Door Status Delay as numeric value."
            Else
                ' When a sensor is fitted, the status delay must be strictly longer than the lock
                ' drive time. For example, a lock time of 5 with a delay of 5 is rejected, while a
                ' lock time of 5 with a delay of 6 passes. A SensorType of exactly "None" skips
                ' this comparison.
                If objDoor.SensorType <> "None" Then
                    If objDoor.LockDriveDuration >= objDoor.DoorStatusDelay Then
                        Return "The door sensor delay must be longer than the lock driving duration."
                    End If
                End If
                ' Lock drive time and status delay may be at most 254 seconds, and the punch
                ' interval at most 10 seconds.
                If objDoor.LockDriveDuration > 254 Then
                    Return "The range of Lock Driving Duration is 0-254(second)."
                ElseIf objDoor.PunchInterval > 10 Then
                    Return "The card punch interval must range from 0s to 10(second)."
                ElseIf objDoor.DoorStatusDelay > 254 Then
                    Return "The range of Door Status Delay is 0-254(second)."
                Else
                    Try
                        Call setupDB()
                        ' Searches for another active door with the same name. Excluding the
                        ' door's own ControllerDoorId lets an existing door be saved again under
                        ' its unchanged name.
                        Dim sSql As String = "Select ControllerDoorId From ControllerDoors where (DoorName=?) and ControllerDoorId <>" & objDoor.ControllerDoorId & " and  RecordStatus = 1"
                        Dim objCmd As OleDbCommand
                        Dim objRdr As OleDbDataReader
                        objCmd = New OleDbCommand(sSql)
                        objCmd.Parameters.AddWithValue("@DoorName", objDoor.DoorName)
                        objRdr = MyExecuteReader(objCmd)
                        If objRdr.Read Then
                            ' A Return inside the Try block still runs the Finally block, so the
                            ' connection is unloaded on this path as well as on the exception
                            ' path.
                            Return "Door Name already exists."
                        End If
                    Catch ex As Exception
                        ' A database error is passed back as the validation message, so UpdateDoor
                        ' treats it as a failed check and skips the write.
                        Return ex.Message
                    Finally
                        Call UnloadDB()
                    End Try
                End If
            End If
        End If
        Return ""
    End Function
End Class
End Namespace
