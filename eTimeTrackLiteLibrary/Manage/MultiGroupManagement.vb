' Maintains multi groups and their employee members in the MultiGroups and MultiGroupMembers
' tables, and checks groups against MultiCardCombinations rows that refer to them by id. The class
' does not inherit the connection class; it calls DatabaseConnection's shared setupDB, query
' helpers and UnloadDB, releasing the connection in each Finally. Group writes pass through
' ValidateMultiGroup. A group delete is refused while IsMultiGroupExist finds an active
' combination using it. Deleting a group or a member only clears RecordStatus, which the reads
' filter on. Errors come back as text in objError.Message or a returned string instead of as
' exceptions.
Imports System.Linq
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Common
Imports eTimeTrackLiteLibrary.Data
Namespace Manage
Public Class MultiGroupManagement


    ''' <summary>
    ''' Returns all active groups ordered by name as the default view of a freshly filled table. On
    ''' error, objdataView is left as passed in.
    ''' </summary>
    Public Shared Sub GetMultiGroups(ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Try

            DatabaseConnection.setupDB()
            Dim myCmd As New OleDbCommand
            myCmd.CommandText = "select * from MultiGroups  where  RecordStatus=1 order by MultiGroupName"

            Dim objDataSet As New DataSet
            DatabaseConnection.MyFill(myCmd, objDataSet)
            objdataView = objDataSet.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Validates, inserts the group as active with a trimmed name and the description as given,
    ''' then reads the largest MultiGroupId back into the object as its new key.
    ''' </summary>
    Public Shared Sub AddMultiGroup(ByRef objMultiGroup As MultiGroup, ByRef objError As ErrorObj)
        objError.Message = ValidateMultiGroup(objMultiGroup)

        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            DatabaseConnection.setupDB()
            Dim rdr As OleDbDataReader

            Dim myenrollcmd As New OleDbCommand("Insert into MultiGroups(MultiGroupName,Description,RecordStatus) values('" & Replace(Trim(objMultiGroup.MultiGroupName), "'", "''") & "','" & Replace(objMultiGroup.Description, "'", "''") & "',1)")
            DatabaseConnection.MyExecuteNonQuery(myenrollcmd)

            Dim mycmd As New OleDbCommand("Select max(MultiGroupId) From MultiGroups")
            rdr = DatabaseConnection.MyExecuteReader(mycmd)

            If rdr.Read() Then
                objMultiGroup.MultiGroupId = rdr(0)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same validation as Add, then rewrites the name and description of the row with this
    ''' id without checking its RecordStatus.
    ''' </summary>
    Public Shared Sub UpdateMultiGroup(ByRef objMultiGroup As MultiGroup, ByRef objError As ErrorObj)
        objError.Message = ValidateMultiGroup(objMultiGroup)

        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            DatabaseConnection.setupDB()
            Dim MyCmd As OleDbCommand

            MyCmd = New OleDbCommand("Update MultiGroups set MultiGroupName='" & Replace(Trim(objMultiGroup.MultiGroupName), "'", "''") & "',Description='" & Replace(objMultiGroup.Description, "'", "''") & "' where MultiGroupId=  " & objMultiGroup.MultiGroupId & "")

            DatabaseConnection.MyExecuteNonQuery(MyCmd)


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a message when any active combination holds this group id in any of its five group
    ''' slots, the exception text if the query fails, and an empty string only when the query
    ''' succeeds and finds no such combination. For example, group 7 stored in Group3 of an active
    ''' combination blocks deletion.
    ''' </summary>
    Public Shared Function IsMultiGroupExist(ByVal MultiGroupId As Integer) As String
        Try

            DatabaseConnection.setupDB()
            Dim myrdr As OleDbDataReader
            Dim mycmd As OleDbCommand
            mycmd = New OleDbCommand("Select MultiCardCombinationId From MultiCardCombinations where (Group1=" & MultiGroupId & " or  Group2=" & MultiGroupId & " or Group3=" & MultiGroupId & " or Group4=" & MultiGroupId & " or Group5=" & MultiGroupId & ") and  MultiCardCombinations.RecordStatus = 1")
            myrdr = DatabaseConnection.MyExecuteReader(mycmd)

            If myrdr.Read() Then
                IsMultiGroupExist = "MultiGroup  exists in Multi Card Combinations."
                Exit Function
            End If
        Catch ex As Exception
            IsMultiGroupExist = ex.Message
            Exit Function
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
        IsMultiGroupExist = ""
    End Function

    ''' <summary>
    ''' The reference check runs before the connection is opened, because IsMultiGroupExist opens
    ''' and unloads the connection itself. A non-empty result stops the delete with that message.
    ''' </summary>
    Public Shared Sub DeleteMultiGroup(ByRef MultiGroupId As Integer, ByRef objError As ErrorObj)
        Try
            objError.Message = IsMultiGroupExist(MultiGroupId)
            If objError.Message <> "" Then
                Exit Sub
            End If
            DatabaseConnection.setupDB()
            Dim mycmd As OleDbCommand
            ' Soft-deletes the group and prefixes its name with del_. The rows stay in the table
            ' but drop out of every read that filters on RecordStatus 1.
            mycmd = New OleDbCommand("Update MultiGroups set RecordStatus=0, MultiGroupName= 'del_'+ MultiGroupName   where MultiGroupId= " & MultiGroupId & "")
            DatabaseConnection.MyExecuteNonQuery(mycmd)

            Dim mycmd1 As OleDbCommand
            ' Deactivates every membership of the deleted group. Because AddMultiGroupMembers only
            ' counts active memberships, these employees can then be added to another group.
            mycmd1 = New OleDbCommand("Update MultiGroupMembers set RecordStatus=0   where MultiGroupId= " & MultiGroupId & "")
            DatabaseConnection.MyExecuteNonQuery(mycmd1)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the name and description of the active group with this id into the object. If no
    ''' active row matches, the object is unchanged and objError is not set.
    ''' </summary>
    Public Shared Sub GetMultiGroupDetailsById(ByRef objMultiGroup As MultiGroup, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim myCmd As New OleDbCommand
            myCmd.CommandText = "select * from MultiGroups where MultiGroupId= " & objMultiGroup.MultiGroupId & " and RecordStatus=1 "
            Dim rdr As OleDbDataReader
            rdr = DatabaseConnection.MyExecuteReader(myCmd)
            If (rdr.Read) Then
                objMultiGroup.MultiGroupName = rdr("MultiGroupName")
                objMultiGroup.Description = rdr("Description")
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string when the group may be saved, otherwise the first broken rule:
    ''' non-blank name, name at most 50 characters counting untrimmed spaces, description at most
    ''' 250 characters, and no other active group with the same trimmed name. The group's own id is
    ''' excluded, so an update that keeps its name passes.
    ''' </summary>
    Public Shared Function ValidateMultiGroup(ByVal objMultiGroup As MultiGroup) As String
        ValidateMultiGroup = ""

        If Trim(objMultiGroup.MultiGroupName) = "" Then
            ValidateMultiGroup = "Please enter MultiGroup Name."
            Exit Function
        End If

        If Len(objMultiGroup.MultiGroupName) > 50 Then
            ValidateMultiGroup = "Please enter MultiGroup Name with less than 50 characters."
            Exit Function
        End If
        If Len(objMultiGroup.Description) > 250 Then
            ValidateMultiGroup = "Please enter MultiGroup Description with less than 250 characters."
            Exit Function
        End If
        Try
            DatabaseConnection.setupDB()
            Dim rdr As OleDbDataReader
            Dim mycmd As New OleDbCommand("Select MultiGroupId From MultiGroups where MultiGroupName='" & Replace(Trim(objMultiGroup.MultiGroupName), "'", "''") & "'  and MultiGroupId <>" & objMultiGroup.MultiGroupId & " and  RecordStatus = 1")
            rdr = DatabaseConnection.MyExecuteReader(mycmd)
            If rdr.Read() Then
                ValidateMultiGroup = "Multi Group already exists."
                Exit Function
            End If
        Catch ex As Exception
            ' A query failure becomes the validation message, so Add and Update stop without
            ' writing.
            ValidateMultiGroup = ex.Message
            Exit Function
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try

        ValidateMultiGroup = ""
    End Function

    ''' <summary>
    ''' Walks EmplyeeIdList by index and runs two lookups for each Employee. An employee already
    ''' active in a different group is skipped, and so is one already active in this group. Only
    ''' employees that pass both checks get an active membership row. A conflict does not stop the
    ''' loop. Message is assigned only on a conflict, so it holds the last conflict's text, or the
    ''' caller's value if every employee was inserted. For example, with A active in another group
    ''' and B free, Message reports A and B is still inserted.
    ''' </summary>
    Public Shared Sub AddMultiGroupMembers(ByRef objMultiGroup As MultiGroup, ByRef Message As String, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim i As Integer
            i = 0
            While i < objMultiGroup.EmplyeeIdList.Count
                Dim rdr As OleDbDataReader
                ' An employee may belong to only one active group, so any active row for another
                ' group blocks the insert.
                Dim mycmd As New OleDbCommand("Select EmployeeId From MultiGroupMembers where MultiGroupId<>" & objMultiGroup.MultiGroupId & " and  EmployeeId=" & CType(objMultiGroup.EmplyeeIdList(i), Employee).EmployeeId & " and  RecordStatus = 1")
                rdr = DatabaseConnection.MyExecuteReader(mycmd)
                If rdr.Read = False Then
                    ' Prevents a second active membership row for the same employee in this group.
                    Dim mycmd1 As New OleDbCommand("Select EmployeeId From MultiGroupMembers where MultiGroupId=" & objMultiGroup.MultiGroupId & " and  EmployeeId=" & CType(objMultiGroup.EmplyeeIdList(i), Employee).EmployeeId & " and  RecordStatus = 1")
                    Dim rdr1 As OleDbDataReader
                    rdr1 = DatabaseConnection.MyExecuteReader(mycmd1)
                    If rdr1.Read = False Then
                        Dim myenrollcmd As New OleDbCommand("Insert into MultiGroupMembers(MultiGroupId,EmployeeId,RecordStatus) values('" & objMultiGroup.MultiGroupId & "','" & CType(objMultiGroup.EmplyeeIdList(i), Employee).EmployeeId & "',1)")
                        DatabaseConnection.MyExecuteNonQuery(myenrollcmd)
                    Else
                        Message = "Employee exists to this Multi Group "
                    End If

                Else
                    Message = "Multi Group Already assigned to some employee."
                End If
                i = i + 1
            End While
        Catch ex As Exception
            ' An exception ends the loop, so employees earlier in the list keep the rows already
            ' inserted and later ones are not processed.
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the active members of one active group with employee, department, category and
    ''' company columns. Inner joins on Departments, Categories and Companies drop any member whose
    ''' employee row or any of those referenced rows is absent.
    ''' </summary>
    Public Shared Sub GetMultiGroupMembers(ByVal MultiGroupId As Integer, ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Try

            DatabaseConnection.setupDB()
            Dim myCmd As New OleDbCommand
            myCmd.CommandText = "SELECT MultiGroupMembers.MultiGroupMemberId, MultiGroupMembers.MultigroupId, MultiGroupMembers.EmployeeId, MultiGroups.MultiGroupName, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.EmployeeRFIDNumber, Employees.EmployeeCodeInDevice, Employees.DOJ,Employees.DOR,Employees.DepartmentId, Employees.CompanyId, Employees.CategoryId, Departments.DepartmentSName, Categories.CategorySName, Companies.CompanySName FROM ((Departments INNER JOIN ((MultiGroups INNER JOIN MultiGroupMembers ON MultiGroups.MultiGroupId = MultiGroupMembers.MultigroupId) INNER JOIN Employees ON MultiGroupMembers.EmployeeId = Employees.EmployeeId) ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId where MultiGroupMembers.RecordStatus = 1 And MultiGroups.RecordStatus = 1 And MultiGroupMembers.MultiGroupId = " & MultiGroupId & ""
            Dim objDataSet As New DataSet
            DatabaseConnection.MyFill(myCmd, objDataSet)
            objdataView = objDataSet.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Deactivates one employee's membership in one group, which frees that employee for
    ''' AddMultiGroupMembers in any group. If no membership matches, nothing changes and no error is
    ''' reported.
    ''' </summary>
    Public Shared Sub DeleteMultiGroupMembers(ByRef MultiGroupId As Integer, ByVal EmployeeId As Integer, ByRef objError As ErrorObj)
        Try

            DatabaseConnection.setupDB()
            Dim mycmd As OleDbCommand
            mycmd = New OleDbCommand("Update MultiGroupMembers set RecordStatus=0   where EmployeeId =" & EmployeeId & " and MultigroupId= " & MultiGroupId & "")
            DatabaseConnection.MyExecuteNonQuery(mycmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB(False)
        End Try
    End Sub
End Class
End Namespace
