Namespace Manage
''' <summary>
''' Shared routines that read and write access groups, the doors each group allows and the employees
''' who belong to it. Every routine wraps its database work between setupDB and UnloadDB and reports
''' failure through objError.Message or a returned string instead of throwing. Removal is soft: rows
''' stay in place with RecordStatus set to 0, and every read filters on RecordStatus=1.
''' </summary>
Public Class AccessGroupManagement
    Inherits DatabaseConnection


    ''' <summary>
    ''' Fills objdataView with every active access group and the name of its time zone. The inner
    ''' join drops any group whose TimeZoneId has no TimeZones row. On failure objdataView keeps
    ''' whatever the caller passed in.
    ''' </summary>
    Public Shared Sub GetAccessGroups(ByRef objdataView As DataView, ByRef objError As Data.Common.ErrorObj)

        Dim Mycommand As OleDb.OleDbCommand
        Dim ds As DataSet
        Try
            setupDB()

            Mycommand = New OleDb.OleDbCommand()
            Mycommand.CommandText = "SELECT TimeZones.TimeZoneName, AccessGroups.TimeZoneId, AccessGroups.AccessGroupId, AccessGroups.AccessGroupName" _
            & " FROM TimeZones INNER JOIN AccessGroups ON TimeZones.TimeZoneId = AccessGroups.TimeZoneId where AccessGroups.RecordStatus=1"
            ds = New DataSet()
            MyFill(Mycommand, ds)
            ' The first table of the filled DataSet is the query result, and the caller gets its
            ' default view rather than the DataSet itself.
            objdataView = ds.Tables(0).DefaultView
        Catch ex As Exception
            ' Only the message text is kept, so callers must check objError.Message to tell an
            ' empty result from a failure.
            objError.Message = ex.Message
        Finally
            ' Placed in Finally so it runs after a successful fill and after an exception alike.
            UnloadDB()


        End Try
    End Sub

    ''' <summary>
    ''' Returns the active members of one active group together with their employee, department,
    ''' category and company details. An employee who lacks a matching department, category or
    ''' company row is dropped by the inner joins.
    ''' </summary>
    Public Shared Sub GetAccessGroupMembers(ByVal AccessGroupId As Integer, ByRef objdataView As DataView, ByRef objError As Data.Common.ErrorObj)

        Dim Mycommand As OleDb.OleDbCommand
        Dim ds As DataSet
        Try
            setupDB()

            Mycommand = New OleDb.OleDbCommand()
            Mycommand.CommandText = "SELECT  AccessGroupMembers.AccessGroupId, AccessGroupMembers.EmployeeId, AccessGroupMembers.RecordStatus, Employees.EmployeeName, Employees.EmployeeCode, Employees.NumericCode, Employees.StringCode, Employees.EmployeeRFIDNumber, " _
            & " Employees.EmployeeCodeInDevice,Employees.DOJ,Employees.DOR, Employees.DepartmentId, Departments.DepartmentSName, Categories.CategorySName, Categories.CategoryId, Companies.CompanyId, Companies.CompanySName" _
            & " FROM ((((AccessGroupMembers INNER JOIN AccessGroups ON AccessGroupMembers.AccessGroupId = AccessGroups.AccessGroupId) INNER JOIN Employees ON AccessGroupMembers.EmployeeId = Employees.EmployeeId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId " _
            & " where AccessGroupMembers.RecordStatus=1 and AccessGroups.RecordStatus=1 and AccessGroupMembers.AccessGroupId=" & AccessGroupId & ""

            ds = New DataSet()
            MyFill(Mycommand, ds)
            objdataView = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
          
        End Try




    End Sub

    ''' <summary>
    ''' Validates the group, inserts its row, reads back the new id into objAccessGroup (hence
    ''' ByRef), then inserts one AccessGroupDoors row per entry in AllowedDoorList.
    ''' </summary>
    Public Shared Sub AddAccessGroup(ByRef objAccessGroup As Data.Master.AccessGroup, ByRef objError As Data.Common.ErrorObj)

        Dim Mycommand, Mycommand1, Mycommand2 As OleDb.OleDbCommand
        Dim MyDatareader As OleDb.OleDbDataReader

        ' A validation failure exits before setupDB, so that path neither touches the database nor
        ' reaches the Finally that calls UnloadDB.
        objError.Message = ValidateAccessGroup(objAccessGroup)

      

        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()

            ' The name goes in as a parameter and TimeZoneId is embedded in the text. A new group
            ' always starts active with RecordStatus 1.
            Mycommand = New OleDb.OleDbCommand("Insert into AccessGroups(AccessGroupName,TimeZoneId,RecordStatus) values(?,'" & objAccessGroup.TimeZoneId & "',1)")
            Mycommand.Parameters.AddWithValue("@AccessGroupName", Trim(objAccessGroup.AccessGroupName))

            MyExecuteNonQuery(Mycommand)

            ' Recovers the new id by name. Deleted groups carry a del_ prefix, so they do not
            ' match here, and max picks the newest id if several rows share the trimmed name.
            Mycommand1 = New OleDb.OleDbCommand("Select max(AccessGroupId) From AccessGroups where AccessGroupName=?")
            Mycommand1.Parameters.AddWithValue("@AccessGroupName", Trim(objAccessGroup.AccessGroupName))

            MyDatareader = MyExecuteReader(Mycommand1)

            ' If no row comes back, AccessGroupId keeps its incoming value and the door inserts
            ' below use that value.
            If MyDatareader.Read = True Then
                objAccessGroup.AccessGroupId = MyDatareader.Item(0)
            End If

            ' Validation guarantees at least one door. Each item is cast to Door, so for two doors
            ' this loop writes two rows, both with RecordStatus 1.
            For i As Integer = 0 To objAccessGroup.AllowedDoorList.Count - 1

                Mycommand2 = New OleDb.OleDbCommand("Insert into AccessGroupDoors(AccessGroupId,ControllerId,DoorId,RecordStatus) values('" & objAccessGroup.AccessGroupId & "','" & CType(objAccessGroup.AllowedDoorList.Item(i), Data.Master.Door).ControllerId & "','" & CType(objAccessGroup.AllowedDoorList.Item(i), Data.Master.Door).DoorId & "',1)")
                MyExecuteNonQuery(Mycommand2)
            Next

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Renames the group and changes its time zone, then retires all of its door rows and inserts
    ''' the current list afresh. The active door set ends up equal to AllowedDoorList, while the old
    ''' rows remain with RecordStatus 0.
    ''' </summary>
    Public Shared Sub UpdateAccessGroup(ByRef objAccessGroup As Data.Master.AccessGroup, ByRef objError As Data.Common.ErrorObj)
        Dim Mycommand, Mycommand1, Mycommand2 As OleDb.OleDbCommand

        ' The duplicate-name check in ValidateAccessGroup excludes this group's own id, so saving
        ' the group under its unchanged name passes.
        objError.Message = ValidateAccessGroup(objAccessGroup)

        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()

            Mycommand = New OleDb.OleDbCommand("Update AccessGroups set AccessGroupName=?,TimeZoneId='" & objAccessGroup.TimeZoneId & "' where AccessGroupId=  " & objAccessGroup.AccessGroupId & "")
            Mycommand.Parameters.AddWithValue("@AccessGroupName", Trim(objAccessGroup.AccessGroupName))

            MyExecuteNonQuery(Mycommand)

            ' This must run before the inserts below; if the order were reversed, the newly
            ' inserted rows would be retired as well.
            Mycommand1 = New OleDb.OleDbCommand("Update AccessGroupDoors set RecordStatus=0  where AccessGroupId= " & objAccessGroup.AccessGroupId & "")

            MyExecuteNonQuery(Mycommand1)

            For i As Integer = 0 To objAccessGroup.AllowedDoorList.Count - 1

                Mycommand2 = New OleDb.OleDbCommand("Insert into AccessGroupDoors(AccessGroupId,ControllerId,DoorId,RecordStatus) values('" & objAccessGroup.AccessGroupId & "','" & CType(objAccessGroup.AllowedDoorList.Item(i), Data.Master.Door).ControllerId & "','" & CType(objAccessGroup.AllowedDoorList.Item(i), Data.Master.Door).DoorId & "',1)")
                MyExecuteNonQuery(Mycommand2)

            Next

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the name, time zone and door list for the AccessGroupId already set on objAccessGroup.
    ''' If the group is missing or inactive, the name and TimeZoneId keep their prior values, but
    ''' the door query still runs and replaces AllowedDoorList.
    ''' </summary>
    Public Shared Sub GetAccessGroupDetailsById(ByRef objAccessGroup As Data.Master.AccessGroup, ByRef objError As Data.Common.ErrorObj)
        Dim Mycommand As OleDb.OleDbCommand
        Dim MyDatareader, MyDatareader1 As OleDb.OleDbDataReader
        Try
            setupDB()
            Mycommand = New OleDb.OleDbCommand()
            Mycommand.CommandText = "select * from AccessGroups where AccessGroupId= " & objAccessGroup.AccessGroupId & " and RecordStatus=1 "
            MyDatareader = MyExecuteReader(Mycommand)
            If MyDatareader.Read = True Then

                objAccessGroup.AccessGroupName = MyDatareader.Item("AccessGroupName")
                objAccessGroup.TimeZoneId = MyDatareader.Item("TimeZoneId")
            End If

            Dim Mycommand1 As New OleDb.OleDbCommand
            Mycommand1.CommandText = "select DoorId,ControllerId from AccessGroupDoors where AccessGroupId= " & objAccessGroup.AccessGroupId & " and RecordStatus=1 "
            MyDatareader1 = MyExecuteReader(Mycommand1)

            Dim dlist As New ArrayList
            Dim DoorList As New ArrayList
            Dim objDoor As New Data.Master.Door

            While MyDatareader1.Read
                ' A fresh Door is created for each row so that every list entry is a separate
                ' object. The instance created at its declaration is replaced before it is ever
                ' used.
                objDoor = New Data.Master.Door
                objDoor.DoorId = MyDatareader1.Item("DoorId")
                objDoor.ControllerId = MyDatareader1.Item("ControllerId")
                dlist.Add(objDoor)
                objDoor = Nothing
            End While
            ' Assigned even when no rows were read, which leaves an empty list rather than the
            ' previous doors.
            objAccessGroup.AllowedDoorList = dlist

        Catch Ex As Exception
            objError.Message = Ex.Message

        Finally
            UnloadDB()


        End Try
    End Sub

    ''' <summary>
    ''' Soft-deletes the group, its door rows and its memberships. Nothing runs when
    ''' objError.Message already holds text, so an error recorded by the caller suppresses the
    ''' delete; UnloadDB in Finally still runs on that path.
    ''' </summary>
    Public Shared Sub DeleteAccessGroup(ByRef AccessGroupId As Integer, ByRef objError As Data.Common.ErrorObj)

        Try
            If objError.Message = "" Then
                setupDB()

                Dim Mycommand As OleDb.OleDbCommand

                ' The del_ prefix is added with Access string concatenation, so for example Lobby
                ' becomes del_Lobby. The renamed row no longer matches the name lookup in
                ' AddAccessGroup.
                Mycommand = New OleDb.OleDbCommand("Update AccessGroups set RecordStatus=0, AccessGroupName= 'del_'+ AccessGroupName   where AccessGroupId= " & AccessGroupId & "")

                MyExecuteNonQuery(Mycommand)

                Dim Mycommand3 As OleDb.OleDbCommand

                ' Door rows and membership rows are retired separately because reads of those
                ' tables check their own RecordStatus as well as the group's.
                Mycommand3 = New OleDb.OleDbCommand("Update AccessGroupDoors set RecordStatus=0   where AccessGroupId= " & AccessGroupId & "")

                MyExecuteNonQuery(Mycommand3)

                Dim Mycommand2 As OleDb.OleDbCommand

                Mycommand2 = New OleDb.OleDbCommand("Update AccessGroupMembers set RecordStatus=0   where AccessGroupId= " & AccessGroupId & "")

                MyExecuteNonQuery(Mycommand2)
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()

        End Try

    End Sub

    ''' <summary>
    ''' Returns a message when the group has at least one active member and an empty string
    ''' otherwise; reading a single row is enough to decide. An exception's message is returned in
    ''' place of the result.
    ''' </summary>
    Public Shared Function IsEmployeeExist(ByVal objAccessGroup As Data.Master.AccessGroup) As String
        Dim Mycommand As OleDb.OleDbCommand
        Dim MyDatareader As OleDb.OleDbDataReader
        Try
            setupDB()
            Mycommand = New OleDb.OleDbCommand("SELECT  AccessGroupMembers.EmployeeId FROM AccessGroupMembers INNER JOIN AccessGroups ON AccessGroupMembers.AccessGroupId = AccessGroups.AccessGroupId WHERE AccessGroupMembers.RecordStatus=1 AND AccessGroups.RecordStatus=1 and AccessGroups.AccessGroupId=" & objAccessGroup.AccessGroupId)

            MyDatareader = MyExecuteReader(Mycommand)

            If MyDatareader.Read = True Then
                Return "Employee exists for this Access Group.After delete employee you can update Access Group."
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            UnloadDB()
        End Try

        ' Reached only when no member row was read and no exception occurred.
        Return ""
    End Function


    ''' <summary>
    ''' Returns the message of the first rule that fails, or an empty string when the group is
    ''' valid. The order is: blank name, name length, no doors, TimeZoneId of 0, and a duplicate
    ''' active name. Only the last rule needs the database.
    ''' </summary>
    Public Shared Function ValidateAccessGroup(ByVal objAccessGroup As Data.Master.AccessGroup) As String

        Dim Mycommand As OleDb.OleDbCommand
        Dim MyDatareader As OleDb.OleDbDataReader

        ' Trim makes a name of only spaces count as blank.
        If Trim(objAccessGroup.AccessGroupName) = "" Then

            Return "Please enter Access Group Name."
        End If
        ' The length is taken on the untrimmed name, so surrounding spaces count: 49 letters plus
        ' two spaces is 51 and is rejected, while exactly 50 passes.
        If Len(objAccessGroup.AccessGroupName) > 50 Then

            Return "Please enter Access Group Name with less than 50 characters."
        End If

        If objAccessGroup.AllowedDoorList.Count = 0 Then

            Return "Please Select any door."
        End If

        If objAccessGroup.TimeZoneId = 0 Then

            Return "Please Select TimeZone."
        End If

        Try
            setupDB()

            ' Only active rows count, and the group's own id is excluded, so an update that keeps
            ' its name is not treated as a duplicate.
            Mycommand = New OleDb.OleDbCommand("Select AccessGroupId From AccessGroups where AccessGroupName=? and AccessGroupId<>" & objAccessGroup.AccessGroupId & " and  RecordStatus = 1")
            Mycommand.Parameters.AddWithValue("@AccessGroupName", objAccessGroup.AccessGroupName)

            MyDatareader = MyExecuteReader(Mycommand)

            If MyDatareader.Read = True Then

                Return "Access Group already exists."
            End If

        Catch ex As Exception
            ' An exception's message is returned the same way as a rule failure, so callers stop
            ' in both cases.
            Return ex.Message
        Finally
            UnloadDB()
        End Try

        Return ""
    End Function


    ''' <summary>
    ''' Lists active employees of the given companies, narrowed by FilterExperession and sorted by
    ''' StringCode and then NumericCode. ObjCompanyIdList is placed inside IN() as it stands, so it
    ''' must be a comma-separated list such as 1,2. FilterExperession follows an and, so it must be
    ''' a complete condition.
    ''' </summary>
    Public Shared Sub GetAccessEmployees(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj, ByVal AscDesc As String)

        Dim Mycommand As OleDb.OleDbCommand
        Dim ds As DataSet
        Try
            setupDB()

            Mycommand = New OleDb.OleDbCommand()
            ' AscDesc is appended right after StringCode with no space. A value of " DESC" gives
            ' "order by StringCode DESC ,NumericCode DESC", and an empty value sorts ascending.
            Mycommand.CommandText = "SELECT Employees.EmployeeId,Employees.EmployeeRFIDNumber, " _
            & " Employees.EmployeeCodeInDevice, Employees.EmployeeName, Employees.EmployeeCode, " _
            & "Employees.StringCode, Employees.NumericCode,Employees.DOJ,Employees.DOR, Employees.Designation, Employees.CompanyId, Employees.DepartmentId, " _
            & "Employees.CategoryId, Departments.DepartmentSName, Categories.CategorySName, Companies.CompanySName, Employees.RecordStatus " _
            & "FROM ((Employees INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId " _
            & " where Employees.RecordStatus=1 and Employees.CompanyId In(" & ObjCompanyIdList & ")  and " & FilterExperession _
            & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc

            ds = New DataSet()
            MyFill(Mycommand, ds)
            objdataview = ds.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub


    ''' <summary>
    ''' Adds each employee in EmplyeeIdList to the group unless that employee is already an active
    ''' member, so repeating the call creates no second active row. A retired membership is not
    ''' revived; a new row is inserted instead.
    ''' </summary>
    Public Shared Sub AddAccessGroupMembers(ByRef objAccessGroup As Data.Master.AccessGroup, ByRef objError As Data.Common.ErrorObj)

        Try

            setupDB()
            Dim j As Integer = 0

            Dim Mycommand, Mycommand1 As OleDb.OleDbCommand
            Dim MyDatareader As OleDb.OleDbDataReader


            For j = 0 To objAccessGroup.EmplyeeIdList.Count - 1
                Mycommand = New OleDb.OleDbCommand("Select EmployeeId From AccessGroupMembers where AccessGroupId=" & objAccessGroup.AccessGroupId & " and  EmployeeId=" & CType(objAccessGroup.EmplyeeIdList.Item(j), Data.Master.Employee).EmployeeId & " and  RecordStatus = 1")
                MyDatareader = MyExecuteReader(Mycommand)
                ' A False from Read means no active membership exists for this pair, which is the
                ' only case that triggers an insert.
                If MyDatareader.Read = False Then

                    Mycommand1 = New OleDb.OleDbCommand("Insert into AccessGroupMembers(AccessGroupId,EmployeeId,RecordStatus) values('" & objAccessGroup.AccessGroupId & "','" & CType(objAccessGroup.EmplyeeIdList.Item(j), Data.Master.Employee).EmployeeId & "',1)")
                    MyExecuteNonQuery(Mycommand1)
                End If

            Next
        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB()

        End Try
    End Sub

    ''' <summary>
    ''' Appends one AccessGroup object per distinct active controller behind the group's active door
    ''' rows, used only to carry ControllerId. ControllerList must already exist because it is
    ''' appended to and never cleared.
    ''' </summary>
    Public Shared Sub GetAccessGroupControllerlistInArraylist(ByRef ControllerList As ArrayList, ByVal AccessGroupId As Integer, ByRef objError As Data.Common.ErrorObj)

        Try
            setupDB()

            Dim Mycommand As New OleDb.OleDbCommand
            Dim objControllerList As ArrayList
            Dim objController As Data.Master.AccessGroup
            Dim MyDatareader As OleDb.OleDbDataReader

            ' Distinct ensures that a controller with several allowed doors is listed once.
            Mycommand.CommandText = "SELECT distinct(AccessGroupDoors.ControllerId) FROM (AccessGroups INNER JOIN AccessGroupDoors ON AccessGroups.AccessGroupId = AccessGroupDoors.AccessGroupId) INNER JOIN Controllers ON AccessGroupDoors.ControllerId = Controllers.ControllerId where Controllers.RecordStatus=1 and AccessGroups.RecordStatus=1 and AccessGroupDoors.RecordStatus=1 and  AccessGroupDoors.AccessGroupId= " & AccessGroupId & ""
            MyDatareader = MyExecuteReader(Mycommand)
            objControllerList = New ArrayList
            objController = New Data.Master.AccessGroup


            Do While MyDatareader.Read
                objController.ControllerId = MyDatareader.Item("ControllerId")

                ControllerList.Add(objController)
                ' A new instance is created after each Add so that list entries do not share a
                ' single object.
                objController = Nothing
                objController = New Data.Master.AccessGroup
            Loop

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Returns one row per active door of an active group, giving its door number, controller and
    ''' the controller's DoorCount. AccessGroupDoors.DoorId is joined to
    ''' ControllerDoors.ControllerDoorId, so that is the value stored in DoorId.
    ''' </summary>
    Public Shared Sub GetAccessGroupControllerlistInDataview(ByRef objdataView As DataView, ByRef ControllerList As ArrayList, ByVal AccessGroupId As Integer, ByRef objError As Data.Common.ErrorObj)

        Dim Mycommand As OleDb.OleDbCommand
        Dim ds As DataSet
        Try
            setupDB()

            Mycommand = New OleDb.OleDbCommand()
            Mycommand.CommandText = "SELECT ControllerDoors.DoorNumber, AccessGroups.AccessGroupId, AccessGroupDoors.ControllerId, AccessGroupDoors.DoorId ,Controllers.DoorCount" _
            & " FROM (ControllerDoors INNER JOIN (AccessGroupDoors INNER JOIN AccessGroups ON AccessGroupDoors.AccessGroupId = AccessGroups.AccessGroupId) ON ControllerDoors.ControllerDoorId = AccessGroupDoors.DoorId) INNER JOIN Controllers ON ControllerDoors.ControllerId = Controllers.ControllerId where AccessGroups.Recordstatus=1 and AccessGroupDoors.recordstatus=1 and ControllerDoors.recordstatus=1 and Controllers.Recordstatus=1 and  AccessGroupDoors.AccessGroupId= " & AccessGroupId & ""

            ds = New DataSet()
            MyFill(Mycommand, ds)
            objdataView = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Retires every membership row for this employee and group, and does nothing when
    ''' objError.Message already holds text.
    ''' </summary>
    Public Shared Sub DeleteAccessGroupMembers(ByRef AccessGroupId As Integer, ByVal EmployeeId As Integer, ByRef objError As Data.Common.ErrorObj)

        Dim Mycommand As OleDb.OleDbCommand

        Try
            If objError.Message = "" Then
                setupDB()

                Mycommand = New OleDb.OleDbCommand("Update AccessGroupMembers set RecordStatus=0   where EmployeeId =" & EmployeeId & " and AccessGroupId= " & AccessGroupId & "")

                MyExecuteNonQuery(Mycommand)
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

End Class
End Namespace
