Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Public Class LinkageSettingManagement


        Inherits DatabaseConnection

#Region "Get All Linkage Setting"
        'Purpose:Retrieve Linkage Setting information
        Public Shared Sub GetLinkageSettings(ByRef objdataView As DataView, ByVal ControllerId As Integer, ByRef objError As ErrorObj)
            Dim objCommand As New OleDb.OleDbCommand()
            Dim objdataset As DataSet
            Try
                setupDB()

                'Select the controllere records For controller which you want to show to the user in Datagrid 
                'for this controller atleast one record is must 
                'This query returns all records from LinkageSettings  table which have record status =1 
                objCommand.CommandText = "SELECT LinkageSettings.LinkageSettingId, LinkageSettings.LinkageSettingName, LinkageSettings.ControllerId, LinkageSettings.EventType, LinkageSettings.InAddr, LinkageSettings.OutType, LinkageSettings.OutAddr, LinkageSettings.OutTime, LinkageSettings.Reserved, LinkageSettings.RecordStatus, Controllers.ControllerName FROM LinkageSettings INNER JOIN Controllers ON LinkageSettings.ControllerId = Controllers.ControllerId where Controllers.RecordStatus=1 and LinkageSettings.RecordStatus=1 and LinkageSettings.ControllerId=" & ControllerId & ""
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

