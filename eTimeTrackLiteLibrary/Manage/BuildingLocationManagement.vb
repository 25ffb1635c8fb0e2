Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
    ''' <summary>
    ''' Shared routines for BuildingLocations rows, which form a tree through the ParentId column;
    ''' deletion only sets RecordStatus to 0, and every read here considers only rows with
    ''' RecordStatus = 1.
    ''' </summary>
    Public Class BuildingLocationManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Returns an empty string when the location passes every check, otherwise the first
        ''' message found: non-blank name, name length, description length, a saved location not
        ''' being its own parent, and no other active location with the same name.
        ''' </summary>
        Public Shared Function ValidateBuildingLocation(ByVal objBuildingLocation As BuildingLocation) As String
            If Trim(objBuildingLocation.BuildingLocationName) = "" Then
                Return "Please enter Building Location Name."
            ElseIf Len(objBuildingLocation.BuildingLocationName) > 50 Then
                Return "Please enter Building Location Name with less than 50 characters."
            ElseIf Len(objBuildingLocation.Description) > 250 Then
                Return "Please enter Description with less than 250 characters."
            ElseIf objBuildingLocation.BuildingLocationId <> 0 Then
                If objBuildingLocation.BuildingLocationId = objBuildingLocation.ParentBuildingLocationId Then
                    Return " Building location and Parent Building location should not be same."
                End If
            End If

            Try
                setupDB()
                ' Excluding the location's own id lets an update keep its current name; for a new
                ' location with id 0 it is compared with every active row, using the untrimmed
                ' name.
                Dim objOleDbCommand As New OleDbCommand("Select BuildingLocationId From BuildingLocations where BuildingLocationName='" & Replace(objBuildingLocation.BuildingLocationName, "'", "''") & "' and BuildingLocationId <> " & CStr(objBuildingLocation.BuildingLocationId) & " and  RecordStatus = 1")
                Dim objOleDbDataReader As OleDbDataReader = MyExecuteReader(objOleDbCommand)
                If objOleDbDataReader.Read Then
                    Return "Building Location already exists."
                End If
            Catch ex As Exception
                ' A database error comes back as the validation message, so Add and Update stop
                ' without writing.
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns the active locations ordered by name as the default view of the first table
        ''' filled.
        ''' </summary>
        Public Shared Sub GetBuildingLocationDetails(ByRef objdataView As DataView, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objOleDbCommand As New OleDbCommand
                objOleDbCommand.CommandText = "select * from BuildingLocations  where  RecordStatus=1 order by BuildingLocationName "
                Dim objDataSet As New DataSet
                MyFill(objOleDbCommand, objDataSet)
                objdataView = objDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Validates, inserts an active row, then takes the largest BuildingLocationId in the table
        ''' as the new row's id and writes it back into objBuildingLocation.
        ''' </summary>
        Public Shared Sub AddBuildingLocation(ByRef objBuildingLocation As BuildingLocation, ByRef objError As ErrorObj)
            objError.Message = ValidateBuildingLocation(objBuildingLocation)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                ' ParentId is written as a quoted string of the parent's id, the same text form
                ' that ValidateIsChildExists searches for.
                Dim objOleDbCommand   As New OleDbCommand("Insert into BuildingLocations(BuildingLocationName,Type" & _
                                                            ",ParentId,Description,RecordStatus) values('" & _
                                                            Replace(Trim(objBuildingLocation.BuildingLocationName), "'", "''") & _
                                                            "','" & Replace(objBuildingLocation.BuildingLocationType, "'", "''") & _
                                                            "','" & CStr(objBuildingLocation.ParentBuildingLocationId) & _
                                                            "','" & Replace(objBuildingLocation.Description, "'", "''") & "',1)")
                MyExecuteNonQuery(objOleDbCommand)
                objOleDbCommand = New OleDbCommand("Select max(BuildingLocationId) From BuildingLocations")
                Dim objOleDbDataReader As OleDbDataReader = MyExecuteReader(objOleDbCommand)
                If objOleDbDataReader.Read Then
                    objBuildingLocation.BuildingLocationId = objOleDbDataReader(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Runs the same validation, then rewrites name, type, description and parent by id; name
        ''' and description are trimmed here but the type is not, and RecordStatus is neither
        ''' checked nor changed.
        ''' </summary>
        Public Shared Sub UpdateBuildingLocation(ByRef objBuildingLocation As BuildingLocation, ByRef objError As ErrorObj)

            objError.Message = ValidateBuildingLocation(objBuildingLocation)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                Dim objOleDbcommand As New OleDbCommand("Update BuildingLocations set BuildingLocationName='" & Replace(Trim(objBuildingLocation.BuildingLocationName), "'", "''") & "',Type='" & Replace(objBuildingLocation.BuildingLocationType, "'", "''") & "',Description='" & Replace(Trim(objBuildingLocation.Description), "'", "''") & "',ParentId='" & CStr(objBuildingLocation.ParentBuildingLocationId) & "' where BuildingLocationId=  " & CStr(objBuildingLocation.BuildingLocationId) & "")
                MyExecuteNonQuery(objOleDbcommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the id already set on objBuildingLocation and fills the other fields only when
        ''' an active row is found; otherwise the object is left unchanged and no error is reported.
        ''' </summary>
        Public Shared Sub GetBuildingLocationDetailsById(ByRef objBuildingLocation As BuildingLocation, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim objOleDbCommand As New OleDbCommand
                objOleDbCommand.CommandText = "select * from BuildingLocations where BuildingLocationId= " & CStr(objBuildingLocation.BuildingLocationId) & " and RecordStatus=1 "
                Dim objOleDbDataReader As OleDbDataReader = MyExecuteReader(objOleDbCommand)
                If objOleDbDataReader.Read Then
                    objBuildingLocation.BuildingLocationName = objOleDbDataReader("BuildingLocationName")
                    objBuildingLocation.BuildingLocationType = objOleDbDataReader("Type")
                    objBuildingLocation.Description = objOleDbDataReader("Description")
                    ' ParentId is converted through CStr and then CInt, so text such as "12"
                    ' becomes 12; a null or non-numeric value raises an exception that ends up in
                    ' objError.
                    objBuildingLocation.ParentBuildingLocationId = CInt(CStr(objOleDbDataReader("ParentId")))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Refuses to delete while any active child points to this location; otherwise marks the
        ''' row inactive and prefixes its name with del_, so "Block A" becomes "del_Block A".
        ''' </summary>
        Public Shared Sub DeleteBuildingLocation(ByRef BuildingLocationId As Integer, ByRef objError As ErrorObj)
            Try
                objError.Message = ValidateIsChildExists(BuildingLocationId)
                If objError.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                Dim objOleDbCommand As New OleDbCommand("Update BuildingLocations set RecordStatus=0, BuildingLocationName= 'del_'+ BuildingLocationName   where BuildingLocationId= " & CStr(BuildingLocationId) & "")
                MyExecuteNonQuery(objOleDbCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns a message when any active row has this id as its ParentId, an exception message
        ''' if the query fails, and an empty string otherwise.
        ''' </summary>
        Public Shared Function ValidateIsChildExists(ByVal BuildingLocationId As Integer) As String
            Try
                setupDB()
                Dim objOleDbCommand As New OleDbCommand("Select ParentId From BuildingLocations where ParentId='" & CStr(BuildingLocationId) & "' and  RecordStatus = 1")
                Dim objOleDbDataReader As OleDbDataReader = MyExecuteReader(objOleDbCommand)
                If objOleDbDataReader.Read Then
                    Return "Child Building Location exists:You can't delete."
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Appends one RecordList holding Id and Name for each active location, in name order, to
        ''' the caller's list; entries already in the list are kept.
        ''' </summary>
        Public Shared Sub GetBuildingLocationList(ByRef objBuildingLocationList As ArrayList, ByVal objError As ErrorObj)
            Try
                setupDB()
                Dim objOleDbCommand As New OleDbCommand
                objOleDbCommand.CommandText = "select * from BuildingLocations  where  RecordStatus=1 order by BuildingLocationName "
                Dim objOleDbDataReader As OleDbDataReader = MyExecuteReader(objOleDbCommand)
                Dim objRecordList As RecordList

                While objOleDbDataReader.Read
                    objRecordList = New RecordList
                    objRecordList.Id = objOleDbDataReader("BuildingLocationId")
                    objRecordList.Name = objOleDbDataReader("BuildingLocationName")
                    objBuildingLocationList.Add(objRecordList)
                    objRecordList = Nothing
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

    End Class
End Namespace
