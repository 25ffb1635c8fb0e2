Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions

Namespace Manage

    Public Class LeaveTypeManagement
        Inherits DatabaseConnection



#Region "Add LeaveType"
        'Purpose:To add the LeaveType
        Public Shared Sub AddLeaveType(ByRef objLeaveType As LeaveType, ByRef objError As ErrorObj)
            Dim StrSQL As String
            Dim objReader As OleDb.OleDbDataReader
            Dim objCommand As OleDb.OleDbCommand
            'First function calls the function for validate LeaveType.Here we can pass only ByVal objLeaveType As LeaveType.
            'The return type of this function is string. If any validation error occurs the message is assigned to string.
            'Next line checks whether any error occur or not
            'If no error occur result should be "".
            'Otherwise it displays the message
            objError.Message = ValidateLeaveType(objLeaveType)
            ' On a validation failure nothing is opened or written. objError.Message already holds
            ' the validation text.
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()

                'if everything is OK then insert the record in the table
                StrSQL = "Insert into LeaveTypes(LeaveTypeFName,LeaveTypeSName,Gender,ConsiderWeeklyOff,ConsiderHoliday,MarkedAs,CarryForwardLimit,YearlyLimit,Description,IsAllowNegativeBalance) values(?,?,?,'" & objLeaveType.ConsiderWeeklyOff & "','" & objLeaveType.ConsiderHoliday & "',?,'" & CInt(objLeaveType.CarryforwardLimit) & "',?,?,'" & objLeaveType.IsAllowNegativeBalance & "')"
                ' CInt rounds halves to even, so a carry forward limit of 2.5 is stored as 2 and
                ' 3.5 as 4.
                objCommand = New OleDb.OleDbCommand(StrSQL)
                ' Names are stored trimmed, matching the trimmed comparison in ValidateLeaveType.
                objCommand.Parameters.AddWithValue("?", Trim(objLeaveType.LeaveTypeFName))
                objCommand.Parameters.AddWithValue("?", Trim(objLeaveType.LeaveTypeSName))
                ' If(x, "") stores empty text when the property is Nothing.
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.Gender, ""))
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.MarkedAs, ""))
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.YearlyLimit, ""))
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.Description, ""))
                MyExecuteNonQuery(objCommand)
                ' The highest LeaveTypeId with the full name just stored is taken as the id of the
                ' row just inserted. It is written back through the ByRef objLeaveType so the
                ' caller sees it.
                objCommand = New OleDb.OleDbCommand("Select max(LeaveTypeId) From LeaveTypes where LeaveTypeFName=?")
                objCommand.Parameters.AddWithValue("?", Trim(objLeaveType.LeaveTypeFName))
                objReader = MyExecuteReader(objCommand)
                If objReader.Read Then
                    objLeaveType.LeaveTypeId = objReader(0)
                End If

            Catch ex As Exception
                'If any error occur then assign the error message to the Parameter and returns message
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "Update LeaveType"
        'Purpose:To update the LeaveType
        Public Shared Sub UpdateLeaveType(ByRef objLeaveType As LeaveType, ByRef objError As ErrorObj)
            Dim StrSQL As String
            Dim objCommand As OleDb.OleDbCommand
            'First function calls the function for validate LeaveType.Here we can pass only ByVal objLeaveType As LeaveType.
            'The return type of this function is string. If any validation error occurs the message is assigned to string.
            'Next line checks whether any error occur or not
            'If no error occur result should be "".
            'Otherwise it displays the message
            objError.Message = ValidateLeaveType(objLeaveType)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()


                'if everything is OK then Update the record in the table
                StrSQL = "Update  LeaveTypes set LeaveTypeFName=?, LeaveTypeSName=?,YearlyLimit=?,Gender=?,CarryForwardLimit='" & CInt(objLeaveType.CarryforwardLimit) & "', ConsiderWeeklyOff=" & objLeaveType.ConsiderWeeklyOff & ", ConsiderHoliday=" & objLeaveType.ConsiderHoliday & ", MarkedAs=?,Description= ?,IsAllowNegativeBalance= '" & objLeaveType.IsAllowNegativeBalance & "' where LeaveTypeId=" & objLeaveType.LeaveTypeId & ""
                objCommand = New OleDb.OleDbCommand(StrSQL)
                objCommand.Parameters.AddWithValue("?", Trim(objLeaveType.LeaveTypeFName))
                objCommand.Parameters.AddWithValue("?", Trim(objLeaveType.LeaveTypeSName))
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.YearlyLimit, ""))
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.Gender, ""))
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.MarkedAs, ""))
                objCommand.Parameters.AddWithValue("?", If(objLeaveType.Description, ""))
                MyExecuteNonQuery(objCommand)

            Catch ex As Exception
                'If any error occur then assign the error message to the Parameter and returns message
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "Delete LeaveType"
        'Purpose:To Delete the LeaveType
        'this function not hard coded the record
        'we just update the status of the record to zero 
        'if the status any record is 0 then we will consider this record has deleted
        Public Shared Sub DeleteLeaveType(ByRef LeaveTypeId As Integer, ByRef objError As ErrorObj)
            Dim StrSQL As String
            Dim objReader As OleDb.OleDbDataReader
            'This command is used to delete the record.
            Dim objCommand As OleDb.OleDbCommand
            Try
                setupDB()

                ' Any LeaveEntries row with this id blocks the delete, whatever that row's own
                ' status is.
                objCommand = New OleDb.OleDbCommand("select 1 as LeaveEntryStatus From LeaveEntries where LeaveTypeId= " & LeaveTypeId & "")
                objReader = MyExecuteReader(objCommand)
                If objReader.Read Then
                    'if leave entries are found then the leave type can't be deleted
                    objError.Message = "You Can't delete.LeaveEntries exists for  selected LeaveType."
                    ' Leaving from inside the Try still runs the Finally, so UnloadDB is called on
                    ' this path too.
                    Exit Sub
                End If
                'We are not deleting the row in the table
                'we just the change the status of the record to zero(0)
                'In any queries we are checking wheather RecordStatus =1 only.
                'we are not showing the records which are not having 1
                StrSQL = "Update LeaveTypes set RecordStatus=0 , LeaveTypeFName= 'del_'+ LeaveTypeFName, LeaveTypeSName= 'del_'+ LeaveTypeSName where LeaveTypeId= " & LeaveTypeId & ""
                'This command is used to delete the record.
                objCommand = New OleDb.OleDbCommand(StrSQL)
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "Get the Leave Type  List"
        'Purpose:To get the Leave Type Name List
        Public Shared Sub GetLeaveTypeNamesList(ByRef objLeaveTypeList As ArrayList, ByRef objError As ErrorObj)
            Dim objReader As OleDb.OleDbDataReader
            Dim objCommand As New OleDb.OleDbCommand()
            Dim objRecord As RecordList
            Try
                setupDB()
                'To retrieve all information from table store into objReader
                objCommand.CommandText = "select * from LeaveTypes where Recordstatus=1 order by LeaveTypeId"
                objReader = MyExecuteReader(objCommand)
                While (objReader.Read())
                    objRecord = New RecordList
                    objRecord.Id = CInt(objReader.Item("LeaveTypeId"))

                    objRecord.Name = CStr(objReader.Item("LeaveTypeSName"))

                    'Add the record to Leave Type list array list object
                    objLeaveTypeList.Add(objRecord)
                    objRecord = Nothing
                End While
            Catch ex As Exception
                ' Items read before the error stay in the list.
                objError.Message = ex.Message                 'If any error then assign the error message to the Parameter and exit from the Sub
                Exit Sub
            Finally
                UnloadDB()
            End Try
        End Sub
        Public Shared Sub GetAllLeaveTypeList(ByRef objLeaveTypeList As ArrayList, ByRef objError As ErrorObj)
            Dim objReader As OleDb.OleDbDataReader
            Dim objCommand As New OleDb.OleDbCommand()
            Dim objRecord As RecordList
            Try
                setupDB()
                'To retrieve all information from table store into objReader
                objCommand.CommandText = "select * from LeaveTypes"
                objReader = MyExecuteReader(objCommand)
                While (objReader.Read())
                    objRecord = New RecordList
                    objRecord.Id = CInt(objReader.Item("LeaveTypeId"))

                    objRecord.Name = CStr(objReader.Item("LeaveTypeSName"))

                    'Add the record to Leave Type list array list object
                    objLeaveTypeList.Add(objRecord)
                    objRecord = Nothing
                End While
            Catch ex As Exception
                objError.Message = ex.Message                 'If any error then assign the error message to the Parameter and exit from the Sub
                Exit Sub
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "Get LeaveType Details by Leave Type id"
        'Purpose:Retrieve the required LeaveType information
        Public Shared Sub GetLeaveTypeDetailsById(ByRef objLeaveType As LeaveType, ByRef objError As ErrorObj)
            Dim objReader As OleDb.OleDbDataReader
            Dim objCommand As New OleDb.OleDbCommand()
            Try
                setupDB()

                'This query returns the record which has record status =1 and the given LeaveType id
                objCommand.CommandText = "select * from LeaveTypes where Recordstatus=1 and LeaveTypeId= " & objLeaveType.LeaveTypeId & ""
                objReader = MyExecuteReader(objCommand)
                If (objReader.Read()) Then
                    objLeaveType.LeaveTypeFName = objReader.Item("LeaveTypeFName")
                    objLeaveType.LeaveTypeSName = objReader.Item("LeaveTypeSName")
                    objLeaveType.Gender = objReader.Item("Gender")
                    objLeaveType.YearlyLimit = objReader.Item("YearlyLimit")
                    ' Only Description goes through ToString, so a database null there becomes "".
                    objLeaveType.Description = objReader.Item("Description").ToString()
                    objLeaveType.CarryforwardLimit = objReader.Item("CarryForwardLimit")
                    objLeaveType.ConsiderHoliday = CInt(objReader.Item("ConsiderHoliday"))
                    objLeaveType.ConsiderWeeklyOff = CInt(objReader.Item("ConsiderWeeklyOff"))
                    objLeaveType.MarkedAs = CStr(objReader.Item("MarkedAs"))
                    objLeaveType.IsAllowNegativeBalance = CInt(objReader.Item("IsAllowNegativeBalance"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB()
            End Try

        End Sub


        'Purpose:Retrieve the required LeaveType information
        Public Shared Sub GetLeaveTypeDetails(ByRef objdataView As DataView, ByRef objError As ErrorObj)
            Dim objCommand As New OleDb.OleDbCommand()
            Dim objdataset As DataSet
            Try
                setupDB()

                'Select the columns which you want to show to the user in simple datagrid 
                'This query returns all records which have record status =1
                objCommand.CommandText = "select * from LeaveTypes where Recordstatus=1 order by LeaveTypeSName "
                objdataset = New DataSet()
                'This function is used to run the query
                MyFill(objCommand, objdataset)
                objdataView = objdataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB()
            End Try

        End Sub
#End Region

#Region "Validate LeaveType"
        'Purpose:To check the validity of the data
        Public Shared Function ValidateLeaveType(ByVal ObjLeaveType As LeaveType) As String
            Dim objCommand As OleDb.OleDbCommand
            Dim objReader As OleDb.OleDbDataReader
            'This function is used to get data from the table.
            'If the data is already present we get atleast one record
            'Validate LeaveType Full Name
            If Trim(ObjLeaveType.LeaveTypeFName) = "" Then
                Return "Please enter Leave Type Full Name."
            End If
            'Validate LeaveType Short Name
            If Trim(ObjLeaveType.LeaveTypeSName) = "" Then
                Return "Please enter Leave Type Short Name."
            End If
            ' The length is measured before trimming. 250 characters pass and 251 fail. The short
            ' name limit below is 50 in the same way.
            If Len(ObjLeaveType.LeaveTypeFName) > 250 Then
                Return "Please enter Leave Type Full Name with less than 250 characters."
            End If
            If Len(ObjLeaveType.LeaveTypeSName) > 50 Then
                Return "Please enter Leave Type Short Name with less than 50 characters."
            End If
            ' In VB a Nothing string compares equal to "", so a missing Gender is rejected as
            ' well.
            If (ObjLeaveType.Gender = "") Then
                Return "Please Select Gender Type."
            End If
            If CheckSpecialCharacters(ObjLeaveType.LeaveTypeFName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If

            If CheckSpecialCharacters(ObjLeaveType.LeaveTypeSName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If
            If (Not (ValidateNumeric(ObjLeaveType.YearlyLimit))) Then
                Return "Yearly Limits Should be Numeric only."
            End If
            If (Not (ValidateNumeric(ObjLeaveType.CarryforwardLimit))) Then
                Return "Carry forward Limit  Should be Numeric only."
            End If

            Try
                setupDB()
                'This Command retrieves the LeaveType Id if the LeaveType Full Name or LeaveType Short Name
                'is presnt.
                objCommand = New OleDb.OleDbCommand("Select LeaveTypeId From LeaveTypes Where (LeaveTypeFName=  ? or LeaveTypeSName=  ?) and LeaveTypeId <> " & ObjLeaveType.LeaveTypeId & "  and RecordStatus=1 ")
                objCommand.Parameters.AddWithValue("?", Trim(ObjLeaveType.LeaveTypeFName))
                objCommand.Parameters.AddWithValue("?", Trim(ObjLeaveType.LeaveTypeSName))
                objReader = MyExecuteReader(objCommand)
                If objReader.Read Then
                    Return "LeaveType Full Name or LeaveType Short Name already exists"
                End If
            Catch ex As Exception
                ' A database error becomes the validation message, so Add and Update stop without
                ' writing.
                Return ex.Message
            Finally
                UnloadDB()
            End Try

            ' An empty string means valid. Callers test for exactly "".
            Return ""


        End Function
#End Region


    End Class
End Namespace