#Region "Add Linkage Setting"
        'Purpose:Adding the Linkage Setting
        Public Shared Sub AddLinkageSetting(ByRef ObjLinkageSetting As LinkageSetting, ByRef objError As ErrorObj)
            Dim StrSQL As String
            Dim objReader As OleDb.OleDbDataReader
            Dim objCommand As OleDb.OleDbCommand
            'First function calls the function for validate LinkageSetting.Here we can pass only ByVal ObjLinkageSetting As LinkageSetting.
            'The return type of this function is string. If any validation error occurs the message is assigned to string.
            'Next line checks whether any error occur or not
            'If no error occur result should be "".
            'Otherwise it displays the message
            objError.Message = ValidateLinkageSetting(ObjLinkageSetting)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                'if everything is OK then insert the record in the table
                StrSQL = "Insert into LinkageSettings(LinkageSettingName,ControllerId,EventType,InAddr,OutType,OutAddr,OutTime,Reserved,RecordStatus) values(?," & ObjLinkageSetting.ControllerId & ",?,?,?,?,?,?,1)"
                objCommand = New OleDb.OleDbCommand(StrSQL)
                objCommand.Parameters.AddWithValue("?", Trim(ObjLinkageSetting.LinkageSettingName))
                ' If(x, "") stores empty text when the property is Nothing.
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.EventType, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.InAddr, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.OutType, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.OutAddr, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.OutTime, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.Reserved, ""))
                MyExecuteNonQuery(objCommand)
                ' The highest LinkageSettingId is taken as the new row's id and written back
                ' through the ByRef object.
                objCommand = New OleDb.OleDbCommand("Select max(LinkageSettingId) From LinkageSettings")
                objReader = MyExecuteReader(objCommand)
                If objReader.Read Then
                    ObjLinkageSetting.LinkageSettingId = objReader(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                ' UnloadDB runs on success and on error alike.
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "Update LinkageSetting"
        'Purpose:To Update the ObjLinkageSetting
        Public Shared Sub UpdateLinkageSetting(ByRef ObjLinkageSetting As LinkageSetting, ByRef objError As ErrorObj)
            Dim StrSQL As String
            Dim objCommand As OleDb.OleDbCommand
            'First function calls the function for validate LinkageSetting.Here we can pass only ByVal ObjLinkageSetting As LinkageSetting.
            'The return type of this function is string. If any validation error occurs the message is assigned to string.
            'Next line checks whether any error occur or not
            'If no error occur result should be "".
            'Otherwise it displays the message
            objError.Message = ValidateLinkageSetting(ObjLinkageSetting)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                'if everything is OK then Update the record in the table
                StrSQL = "Update LinkageSettings set LinkageSettingName=?,ControllerId='" & ObjLinkageSetting.ControllerId & "',EventType=?,InAddr=?,OutType=?,OutAddr=?,OutTime=?,Reserved= ?  where RecordStatus=1 and LinkageSettingId=" & ObjLinkageSetting.LinkageSettingId & ""
                objCommand = New OleDb.OleDbCommand(StrSQL)
                objCommand.Parameters.AddWithValue("?", Trim(ObjLinkageSetting.LinkageSettingName))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.EventType, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.InAddr, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.OutType, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.OutAddr, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.OutTime, ""))
                objCommand.Parameters.AddWithValue("?", If(ObjLinkageSetting.Reserved, ""))
                MyExecuteNonQuery(objCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "Delete LinkageSetting"
        'Purpose:To Delete the LinkageSetting
        'this function not hard coded the record
        'we just update the status of the record to zero 
        'if the status any record is 0 then we will consider this record has deleted
        Public Shared Sub DeleteLinkageSetting(ByRef LinkageSettingId As Integer, ByRef objError As ErrorObj)
            Dim StrSQL As String
            'This command is used to delete the record.
            Dim objCommand As OleDb.OleDbCommand
            Try
                setupDB()
                'We are not deleting the row in the table
                'we just the change the status of the record to zero
                'In any queries we are checking wheather RecordStatus =1 only.
                'we are not showing the records which are not having 1
                StrSQL = "Update LinkageSettings set RecordStatus=0, LinkageSettingName= 'del_'+ LinkageSettingName   where LinkageSettingId= " & LinkageSettingId & ""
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

#Region "Validate LinkageSetting"
        'Purpose:To check the validity of the data
        Public Shared Function ValidateLinkageSetting(ByVal objLinkageSetting As LinkageSetting) As String
            Dim objCommand As OleDb.OleDbCommand
            Dim objReader As OleDb.OleDbDataReader
            'This function is used to get data from the table.
            'If the data is already present we get atleast one record
            'Check Length of the Linkage Setting Name
            If Trim(objLinkageSetting.LinkageSettingName) = "" Then
                Return "Please enter Linkage Setting Name."
            End If
            If Len(objLinkageSetting.LinkageSettingName) > 50 Then
                Return "Please enter  Linkage Setting Name with less than 50 characters."
            End If
            ' A ControllerId of 0 means no controller was chosen.
            If objLinkageSetting.ControllerId = 0 Then
                Return "Please select  Controller ."
            End If
            Try
                'This function is used to open the database.
                setupDB()
                'This Command retrieves the LinkageSettingId  if  the LinkageSetting Name already exists
                objCommand = New OleDb.OleDbCommand("Select LinkageSettingId From LinkageSettings where (LinkageSettingName=? or  (EventType=? and InAddr=? and OutType=? and OutAddr=?) ) and  ControllerId=" & objLinkageSetting.ControllerId & "  and  LinkageSettingId<>" & objLinkageSetting.LinkageSettingId & " and  RecordStatus = 1")
                objCommand.Parameters.AddWithValue("?", If(objLinkageSetting.LinkageSettingName, ""))
                objCommand.Parameters.AddWithValue("?", If(objLinkageSetting.EventType, ""))
                objCommand.Parameters.AddWithValue("?", If(objLinkageSetting.InAddr, ""))
                objCommand.Parameters.AddWithValue("?", If(objLinkageSetting.OutType, ""))
                objCommand.Parameters.AddWithValue("?", If(objLinkageSetting.OutAddr, ""))
                objReader = MyExecuteReader(objCommand)
                If objReader.Read Then
                    'if record is found already then return already record found error
                    Return "Linkage Setting already exists."
                End If
            Catch ex As Exception
                ' A database error is returned as the validation message, which stops Add and
                ' Update.
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            ' An empty string means valid.
            Return ""
        End Function
#End Region

#Region "Get Linkage Setting Details"
        'Purpose:Retrieve the required LinkageSetting information
        Public Shared Sub GetLinkageSettingDetailsById(ByRef objLinkageSetting As LinkageSetting, ByRef objError As ErrorObj)
            Dim objCommand As New OleDb.OleDbCommand()
            Dim objReader As OleDb.OleDbDataReader
            Try
                setupDB()
                ' If no active setting has this id, the object is left unchanged and no error is
                ' set. ControllerId is not read back, so the object keeps the value it came in
                ' with.
                objCommand.CommandText = "select * from LinkageSettings where LinkageSettingId= " & objLinkageSetting.LinkageSettingId & " and RecordStatus=1 "
                objReader = MyExecuteReader(objCommand)
                If (objReader.Read()) Then
                    objLinkageSetting.LinkageSettingName = CStr(objReader.Item("LinkageSettingName"))
                    objLinkageSetting.EventType = objReader("EventType")
                    objLinkageSetting.InAddr = objReader("InAddr")
                    objLinkageSetting.OutType = objReader("OutType")
                    objLinkageSetting.OutAddr = objReader("OutAddr")
                    objLinkageSetting.OutTime = objReader("OutTime")
                    objLinkageSetting.Reserved = objReader("Reserved")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Exit Sub
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region


    End Class
End Namespace
