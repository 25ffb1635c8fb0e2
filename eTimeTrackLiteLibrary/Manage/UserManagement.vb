Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.DataControl
Imports eTimeTrackLiteLibrary.Data
Imports System.Data.OleDb

Namespace Manage
''' <summary>
''' Shared data-access methods for user accounts. Each public method opens the connection with
''' setupDB, runs its commands and calls UnloadDB(False) in a Finally block. Failures are written to
''' objError.Message instead of being thrown. A user is one row in the users table plus link rows in
''' the user-company and user-permission tables, so adding, updating and deleting all work across
''' these three tables.
''' </summary>
Public Class UserManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Creates a user row and its company and permission links. On success objUser.UserId is set to
    ''' the new row's id. Validation failures and database errors both come back through
    ''' objError.Message, which callers should check for a non-empty string.
    ''' </summary>
    Public Shared Sub AddUser(ByRef objUser As eTimeTrackLiteLibrary.Data.Admin.User, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        Dim DR_User_Id As OleDbDataReader
        Dim Command_User_Id As OleDbCommand
        Dim Command_User_Insert As OleDbCommand
        Dim Command_User_Company, Command_User_Permission As OleDbCommand
        ' ValidateUser runs before setupDB because it opens and releases its own connection. Its
        ' Finally calls UnloadDB, so calling it after setupDB here would unload the connection
        ' this method is about to use.
        objError.Message = ValidateUser(objUser)
        If Not objError.Message = "" Then Exit Sub
        Dim i As Integer
        Try
            '' Open Connection
            setupDB()
            ' IsAdmin and AccessInvisible are written as text built with CInt. In VB, CInt(True)
            ' is -1 and CInt(False) is 0, so an admin user is stored as '-1', the same value the
            ' company visibility filter in GetLoginDetails tests for.
            Command_User_Insert = New OleDbCommand("Insert into torrania_Users(LoginName,LoginPassword,RoleName,IsAdmin,AccessI)" & " values(?,?,?,'" & CInt(objUser.IsAdmin) & "','" & CInt(objUser.AccessInvisible) & "')")
            ' The login is trimmed to match ValidateUser, which checks for blanks and duplicates
            ' on the trimmed value. The password in the next line is stored exactly as given.
            Command_User_Insert.Parameters.AddWithValue("?", Trim(objUser.Login))
            Command_User_Insert.Parameters.AddWithValue("?", objUser.Password)
            Command_User_Insert.Parameters.AddWithValue("?", Trim(objUser.RoleName))

            MyExecuteNonQuery(Command_User_Insert)

            ''Fetching user id for inserting in to user company table
            Command_User_Id = New OleDbCommand("Select max(UserId) From torrania_Users Where LoginName= ? and RecordStatus = 1")
            ' Reads back the id just assigned by the insert. ValidateUser has already rejected any
            ' other RecordStatus = 1 row with this login, so the maximum id under the trimmed
            ' login is the new row. The row is only found if the table's default RecordStatus for
            ' a new row is 1, because the insert does not set that column.
            Command_User_Id.Parameters.AddWithValue("?", Trim(objUser.Login))
            DR_User_Id = MyExecuteReader(Command_User_Id)
            ' If no row is read, objUser.UserId keeps whatever value it had on entry, and the link
            ' inserts below use that value.
            If DR_User_Id.Read() Then
                objUser.UserId = DR_User_Id.Item(0)
            End If
            'inserting into user company table
            For i = 0 To objUser.CompanyList.Count - 1
                ' Writes one link row per entry in CompanyList. An empty list adds no company
                ' links, and the permission loop below behaves the same way.
                Command_User_Company = New OleDbCommand("Insert into torrania_UserCompanies(UserId,CompanyId)" & " values('" & objUser.UserId & "','" & objUser.CompanyList(i) & "')")
                MyExecuteNonQuery(Command_User_Company)
            Next
            'inserting into user permission table
            For i = 0 To objUser.PermissionList.Count - 1
                Command_User_Permission = New OleDbCommand("Insert into torrania_UserPermissions(UserId,PermissionId)" & " values('" & objUser.UserId & "','" & objUser.PermissionList(i) & "')")
                MyExecuteNonQuery(Command_User_Permission)
            Next
        Catch ex As Exception
            ' Each command runs on its own, so any rows written before the failing statement stay
            ' in the database.
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
#Region "Update User"
    ''' <summary>
    ''' Rewrites a user's fields and links. Only the links that the logged-in user can see are
    ''' replaced. objLoginUser must already have been filled by GetLoginDetails, because its
    ''' comma-separated PermissionIdList and CompanyIdList mark which existing links this call may
    ''' remove.
    ''' </summary>
    Public Shared Sub UpdateUser(ByRef objUser As eTimeTrackLiteLibrary.Data.Admin.User, ByVal objLoginUser As eTimeTrackLiteLibrary.Data.Admin.User, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim Command_User_Update As OleDbCommand
        Dim Command_User_Company, Command_User_Permission, DeleteCommand, DeleteUserCompanyCommand As OleDbCommand
        ' ValidateUser leaves out the user's own UserId when it checks for duplicates, so saving
        ' an unchanged login name passes validation.
        objError.Message = ValidateUser(objUser)
        If Not objError.Message = "" Then Exit Sub

        Dim i As Integer

        Try
            '' Open Connection
            setupDB()


            ' The row is chosen by objUser.UserId. The same CInt mapping as in AddUser stores True
            ' as '-1' and False as '0'.
            Command_User_Update = New OleDbCommand("Update torrania_Users set " & " LoginName=?" & ",LoginPassword=?" & ",RoleName=?" & ",IsAdmin='" & CInt(objUser.IsAdmin) & "'" & _
                     ",AccessI='" & CInt(objUser.AccessInvisible) & "'" & " where UserId= " & " " & objUser.UserId & "")
            Command_User_Update.Parameters.AddWithValue("?", Trim(objUser.Login))
            Command_User_Update.Parameters.AddWithValue("?", objUser.Password)
            Command_User_Update.Parameters.AddWithValue("?", Trim(objUser.RoleName))
            MyExecuteNonQuery(Command_User_Update)

            ' Delete permission for current user
            DeleteCommand = New OleDbCommand("Delete From torrania_UserPermissions where UserId= " & " " & objUser.UserId & " and PermissionId In(" & objLoginUser.PermissionIdList & ")")
            ' Deletes only those permission links whose ids appear in the logged-in user's list.
            ' For example, if the list is "1,2,3" and the user holds 2 and 9, only link 2 is
            ' removed, so link 9 survives the rewrite.
            MyExecuteNonQuery(DeleteCommand)

            ' Delete Companies For Current User
            DeleteUserCompanyCommand = New OleDbCommand("Delete From torrania_UserCompanies where UserId= " & " " & objUser.UserId & " and CompanyId In(" & objLoginUser.CompanyIdList & ")")
            ' Company links are narrowed the same way, by the logged-in user's CompanyIdList.
            ' Links to companies outside that scope are left in place.
            MyExecuteNonQuery(DeleteUserCompanyCommand)

            'inserting into user company table
            For i = 0 To objUser.CompanyList.Count - 1
                ' Every company in objUser.CompanyList is inserted again after the scoped delete
                ' above, so the list is expected to hold the user's full selection within the
                ' logged-in user's scope.
                Command_User_Company = New OleDbCommand("Insert into torrania_UserCompanies(UserId,CompanyId)" & " values('" & objUser.UserId & "','" & objUser.CompanyList(i) & "')")
                MyExecuteNonQuery(Command_User_Company)
            Next

            'inserting into user permission table
            For i = 0 To objUser.PermissionList.Count - 1
                ' Permission links are re-added from objUser.PermissionList. Entries are
                ' concatenated into the statement, so they must be plain ids such as the Integers
                ' GetUserDetails loads.
                Command_User_Permission = New OleDbCommand("Insert into torrania_UserPermissions(UserId,PermissionId)" & " values('" & objUser.UserId & "','" & objUser.PermissionList(i) & "')")
                MyExecuteNonQuery(Command_User_Permission)
            Next


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Removes a user's links and then retires the user row instead of deleting it. UserId is
    ''' passed ByRef but never changed.
    ''' </summary>
    Public Shared Sub DeleteUser(ByRef UserId As Integer, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        Dim UserCompanyCommand, DeleteCommand, DeleteUserCompanyCommand As OleDbCommand

        Try
            '' Open Connection
            setupDB()
            ' Link rows are removed before the user row is changed, so no permission or company
            ' link remains for a retired account.
            DeleteUserCompanyCommand = New OleDbCommand("Delete From torrania_UserPermissions where UserId= " & UserId & "")
            MyExecuteNonQuery(DeleteUserCompanyCommand)

            UserCompanyCommand = New OleDbCommand("Delete From torrania_UserCompanies where UserId=  " & UserId & "")
            MyExecuteNonQuery(UserCompanyCommand)
            ' RecordStatus = 0 hides the row from every query here that filters on RecordStatus =
            ' 1, including login and duplicate checks. The 'del_' prefix also changes the name, so
            ' "clerk" becomes "del_clerk" and a new account can take "clerk".
            DeleteCommand = New OleDbCommand("Update torrania_Users set RecordStatus=0" & " , LoginName= 'del_'+ LoginName" & " where UserId= " & UserId & "")

            MyExecuteNonQuery(DeleteCommand)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Fills ObjDataview with the default view of the first table MyFill returns, sorted by login
    ''' name. Only rows with RecordStatus = 1 are included.
    ''' </summary>
    Public Shared Sub GetUsersList(ByRef ObjDataview As DataView, ByVal AccessI As Boolean, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim UserCommand As OleDbCommand
        Dim UserDataset As DataSet
        Try
            setupDB()
            UserCommand = New OleDbCommand
            ' When AccessI is False, only rows whose AccessI column is 0 are listed. When it is
            ' True, every active user is returned.
            If AccessI = False Then
                UserCommand.CommandText = "select * from torrania_Users where RecordStatus=1 and AccessI=0" & " order by LoginName "
            Else
                UserCommand.CommandText = "select * from torrania_Users where RecordStatus=1 order by LoginName"
            End If
            UserDataset = New DataSet
            MyFill(UserCommand, UserDataset)
            ObjDataview = UserDataset.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a user's stored fields and link lists into ObjUser by its UserId. The inner Try
    ''' records errors, and the outer Finally makes sure UnloadDB runs even if storing the error
    ''' message throws.
    ''' </summary>
    Public Shared Sub GetUserDetails(ByRef ObjUser As eTimeTrackLiteLibrary.Data.Admin.User, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim UserCommand, UserPermissionCommand, UserCompanyCommand As OleDbCommand
        Dim DR_user, DR_userpermission, DR_usercompanies As OleDbDataReader
        Dim Permissionlist As ArrayList
        Dim CompanyList As ArrayList
        Try
            Try
                setupDB()
                UserCommand = New OleDbCommand
                UserCommand.CommandText = "select * from torrania_Users where UserId= " & ObjUser.UserId & " "
                DR_user = MyExecuteReader(UserCommand)
                ' If no row matches the id, the login, password and flag fields keep their
                ' previous values, but the two lists below are still replaced.
                If DR_user.Read Then
                    ObjUser.Login = DR_user("LoginName")
                    ObjUser.Password = DR_user("LoginPassword")
                    ObjUser.RoleName = DR_user("RoleName")

                    ' IsAdmin and AccessInvisible are assigned straight from the columns, so the
                    ' stored '-1' and '0' values are converted to the properties' types here.
                    ObjUser.IsAdmin = DR_user("IsAdmin")
                    ObjUser.AccessInvisible = DR_user("AccessI")


                End If

                UserPermissionCommand = New OleDbCommand
                UserPermissionCommand.CommandText = "select PermissionId from torrania_UserPermissions where UserId= " & ObjUser.UserId & " "
                DR_userpermission = MyExecuteReader(UserPermissionCommand)
                ' A new list is built on every call, so ObjUser.PermissionList is empty rather
                ' than stale when the user has no permission links. Each entry is an Integer id.
                Permissionlist = New ArrayList
                While DR_userpermission.Read
                    Permissionlist.Add(CInt(DR_userpermission("PermissionId")))
                End While

                ObjUser.PermissionList = Permissionlist

                UserCompanyCommand = New OleDbCommand
                UserCompanyCommand.CommandText = "select CompanyId from torrania_UserCompanies " & _
                                                            "where UserId= " & ObjUser.UserId & " "
                DR_usercompanies = MyExecuteReader(UserCompanyCommand)
                ' CompanyList is rebuilt the same way, with one Integer per company link.
                CompanyList = New ArrayList
                While DR_usercompanies.Read
                    CompanyList.Add(CInt(DR_usercompanies("CompanyId")))

                End While
                ObjUser.CompanyList = CompanyList

            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Authenticates by login name and password against active rows, then fills the user's company
    ''' scope and permissions. Both scopes are stored as comma-separated id strings that UpdateUser
    ''' puts inside SQL In(...) lists, along with the permission objects and names.
    ''' </summary>
    Public Shared Sub GetLoginDetails(ByRef ObjLoginUser As eTimeTrackLiteLibrary.Data.Admin.User, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim UserCommand As OleDbCommand
        Dim DR_loguser, DR_userPermissions As OleDbDataReader
        Dim Permission As Common.RecordList
        Dim DR_loguserCompany As OleDbDataReader
        Try
            ' objError is ByRef, so the caller's variable is replaced with a fresh ErrorObj, and
            ' any message it held before the call is discarded.
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            setupDB()
            UserCommand = New OleDbCommand
            UserCommand.CommandText = "select * from torrania_Users where LoginName= ? and LoginPassword= ? and RecordStatus = 1 "
            ' If(x, "") turns a Nothing login or password into an empty string, so the parameter
            ' always carries a string value.
            UserCommand.Parameters.AddWithValue("?", If(ObjLoginUser.Login, ""))
            UserCommand.Parameters.AddWithValue("?", If(ObjLoginUser.Password, ""))
            DR_loguser = MyExecuteReader(UserCommand)

            ' If no active row matches, UserId, RoleName and the flags keep their incoming values,
            ' and the company and permission queries below run with those values.
            If DR_loguser.Read Then
                ObjLoginUser.UserId = DR_loguser("UserId")
                ObjLoginUser.RoleName = DR_loguser("RoleName")
                ObjLoginUser.IsAdmin = DR_loguser("IsAdmin")
                ObjLoginUser.AccessInvisible = DR_loguser("AccessI")
            End If

            ' The reader is closed and the parameters cleared before UserCommand is reused. The
            ' later queries have no placeholders, so the old login and password values must not be
            ' sent with them.
            DR_loguser.Close()
            UserCommand.Parameters.Clear()

            'CompanyId
            If ObjLoginUser.IsAdmin Then
                ' An admin with AccessInvisible sees every company. An admin without it sees only
                ' rows whose CompanyIsVisible is -1, the value CInt(True) produces.
                If ObjLoginUser.AccessInvisible Then
                    UserCommand.CommandText = "SELECT CompanyId FROM  torrania_Companies"
                Else
                    UserCommand.CommandText = "SELECT CompanyId FROM  torrania_Companies where CompanyIsVisible =-1"
                End If
            Else
                ' A non-admin's company scope is exactly their own link rows.
                UserCommand.CommandText = "SELECT CompanyId FROM  torrania_UserCompanies " & _
                                                            "where UserId = " & ObjLoginUser.UserId
            End If

            DR_loguserCompany = MyExecuteReader(UserCommand)

            While DR_loguserCompany.Read
                ' &= adds to whatever CompanyIdList already holds, so a fresh user object is
                ' expected. For companies 3 and 7 the string becomes "3,7,".
                ObjLoginUser.CompanyIdList &= DR_loguserCompany("CompanyId") & ","

            End While
            ' In VB, a string compared with = Nothing is True for both Nothing and "", so the trim
            ' is skipped when nothing was read. Remove(LastIndexOf(",")) drops everything from the
            ' final comma onward, turning "3,7," into "3,7".
            If Not ObjLoginUser.CompanyIdList = Nothing Then ObjLoginUser.CompanyIdList = ObjLoginUser.CompanyIdList.Remove(ObjLoginUser.CompanyIdList.LastIndexOf(","))
            DR_loguserCompany.Close()

            'PermissionId
            If ObjLoginUser.IsAdmin Then
                ' Admins receive every permission. Non-admins receive only the permissions joined
                ' through their own link rows.
                UserCommand.CommandText = "SELECT  torrania_Permissions.Permission, torrania_Permissions.PermissionId FROM torrania_Permissions "
            Else
                UserCommand.CommandText = "SELECT  torrania_Permissions.Permission, torrania_Permissions.PermissionId FROM torrania_Permissions " & _
                                                    "INNER JOIN torrania_UserPermissions ON torrania_Permissions.PermissionId = " & _
                                                    "torrania_UserPermissions.PermissionId where UserId = " & ObjLoginUser.UserId
            End If


            DR_userPermissions = MyExecuteReader(UserCommand)

            While DR_userPermissions.Read
                ' PermissionIdList is built the same way as CompanyIdList, with a comma after each
                ' id.
                ObjLoginUser.PermissionIdList &= DR_userPermissions("PermissionId") & ","
                Permission = New Common.RecordList
                Permission.Id = DR_userPermissions("PermissionId")
                Permission.Name = DR_userPermissions("Permission")
                ' PermissionList is added to without first being created, so the object must
                ' arrive with an existing list. Here each entry is a RecordList holding an id and
                ' a name, unlike the plain Integers that GetUserDetails stores.
                ObjLoginUser.PermissionList.Add(Permission)
                ObjLoginUser.PermissionNameList.Add(Trim(DR_userPermissions("Permission")))
                Permission = Nothing

            End While

            ' Drops the trailing comma, for example "1,2,5," becomes "1,2,5". The guard covers
            ' both Nothing and empty strings, as above.
            If Not ObjLoginUser.PermissionIdList = Nothing Then ObjLoginUser.PermissionIdList = ObjLoginUser.PermissionIdList.Remove(ObjLoginUser.PermissionIdList.LastIndexOf(","))
            DR_userPermissions.Close()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub


#Region "Validate User"

    ''' <summary>
    ''' Returns the first problem found as a user-facing message, or "" when the user may be saved.
    ''' AddUser and UpdateUser treat any non-empty result as failure. Database errors are also
    ''' returned as message text.
    ''' </summary>
    Public Shared Function ValidateUser(ByVal ObjUser As eTimeTrackLiteLibrary.Data.Admin.User) As String
        Dim UserCommand As OleDbCommand
        Dim UserReader As OleDbDataReader

        ' The login is trimmed only for this blank check, so a login of only spaces is rejected.
        ' The length check below measures the untrimmed value.
        If Trim(ObjUser.Login) = "" Then
            Return "Please enter Login Name."
        End If
        ' In VB, = "" also matches Nothing, so a missing password is rejected here too.
        If ObjUser.Password = "" Then
            Return "Please enter Password."
        End If
        ' Len counts the raw characters, including any leading or trailing spaces. A login of
        ' exactly 50 characters passes, and 51 fails.
        If Len(ObjUser.Login) > 50 Then
            Return "Please enter Login Name with less than 50 characters."
        End If
        If Len(ObjUser.Password) > 50 Then
            Return "Please enter Password with less than 50 characters."
        End If

        ' The character test runs before the database lookup, so a rejected login never reaches
        ' the duplicate query.
        If CommonFunctions.CheckSpecialCharacters(ObjUser.Login) Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        Try
            setupDB()
            ' Leaving out the user's own UserId lets an update keep its own name. Only active rows
            ' count, so names held by retired 'del_' rows do not conflict.
            UserCommand = New OleDbCommand("Select UserId From torrania_Users Where LoginName=  " & "?" & _
                                            " and UserId <> " & ObjUser.UserId & " and RecordStatus = 1" & "")
            UserCommand.Parameters.AddWithValue("?", Trim(ObjUser.Login))
            UserReader = MyExecuteReader(UserCommand)
            ' Returning from inside the Try still runs the Finally, so UnloadDB is called on this
            ' path too.
            If UserReader.Read() Then
                Return "Login Name already exists"
            End If

        Catch ex As Exception
            ' The exception text is returned as a validation message, so callers cannot tell a
            ' database failure from a rule failure by the return value alone.
            Return ex.Message
        Finally
            UnloadDB(False)
        End Try
        ' Reached only when every check passed and the lookup found no other active user with this
        ' login.
        Return ""

    End Function
#End Region

    ''' <summary>
    ''' Replaces only the stored password for the given id. It does not call ValidateUser, so the
    ''' emptiness and 50-character checks are not applied here.
    ''' </summary>
    Public Shared Sub ChangePassword(ByVal UserId As Integer, ByVal Password As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim UserCommand As OleDbCommand


        Try
            setupDB()
            UserCommand = New OleDbCommand("Update torrania_Users set LoginPassword=" & "?" & " where UserId=  " & UserId & "")
            ' A Nothing password is stored as an empty string.
            UserCommand.Parameters.AddWithValue("?", If(Password, ""))
            MyExecuteNonQuery(UserCommand)

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Seeds the permission table with a fixed list of ids and names. Nothing in this method calls
    ''' setupDB or UnloadDB, unlike the public methods, so any connection handling must happen
    ''' around it. Running it twice would insert the same ids again.
    ''' </summary>
    Private Shared Sub AddPermission()
        Dim Command As New OleDbCommand
        ' A single command object is reused by swapping CommandText before each MyExecuteNonQuery.
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(1,'Users')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(2,'ViewUsers')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(3,'AddUsers')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(4,'EditUsers')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(5,'DeleteUsers')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(6,'MasterSettings')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(7,'MailSettings')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(8,'Companies')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(9,'ViewCompanies')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(10,'AddCompanies')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(11,'EditCompanies')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(12,'DeleteCompanies')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(13,'Departments')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(14,'ViewDepartments')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(15,'AddDepartments')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(16,'EditDepartments')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(17,'DeleteDepartments')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(18,'EmpCategories')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(19,'ViewEmpCategories')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(20,'AddEmpCategories')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(21,'EditEmpCategories')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(22,'DeleteEmpCategories')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(23,'Shifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(24,'ViewShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(25,'AddShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(26,'EditShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(27,'DeleteShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(28,'ShiftCalendars')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(29,'ViewShiftCalendars')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(30,'AddShiftCalendars')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(31,'EditShiftCalendars')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(32,'DeleteShiftCalendars')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(33,'Holidays')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(34,'ViewHolidays')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(35,'AddHolidays')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(36,'EditHolidays')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(37,'DeleteHolidays')"
        MyExecuteNonQuery(Command)
        ' Ids are explicit rather than generated because the link table and GetLoginDetails refer
        ' to permissions by these numbers. Most areas use a block of five: the area name first,
        ' then View, Add, Edit and Delete, for example 38 to 42 for employees.
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(38,'Employees')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(39,'ViewEmployees')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(40,'AddEmployees')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(41,'EditEmployees')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(42,'DeleteEmployees')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(43,'LeaveTypes')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(44,'ViewLeaveTypes')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(45,'AddLeaveTypes')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(46,'EditLeaveTypes')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(47,'DeleteLeaveTypes')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(48,'DepartmentShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(49,'ViewDepartmentShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(50,'AddDepartmentShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(51,'EditDepartmentShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(52,'DeleteDepartmentShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(53,'EmployeeShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(54,'ViewEmployeeShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(55,'AddEmployeeShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(56,'EditEmployeeShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(57,'DeleteEmployeeShifts')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(58,'LeaveEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(59,'ViewLeaveEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(60,'AddLeaveEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(61,'EditLeaveEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(62,'DeleteLeaveEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(63,'OutDoorEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(64,'ViewOutDoorEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(65,'AddOutDoorEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(66,'EditOutDoorEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(67,'DeleteOutDoorEntries')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(68,'LogRecords')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(69,'ViewLogRecords')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(70,'AddLogRecords')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(71,'EditLogRecords')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(72,'DeleteLogRecords')"
        MyExecuteNonQuery(Command)
        ' From this id onward each feature has a single permission row, with no View, Add, Edit
        ' and Delete set.
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(73,'OTRegister')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(74,'LeaveSummary')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(75,'AttendanceLogs')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(76,'DeviceManagement')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(77,'ImportEmployees')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(78,'ExportEmployees')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(79,'BackUpDatabase')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(80,'BackupRestoreOldLogs')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(81,'AttendanceRegister')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(82,'GenerateReports')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(83,'OnlineDownloader')"
        MyExecuteNonQuery(Command)
        Command.CommandText = "insert into torrania_Permissions(PermissionId,Permission) values(84,'VisitorManagement')"
        ' The last insert uses id 84, so the ids run in order from 1 to 84 with no gaps.
        MyExecuteNonQuery(Command)
    End Sub


End Class
End Namespace
