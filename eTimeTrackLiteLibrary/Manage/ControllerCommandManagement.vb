Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DatabaseUtilities
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
Public Class ControllerCommandManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Reads every ControllerCommands row with Status 0 and appends one ControllerCommand per row
    ''' to the caller's list, keeping only ControllerId and CommandContent. The list is not cleared
    ''' first, so it must already exist and any earlier items stay. If a row holds a null in either
    ''' column, the conversion throws; the message goes to objError, and rows read before it remain
    ''' in the list.
    ''' </summary>
    Public Shared Sub GetControllerCommandsInArraylist(ByRef ArrControllerCommand As ArrayList, ByRef objError As ErrorObj)
        Dim _ControllerCommand As ControllerCommand
        Dim _drErrorCodeObject As OleDbDataReader
        Dim _cmdErrorCodeObject As OleDbCommand
        Try
            ' setupDB runs before any query. UnloadDB sits in Finally, so it runs whether the read
            ' succeeds or throws. Every method in this class follows this same pattern.
            setupDB()
            _cmdErrorCodeObject = New OleDbCommand
            _cmdErrorCodeObject.CommandText = "Select ControllerId,CommandContent from  ControllerCommands where Status=0"
            _drErrorCodeObject = MyExecuteReader(_cmdErrorCodeObject)
            Do While _drErrorCodeObject.Read
                _ControllerCommand = New ControllerCommand
                _ControllerCommand.ControllerId = CInt(_drErrorCodeObject.Item("ControllerId"))
                _ControllerCommand.ControllerCommandContent = CStr(_drErrorCodeObject.Item("CommandContent"))
                ArrControllerCommand.Add((_ControllerCommand))
                _ControllerCommand = Nothing
            Loop
        Catch _Exception As Exception
            ' Errors are not rethrown; the caller must check objError.Message. objError must be an
            ' existing object, because the Catch block writes into it.
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the command rows joined to their controller names, limited to controllers with
    ''' RecordStatus=1 and commands whose Status is not 0, sorted by ControllerCommandId.
    ''' FilterExpression is pasted as is between "where" and the fixed conditions. It must therefore
    ''' be empty or end with a connector, for example "ControllerCommands.ControllerId=5 and ".
    ''' </summary>
    Public Shared Sub GetControllerCommandsWithFilterExpression(ByVal FilterExpression As String, ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Dim _cmd As OleDbCommand
        Dim _ds As DataSet
        Try
            setupDB()
            _cmd = New OleDbCommand
            _cmd.CommandText = "SELECT ControllerCommands.ControllerCommandId, ControllerCommands.CommandContent, ControllerCommands.CreatedDate, " & _
                    "ControllerCommands.ExecutionDate, ControllerCommands.Status, ControllerCommands.ControllerId, Controllers.ControllerName" & _
                    " FROM Controllers INNER JOIN ControllerCommands ON Controllers.ControllerId = ControllerCommands.ControllerId  where " & FilterExpression & " Controllers.RecordStatus=1 and ControllerCommands.Status<>0 order by ControllerCommands.ControllerCommandId"
            _ds = New DataSet
            MyFill(_cmd, _ds)
            ' The view wraps the first table that MyFill put in the new DataSet. On error,
            ' objdataView keeps whatever value the caller passed in.
            objdataView = _ds.Tables(0).DefaultView
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Does the same join and sort as the filtered version but keeps every Status, including 0. It
    ''' limits rows only to controllers with RecordStatus=1.
    ''' </summary>
    Public Shared Sub GetControllerCommands(ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Dim _cmd As OleDbCommand
        Dim _ds As DataSet
        Try
            setupDB()
            _cmd = New OleDbCommand
            _cmd.CommandText = "SELECT ControllerCommands.ControllerCommandId, ControllerCommands.CommandContent, ControllerCommands.CreatedDate, " & _
                    "ControllerCommands.ExecutionDate, ControllerCommands.Status, ControllerCommands.ControllerId, Controllers.ControllerName" & _
                    " FROM Controllers INNER JOIN ControllerCommands ON Controllers.ControllerId = ControllerCommands.ControllerId  where  Controllers.RecordStatus=1  order by ControllerCommands.ControllerCommandId"
            _ds = New DataSet
            MyFill(_cmd, _ds)
            objdataView = _ds.Tables(0).DefaultView
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes each id in the list with its own DELETE statement, reusing one command object. An
    ''' empty list sends no statements. A failure stops the loop, and rows already deleted by
    ''' earlier iterations stay deleted.
    ''' </summary>
    Public Shared Sub DeleteControllerCommands(ByVal ControllerCommandIdlist As ArrayList, ByRef objError As ErrorObj)
        Dim _cmd As OleDbCommand
        Try
            setupDB()
            Dim indexInt As Integer
            _cmd = New OleDbCommand
            For indexInt = 0 To ControllerCommandIdlist.Count - 1
                ' Each item's ToString output becomes the SQL literal, so items must render as
                ' plain numbers.
                _cmd.CommandText = " Delete from ControllerCommands where ControllerCommandId=" & ControllerCommandIdlist(indexInt).ToString
                MyExecuteNonQuery(_cmd)
            Next
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Queues one row per ';'-terminated piece of ControllerCommandContentList for the command's
    ''' ControllerId. An empty list queues nothing.
    ''' </summary>
    Public Shared Sub AddControllerCommand(ByRef objControllerCommand As ControllerCommand, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            Dim CommandContent As String
            setupDB()
            _firstIndex = 0
            CommandContent = ""
            If objControllerCommand.ControllerCommandContentList <> "" Then
                ' The loop stops at Length - 1, so the piece after the final ';' is never queued.
                ' For "a;b;", Split gives "a", "b" and "" (length 3), and only "a" and "b" are
                ' inserted. Content without a trailing ';' loses its last piece. Split runs again
                ' on every pass, and the string is not cached.
                Do While (_firstIndex < objControllerCommand.ControllerCommandContentList.Split(";").Length - 1)
                    CommandContent = objControllerCommand.ControllerCommandContentList.Split(";")(_firstIndex)
                    ' Every queued row gets Status '1', the current time as CreatedDate, and
                    ' ExecutionDate 1900-01-01; UpdateControllerCommand later overwrites the date.
                    ' Replace doubles single quotes so the text survives inside the SQL literal,
                    ' for example "it's" becomes "it''s".
                    _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & Replace(CommandContent, "'", "''") & "','" & objControllerCommand.ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                    MyExecuteNonQuery(_cmd)
                    _firstIndex = _firstIndex + 1
                Loop
            End If

        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Removes every queued command for one controller in a single statement, whatever its Status.
    ''' </summary>
    Public Shared Sub DeleteControllerCommandByContrlllerId(ByVal ControllerId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim _cmd As OleDbCommand
            _cmd = New OleDbCommand("Delete from ControllerCommands where Controllerid=" & ControllerId & "")

            MyExecuteNonQuery(_cmd)
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Queues the same content once for each controller in the list. Every item must be a
    ''' Controller, or the cast throws and the error is reported through objError. Rows queued
    ''' before a failure remain.
    ''' </summary>
    Public Shared Sub AddTimeZoneControllerCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerList As ArrayList, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            Dim CommandContent As String
            setupDB()
            _firstIndex = 0
            CommandContent = ""
            Do While (_firstIndex < ControllerList.Count)
                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(objControllerCommand.ControllerCommandContent, "'", "''") & "','" & CType(ControllerList(_firstIndex), Controller).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)

                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' For each controller, queues two rows in order: the fixed text "data delete holiday " and
    ''' then the new content. The two inserts run one after the other, so the delete row always
    ''' precedes its content row in insertion order.
    ''' </summary>
    Public Shared Sub AddHolidayControllerCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerList As ArrayList, ByRef objError As ErrorObj)
        Try
            Dim _cmd, _cmdDelete As OleDbCommand
            Dim _firstIndex As Integer
            Dim CommandContent As String
            setupDB()
            _firstIndex = 0
            CommandContent = ""
            Do While (_firstIndex < ControllerList.Count)
                ' The fixed delete text contains no quotes, so it is inserted without Replace.
                _cmdDelete = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    "data delete holiday " & "','" & CType(ControllerList(_firstIndex), Controller).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmdDelete)

                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(objControllerCommand.ControllerCommandContent, "'", "''") & "','" & CType(ControllerList(_firstIndex), Controller).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)

                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub


    ''' <summary>
    ''' Queues each ';'-terminated piece of ControllerCommandContent for the single ControllerId
    ''' given. As elsewhere, text after the last ';' is skipped. Null content throws at Split, and
    ''' the error lands in objError.
    ''' </summary>
    Public Shared Sub AddMultiCardCombinationCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerId As Integer, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            Dim CommandContent As String
            setupDB()
            _firstIndex = 0
            CommandContent = ""
            Do While (_firstIndex < objControllerCommand.ControllerCommandContent.Split(";").Length - 1)
                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(objControllerCommand.ControllerCommandContent.Split(";")(_firstIndex), "'", "''") & "','" & ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)

                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Queues the whole content as one row with no splitting. Any ';' therefore stays inside the
    ''' stored text.
    ''' </summary>
    Public Shared Sub AddLinkageSettingCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerId As Integer, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            setupDB()
            _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                Replace(objControllerCommand.ControllerCommandContent, "'", "''") & "','" & ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
            MyExecuteNonQuery(_cmd)
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Both branches split the content on ';' and queue each terminated piece for the given
    ''' ControllerId. For example, "x;y;" inserts "x" and then "y".
    ''' </summary>
    Public Shared Sub AddDoorDetailsCommand(ByVal IsCheckAll As Boolean, ByRef objControllerCommand As ControllerCommand, ByVal ControllerId As Integer, ByVal ControllerList As ArrayList, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _cmds As OleDbCommand
            Dim _firstIndex As Integer
            Dim _secondIndex As Integer
            setupDB()
            If IsCheckAll = True Then
                _firstIndex = 0
                Do While (_firstIndex < objControllerCommand.ControllerCommandContent.Split(";").Length - 1)
                    _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                        Replace(objControllerCommand.ControllerCommandContent.Split(";")(_firstIndex), "'", "''") & "','" & ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                    MyExecuteNonQuery(_cmd)

                    _firstIndex = _firstIndex + 1
                Loop
            Else
                _secondIndex = 0
                Do While (_secondIndex < objControllerCommand.ControllerCommandContent.Split(";").Length - 1)
                    _cmds = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                        Replace(objControllerCommand.ControllerCommandContent.Split(";")(_secondIndex), "'", "''") & "','" & ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                    MyExecuteNonQuery(_cmds)
                    _secondIndex = _secondIndex + 1
                Loop
            End If

        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Splits the content on ';' like AddFirstCardCommand. The target controller comes from
    ''' objControllerCommand.ControllerId, not from a separate parameter.
    ''' </summary>
    Public Shared Sub AddAccessGroupCommand(ByRef objControllerCommand As ControllerCommand, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            setupDB()
            _firstIndex = 0
            Do While (_firstIndex < objControllerCommand.ControllerCommandContent.Split(";").Length - 1)
                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                     Replace(objControllerCommand.ControllerCommandContent.Split(";")(_firstIndex), "'", "''") & "','" & objControllerCommand.ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)

                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Lists the doors of one access group, together with their controller ids, door counts and
    ''' door numbers. AccessGroupDoors.DoorId is matched to ControllerDoors.ControllerDoorId. Group
    ''' links, controllers and doors must all have RecordStatus=1.
    ''' </summary>
    Public Shared Sub GetAccesGroupDoorsController(ByRef objdataView As DataView, ByVal AccessGroupId As Integer, ByVal accessGroupController As ArrayList, ByRef objError As ErrorObj)
        Dim _cmd As OleDbCommand
        Dim _ds As DataSet
        Try
            setupDB()
            _cmd = New OleDbCommand(" SELECT AccessGroupDoors.doorid, AccessGroupDoors.ControllerId, Controllers.DoorCount, ControllerDoors.DoorNumber " & _
                " FROM ControllerDoors INNER JOIN (AccessGroupDoors INNER JOIN Controllers ON AccessGroupDoors.ControllerId = Controllers.ControllerId) ON ControllerDoors.ControllerDoorId = AccessGroupDoors.DoorId " & _
                " WHERE AccessGroupDoors.RecordStatus=1 and Controllers.recordstatus=1 and ControllerDoors.Recordstatus=1 and AccessGroupDoors.AccessGroupId=" & AccessGroupId)

            _ds = New DataSet
            MyFill(_cmd, _ds)
            objdataView = _ds.Tables(0).DefaultView
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds user authorisations on each door's controller. If EmployeeList is empty, nothing is
    ''' queued. Each ControllerList item must be a Door, or the cast error is reported through
    ''' objError.
    ''' </summary>
    Public Shared Sub EditAccessGroupCommand(ByRef objControllerCommand As ControllerCommand, ByVal ObjAccessGroup As AccessGroup, ByVal ControllerList As ArrayList, ByVal EmployeeList As ArrayList, ByRef objError As ErrorObj)
        Try
            Dim _firstIndex As Integer
            Dim CommandAdd As String
            Dim _cmdOne As OleDbCommand
            Dim _cmdDelete As OleDbCommand
            Dim CommandDelete As String
            Dim CommandAdd1 As String
            Dim CommandAdd2 As String
            Dim _cmdST As OleDbCommand
            Dim _cmdSTUA As OleDbCommand
            setupDB()
            _firstIndex = 0
            CommandAdd = ""
            CommandDelete = ""
            CommandAdd1 = ""
            CommandAdd2 = ""
            If EmployeeList.Count > 0 Then
                For _firstIndex = 0 To ControllerList.Count - 1
                    ' A door with both DoorId and AuthorizedDoorId equal to 0 only gets a "data
                    ' delete UserAuthorize " row. No user rows are queued for it.
                    If (CType(ControllerList(_firstIndex), Door).DoorId = 0 And CType(ControllerList(_firstIndex), Door).AuthorizedDoorId = 0) Then

                        CommandDelete = "data delete UserAuthorize "
                        _cmdDelete = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                                        CommandDelete & "','" & CType(ControllerList(_firstIndex), Door).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")

                        MyExecuteNonQuery(_cmdDelete)
                    Else
                        Dim EMpIndexST As Integer = 0
                        Dim EMpIndexSTUA As Integer = 0

                        ' With one employee, each command is built as a single line. The fields
                        ' are separated by the literal tab characters inside the string constants.
                        ' Start and end dates are written as yyyyMMdd from DOJ and DOR.
                        If EmployeeList.Count = 1 Then
                            CommandDelete = "data delete UserAuthorize "
                            CommandAdd1 = "data update user CardNo=" & CType(EmployeeList(EMpIndexST), Employee).EmployeeRFIDNumber & "	Pin=" & CType(EmployeeList(EMpIndexST), Employee).DeviceCode & "	Password=	Group=0	StartTime=" & CType(EmployeeList(EMpIndexST), Employee).DOJ.ToString("yyyyMMdd") & "	EndTime=" & CType(EmployeeList(EMpIndexST), Employee).DOR.ToString("yyyyMMdd") & ""
                            CommandAdd2 = "data update UserAuthorize Pin=" & CType(EmployeeList(EMpIndexSTUA), Employee).DeviceCode & "	AuthorizeTimezoneId=" & ObjAccessGroup.TimeZoneId & "	AuthorizeDoorId=" & CType(ControllerList(_firstIndex), Door).AuthorizedDoorId & ""
                        Else
                            CommandDelete = ""
                            CommandAdd1 = ""
                            CommandAdd2 = ""
                            ' With several employees, each pass appends one tab-separated line
                            ' ending in vbCrLf. The employee is indexed by EMpIndexST, which
                            ' starts at 0 and rises with the loop counter, so both point at the
                            ' same employee. For two employees, CommandAdd1 holds two "CardNo=…"
                            ' lines before the prefix is added.
                            For EMpIndexSTUA = 0 To EmployeeList.Count - 1
                                CommandDelete = "data delete UserAuthorize "
                                CommandAdd1 = CommandAdd1 & "CardNo=" & CType(EmployeeList(EMpIndexST), Employee).EmployeeRFIDNumber & "	Pin=" & CType(EmployeeList(EMpIndexST), Employee).DeviceCode & "	Password=	Group=0	StartTime=" & CType(EmployeeList(EMpIndexST), Employee).DOJ.ToString("yyyyMMdd") & "	EndTime=" & CType(EmployeeList(EMpIndexST), Employee).DOR.ToString("yyyyMMdd") & "" & vbCrLf
                                CommandAdd2 = CommandAdd2 & "Pin=" & CType(EmployeeList(EMpIndexST), Employee).DeviceCode & "	AuthorizeTimezoneId=" & ObjAccessGroup.TimeZoneId & "	AuthorizeDoorId=" & CType(ControllerList(_firstIndex), Door).AuthorizedDoorId & "" & vbCrLf
                                EMpIndexST = EMpIndexST + 1
                            Next
                            ' The "data update user " and "data update UserAuthorize " prefixes
                            ' are added once, at the front of all the lines. The lines were reset
                            ' to "" before the loop, so text from an earlier door does not carry
                            ' over.
                            CommandAdd1 = "data update user " & CommandAdd1
                            CommandAdd2 = "data update UserAuthorize " & CommandAdd2
                        End If

                        ' For each door, three rows are queued in this order: the UserAuthorize
                        ' delete, the user update, and then the UserAuthorize update. If one
                        ' insert fails, the rows already queued for this and earlier doors remain.
                        _cmdOne = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(CommandDelete, "'", "''") & "','" & CType(ControllerList(_firstIndex), Door).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                        MyExecuteNonQuery(_cmdOne)

                        _cmdST = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(CommandAdd1, "'", "''") & "','" & CType(ControllerList(_firstIndex), Door).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                        MyExecuteNonQuery(_cmdST)

                        _cmdSTUA = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                 Replace(CommandAdd2, "'", "''") & "','" & CType(ControllerList(_firstIndex), Door).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                        MyExecuteNonQuery(_cmdSTUA)
                    End If
                Next
            End If


        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Queues the same content once per list item. Items are cast to AccessGroup, and the
    ''' controller id is taken from that object.
    ''' </summary>
    Public Shared Sub DeleteAccessGroupCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerList As ArrayList, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            setupDB()
            _firstIndex = 0

            Do While (_firstIndex < ControllerList.Count)
                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(objControllerCommand.ControllerCommandContent, "'", "''") & "','" & CType(ControllerList(_firstIndex), AccessGroup).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)
                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Identical queueing to DeleteAccessGroupCommand, except that the items are cast to
    ''' Controller.
    ''' </summary>
    Public Shared Sub DeleteMultiGroupCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerList As ArrayList, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            setupDB()
            _firstIndex = 0

            Do While (_firstIndex < ControllerList.Count)
                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(objControllerCommand.ControllerCommandContent, "'", "''") & "','" & CType(ControllerList(_firstIndex), Controller).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)
                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' For each controller, queues "data delete holiday  " followed by the given content. This is
    ''' the same two-row order as AddHolidayControllerCommand.
    ''' </summary>
    Public Shared Sub DeleteHolidayControllerCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerList As ArrayList, ByRef objError As ErrorObj)
        Try
            Dim _cmdDelete As OleDbCommand
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            setupDB()
            _firstIndex = 0
            Do While (_firstIndex < ControllerList.Count)

                _cmdDelete = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    "data delete holiday  " & "','" & CType(ControllerList(_firstIndex), Controller).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmdDelete)

                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(objControllerCommand.ControllerCommandContent, "'", "''") & "','" & CType(ControllerList(_firstIndex), Controller).ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)

                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Marks one command as executed. It stores ExecutionStatus (quoted as text) and replaces the
    ''' 1900-01-01 ExecutionDate with the current time. An id with no matching row changes nothing
    ''' and raises no error here.
    ''' </summary>
    Public Shared Sub UpdateControllerCommand(ByVal ExecutionStatus As Integer, ByVal ControllerCommandId As Integer, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            setupDB()
            _cmd = New OleDbCommand("Update ControllerCommands set Status='" & CInt(ExecutionStatus) & "',ExecutionDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' where ControllerCommandId=  " & ControllerCommandId & "")
            MyExecuteNonQuery(_cmd)
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Queues each ';'-terminated piece of the content for ControllerId. For "p;q;r;", the split
    ''' has 4 parts, so "p", "q" and "r" are inserted in that order.
    ''' </summary>
    Public Shared Sub AddFirstCardCommand(ByRef objControllerCommand As ControllerCommand, ByVal ControllerId As Integer, ByRef objError As ErrorObj)
        Try
            Dim _cmd As OleDbCommand
            Dim _firstIndex As Integer
            setupDB()
            _firstIndex = 0
            Do While (_firstIndex < objControllerCommand.ControllerCommandContent.Split(";").Length - 1)
                _cmd = New OleDbCommand("Insert into ControllerCommands(CommandContent,ControllerId,CreatedDate,ExecutionDate,Status) values('" & _
                    Replace(objControllerCommand.ControllerCommandContent.Split(";")(_firstIndex), "'", "''") & "','" & ControllerId & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','1900-01-01','1')")
                MyExecuteNonQuery(_cmd)

                _firstIndex = _firstIndex + 1
            Loop
        Catch _Exception As Exception
            objError.Message = _Exception.Message
        Finally
            UnloadDB()
        End Try
    End Sub
End Class
End Namespace
