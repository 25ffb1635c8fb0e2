' Manages shift groups stored in the ShiftGroups table, along with their links to shifts in
' ShiftGroupShifts. The group itself holds a full name and a short name, and each link row pairs a
' ShiftGroupId with a ShiftId. Every public method reports failure the same way: it writes text
' into objError.Message, and an empty message means success. Add and Update run ValidateShiftGroup
' before they touch the database, so a rejected group never opens a connection. Each database
' method calls setupDB first and UnloadDB(False) in its Finally block, so the connection is
' released even after an exception.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.DBConnection
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Namespace Manage
Public Class ShiftGroupManagement
    Inherits DatabaseConnection
#Region "Add and Update"

    ''' <summary>
    ''' Inserts the group and reads back its new Id, then writes one link row for each entry in
    ''' ShiftList. If any statement throws, the rows written before it stay in place and the
    ''' exception text becomes the error message.
    ''' </summary>
    Public Shared Sub AddShiftGroup(ByRef objShiftGroup As ShiftGroup, ByRef objError As ErrorObj)

        ' Validation returns only the first problem it finds, and returning early here means no
        ' connection is opened.
        objError.Message = ValidateShiftGroup(objShiftGroup)

        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()
            Dim dr As OleDbDataReader
            Dim oleCmd As OleDbCommand

            oleCmd = New OleDbCommand("Insert into ShiftGroups(ShiftGroupFName,ShiftGroupSName) values(?,?)")
            oleCmd.Parameters.AddWithValue("@ShiftGroupFName", Trim(objShiftGroup.ShiftGroupFName))
            oleCmd.Parameters.AddWithValue("@ShiftGroupSName", Trim(objShiftGroup.ShiftGroupSName))
            MyExecuteNonQuery(oleCmd)

            ' The new Id is taken as the largest ShiftGroupId in the table and written back into
            ' the caller's object through ByRef.
            oleCmd = New OleDbCommand("Select max(ShiftGroupId) From ShiftGroups")
            dr = MyExecuteReader(oleCmd)
            If dr.Read = True Then
                objShiftGroup.ShiftGroupId = CInt(dr(0))
            End If
            ' Clears any link rows already recorded under this Id before the shift list is
            ' inserted.
            oleCmd = New OleDbCommand("Delete from ShiftGroupShifts where ShiftGroupId=" & objShiftGroup.ShiftGroupId & "")
            MyExecuteNonQuery(oleCmd)

            Dim i As Integer = 0
            While objShiftGroup.ShiftList.Count > i
                ' Each ShiftList item is cast to RecordList and its Id is stored as the ShiftId,
                ' so an item of any other type throws here.
                oleCmd = New OleDbCommand("insert into ShiftGroupShifts(ShiftGroupId,ShiftId) values(" & objShiftGroup.ShiftGroupId & "," & CType(objShiftGroup.ShiftList.Item(i), RecordList).Id & ")")
                MyExecuteNonQuery(oleCmd)
                i += 1
            End While

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites both names, then replaces the whole shift list by deleting every link row for the
    ''' group and inserting the current ShiftList. The group is matched by ShiftGroupId, so that Id
    ''' must already be set.
    ''' </summary>
    Public Shared Sub UpdateShiftGroup(ByRef objShiftGroup As ShiftGroup, ByRef objError As ErrorObj)

        objError.Message = ValidateShiftGroup(objShiftGroup)

        If objError.Message <> "" Then
            Exit Sub
        End If

        Dim oleCmd As OleDbCommand
        Try

            setupDB()
            oleCmd = New OleDbCommand("Update  ShiftGroups set ShiftGroupFName=?,ShiftGroupSName=? where ShiftGroupId=  " & objShiftGroup.ShiftGroupId & "")
            oleCmd.Parameters.AddWithValue("@ShiftGroupFName", Trim(objShiftGroup.ShiftGroupFName))
            ' Unlike AddShiftGroup, the short name is stored exactly as given, without trimming.
            oleCmd.Parameters.AddWithValue("@ShiftGroupSName", objShiftGroup.ShiftGroupSName)
            MyExecuteNonQuery(oleCmd)
            oleCmd = New OleDbCommand("Delete from ShiftGroupShifts  where ShiftGroupId=" & objShiftGroup.ShiftGroupId & "")
            MyExecuteNonQuery(oleCmd)
            Dim i As Integer = 0
            While objShiftGroup.ShiftList.Count > i
                oleCmd = New OleDbCommand("insert into ShiftGroupShifts(ShiftGroupId,ShiftId) values(" & objShiftGroup.ShiftGroupId & "," & CType(objShiftGroup.ShiftList.Item(i), RecordList).Id & ")")
                MyExecuteNonQuery(oleCmd)
                i += 1
            End While

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure. For example, a full name of "   "
    ''' trims to "" and returns the name prompt before any other check runs.
    ''' </summary>
    Public Shared Function ValidateShiftGroup(ByVal objShiftGroup As ShiftGroup) As String
        If Trim(objShiftGroup.ShiftGroupFName) = "" Then
            Return "Please enter Shift Group Name."
        End If

        ' Length is measured on the untrimmed text, so 250 characters pass and 251 fail.
        If Len(objShiftGroup.ShiftGroupFName) > 250 Then
            Return "Please enter Shift Group Name with less than 250 characters."
        End If

        If CommonFunctions.CheckSpecialCharacters(objShiftGroup.ShiftGroupFName) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        If Trim(objShiftGroup.ShiftGroupSName) = "" Then
            Return "Please enter Shift Short Name."
        End If
        If Len(objShiftGroup.ShiftGroupSName) > 250 Then
            Return "Please enter Shift Short Name with less than 250 characters."
        End If

        If CommonFunctions.CheckSpecialCharacters(objShiftGroup.ShiftGroupSName) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If
        ' An empty ShiftList is rejected, so a group that passes validation has at least one shift
        ' to link.
        If objShiftGroup.ShiftList.Count = 0 Then
            Return "Please Select atleast one Shift."
        End If

        Return ""
    End Function


    ''' <summary>
    ''' Deletes the group row first and then its link rows. If the first delete throws, the link
    ''' rows are left untouched.
    ''' </summary>
    Public Shared Sub DeleteShiftGroup(ByRef ShiftGroupId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim oleCmd As OleDbCommand
            oleCmd = New OleDbCommand("Delete  From ShiftGroups where ShiftGroupId= " & ShiftGroupId & "")
            MyExecuteNonQuery(oleCmd)


            oleCmd = New OleDbCommand("Delete from ShiftGroupShifts  where ShiftGroupId=" & ShiftGroupId & "")
            MyExecuteNonQuery(oleCmd)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

#End Region

#Region "Retrival functions"

    ''' <summary>
    ''' Fills in the names for objShiftGroup.ShiftGroupId and then loads its shift list.
    ''' </summary>
    Public Shared Sub GetShiftGroupDetailsById(ByRef objShiftGroup As ShiftGroup, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim oleCmd As New OleDbCommand
            Dim dr As OleDbDataReader

            oleCmd.CommandText = "select * from ShiftGroups where ShiftGroupId= " & objShiftGroup.ShiftGroupId & ""
            dr = MyExecuteReader(oleCmd)
            ' When no row matches the Id, the names keep whatever values they had, and the shift
            ' list is still reloaded.
            If dr.Read Then
                objShiftGroup.ShiftGroupFName = CStr(dr("ShiftGroupFName"))
                objShiftGroup.ShiftGroupSName = CStr(dr("ShiftGroupSName"))
            End If
            ' The reader is closed before the nested call below runs a query of its own.
            dr.Close()
            GetShiftListByShiftGroupId(objShiftGroup, objError)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try


    End Sub

    ''' <summary>
    ''' Replaces the caller's DataView with the default view of the first result table, with rows
    ''' sorted by short name.
    ''' </summary>
    Public Shared Sub GetShiftGroupList(ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim oleCmd As New OleDbCommand
            Dim MyDataSet As DataSet

            oleCmd.CommandText = "select * from ShiftGroups order by ShiftGroupSName"
            MyDataSet = New DataSet
            MyFill(oleCmd, MyDataSet)
            ObjDataview = MyDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Loads the ShiftId values linked to the group into ShiftList as plain Integers, not
    ''' RecordList items.
    ''' </summary>
    Public Shared Sub GetShiftListByShiftGroupId(ByRef objShiftGroup As ShiftGroup, ByRef objErrorObj As ErrorObj)

        Try
            ' ShiftList is replaced before the query runs, so on failure it is left empty or only
            ' partly filled.
            objShiftGroup.ShiftList = New ArrayList
            setupDB()

            Dim dr As OleDbDataReader
            Dim cmd As OleDbCommand = New OleDbCommand("Select ShiftId From ShiftGroupShifts where ShiftGroupId =" & objShiftGroup.ShiftGroupId)
            dr = MyExecuteReader(cmd)
            While dr.Read
                objShiftGroup.ShiftList.Add(CInt(dr(0)))
            End While
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one RecordList per group, holding its Id and short name and sorted by short name, to
    ''' the caller's list.
    ''' </summary>
    Public Shared Sub GetShiftGroupNamesList(ByRef objShiftGroupList As ArrayList, ByRef objError As ErrorObj)

        Try

            setupDB()

            Dim dr As OleDbDataReader
            Dim oleCmd As New OleDbCommand
            Dim objRecord As RecordList

            oleCmd.CommandType = CommandType.Text
            oleCmd.CommandText = "select * from ShiftGroups order by ShiftGroupSName"
            dr = MyExecuteReader(oleCmd)
            While dr.Read
                objRecord = New RecordList
                objRecord.Id = CInt(dr("ShiftGroupId"))
                objRecord.Name = CStr(dr("ShiftGroupSName"))
                ' Entries are appended, so anything already in the caller's list stays ahead of
                ' them.
                objShiftGroupList.Add(objRecord)
                objRecord = Nothing
            End While

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

#End Region

End Class
End Namespace
