' Backs a device management page. It lists devices in an Obout grid, saves or deletes device
' records through grid callbacks, and queues text commands for the device in the first selected
' row. Page_Load requires a logged-in session user on every request, then runs CheckPermission,
' and binds the grid only on the first request; RebindGrid repeats that binding when called.
' Commands reach the helpers by two routes. The grid's AddDeviceCommand callback writes its result
' into the record's Error field, and the server-click handlers show theirs through ShowMessage as
' a browser alert. All helpers share one ErrorObj convention, where an empty Message means
' success. Helpers that also update the stored device replace the caller's ErrorObj, so the caller
' sees the outcome of that second step.
Partial Class Manage_DeviceList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles the Load event of the Page control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' With no session user, a script navigates the parent window to the login page.
        ' Response.Write does not end the request, so the rest of the method sits in the Else
        ' branch and does not run.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            ' Permission is checked on every request, postbacks included, and before any binding.
            ' A user without DeviceManagement is redirected, which ends the response before the
            ' grid is touched.
            CheckPermission()
            ' Binding happens only on the first request, so postbacks keep the grid's existing
            ' state. RebindGrid reloads the data when fresh rows are needed.
            If IsPostBack = False Then
                PopulateDataGrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the permission.
    ''' </summary>
    Sub CheckPermission()

        ' Users whose permission list lacks DeviceManagement go to the permissions page. The Else
        ' branch below runs only for users who hold it.
        If Not CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("DeviceManagement") Then
            'Display no permission message
            Response.Redirect("~/UserPermissions.aspx")
        Else

            'Hide Edit

            If Not CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("DeviceManagement") Then
                For i As Integer = 0 To grid_Devices.Columns.Count - 1
                    If grid_Devices.Columns(i).HeaderText = "Edit" Then
                        grid_Devices.Columns(i).HeaderText = ""
                        grid_Devices.Columns(i).Visible = False
                        Exit For
                    End If
                Next
            End If


            'Hide Delete

            If Not CType(Session("LoginUser"), eTimeTrackLiteLibrary.Data.Admin.User).PermissionNameList.Contains("DeviceManagement") Then
                For i As Integer = 0 To grid_Devices.Columns.Count - 1
                    If grid_Devices.Columns(i).HeaderText = "Delete" Then
                        grid_Devices.Columns(i).HeaderText = ""
                        grid_Devices.Columns(i).Visible = False
                        Exit For
                    End If
                Next
            End If


            'Remove HeaderName
            For i As Integer = 0 To grid_Devices.Columns.Count - 1
                ' Any Edit or Delete column still visible at this point keeps its buttons but
                ' shows a blank header.
                If grid_Devices.Columns(i).HeaderText = "Delete" Or grid_Devices.Columns(i).HeaderText = "Edit" Then
                    grid_Devices.Columns(i).HeaderText = ""
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Populates the data grid.
    ''' </summary>
    Sub PopulateDataGrid()
        Dim objDataView As New DataView
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' GetDeviceDetails fills objDataView in place and reports trouble through
        ' objErrorObj.Message, following the same empty-means-success convention as the rest of
        ' the page.
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceDetails(objDataView, objErrorObj)
        ' The upper-case columns are renamed to the mixed-case names that the grid and the
        ' SelectedRecords(0) lookups use, such as SerialNumber, DeviceId and DeviceSName.
        objDataView.Table.Columns("LASTPING").ColumnName = "LastPing"
        objDataView.Table.Columns("DEVICEID").ColumnName = "DeviceId"
        objDataView.Table.Columns("DEVICESNAME").ColumnName = "DeviceSName"
        objDataView.Table.Columns("SERIALNUMBER").ColumnName = "SerialNumber"
        ' When no exact match exists, DataColumnCollection lookups fall back to a case-insensitive
        ' match. These lower-case names therefore resolve to the columns already renamed above,
        ' and the names stay as they are.
        objDataView.Table.Columns("lastping").ColumnName = "LastPing"
        objDataView.Table.Columns("deviceid").ColumnName = "DeviceId"
        ' The grid is bound only when the load reported no error. On error, the grid keeps
        ' whatever it showed before.
        If objErrorObj.Message <> "" Then
        Else
            grid_Devices.DataSource = objDataView
            grid_Devices.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Adds the record.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Obout.Grid.GridRecordEventArgs" /> instance containing the event data.</param>
    Public Sub InsertRecord(ByVal sender As Object, ByVal e As Obout.Grid.GridRecordEventArgs)

        ' Handles both adding and editing a device: the hidden device id decides which. The
        ' outcome text is written back into the record's Error field for the grid to display.
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim objMsgAddorUpdate As String = ""
        Dim objDeviceBO As New eTimeTrackLiteLibrary.Data.Master.Device
        objDeviceBO.ConnectionType = drp_ConnectionType.Value

        ' Maps the dropdown's display text to the stored direction code; for example, "Alternate
        ' In/Out Device" becomes "altinout". Text that matches none of the four leaves
        ' DeviceDirection as the new object set it.
        If drp_DeviceDiretion.Value = "In Device" Then
            objDeviceBO.DeviceDirection = "in"
        ElseIf drp_DeviceDiretion.Value = "Out Device" Then
            objDeviceBO.DeviceDirection = "out"
        ElseIf drp_DeviceDiretion.Value = "Alternate In/Out Device" Then
            objDeviceBO.DeviceDirection = "altinout"
        ElseIf drp_DeviceDiretion.Value = "System Direction(In/Out) Device" Then
            objDeviceBO.DeviceDirection = "inout"
        End If

        objDeviceBO.DeviceFName = Trim(txt_DeviceFName.Text)
        objDeviceBO.DeviceSName = Trim(txt_DeviceShortName.Text)
        objDeviceBO.TimeZone = Trim(txt_TimeZone.Text)

        ' Only the exact text "Tcp/IP" keeps the entered IP address; every other connection type
        ' stores an empty IP. Baud rate and COM port are blank in both branches.
        If objDeviceBO.ConnectionType = "Tcp/IP" Then
            objDeviceBO.IpAddress = Trim(txt_IpAddress.Text)
            objDeviceBO.BaudRate = ""
            objDeviceBO.ComPort = ""
        Else
            objDeviceBO.IpAddress = ""
            objDeviceBO.BaudRate = ""
            objDeviceBO.ComPort = ""
        End If


        objDeviceBO.SerialNumber = Trim(txt_SerialNo.Text)
        ' The device type comes from the grid record's ShiftType field, not from a page control
        ' like the fields above.
        objDeviceBO.DeviceType = e.Record("ShiftType")
        objDeviceBO.DeviceId = Hdn_DeviceId.Value
        objDeviceBO.CommKey = "0"

        ' DeviceId is converted to Integer here, so the hidden field must hold numeric text. A
        ' value of 0 adds a new device; any other value, for example 7, updates the device with
        ' that id.
        Dim objDeviceId As Integer = objDeviceBO.DeviceId
        Select Case objDeviceId
            Case 0
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDevice(objDeviceId, objDeviceBO, objErrorObj)
                objMsgAddorUpdate = "Added"

            Case Else
                eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceById(objDeviceBO, objErrorObj)
                objMsgAddorUpdate = "Updated"
        End Select

        ' An empty Message after either call means success and yields text such as "Device Added
        ' Successfully". Otherwise the library's message is shown unchanged.
        If objErrorObj.Message = "" Then
            e.Record("Error") = "Device " & objMsgAddorUpdate & " Successfully"
        Else
            e.Record("Error") = objErrorObj.Message
        End If
    End Sub

    ''' <summary>
    ''' Adds the device command.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Obout.Grid.GridRecordEventArgs" /> instance containing the event data.</param>
    ''' <returns></returns>
    Public Function AddDeviceCommand(ByVal sender As Object, ByVal e As Obout.Grid.GridRecordEventArgs) As Boolean
        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' Dispatches on the record's Action text to one command helper. Each matched branch writes
        ' its result into e.Record("Error") and returns True. An unrecognised action returns False
        ' and leaves the record untouched.
        If e.Record("Action") = "ClearAdminPrivilege" Then
            ClearAdminPrivilege(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True

        ElseIf e.Record("Action") = "ClearLogs" Then
            ClearLogs(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True
        ElseIf e.Record("Action") = "ResetTransactionStamp" Then

            ResetTranSactionStamp(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True
        ElseIf e.Record("Action") = "ResetOpStamp" Then
            ResetOpStamp(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True

        ElseIf e.Record("Action") = "Ip Address" Then
            ChangeIpAddress(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True
        ElseIf e.Record("Action") = "Card Key" Then
            ChangeCardKey(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True
        ElseIf e.Record("Action") = "SubNetMask" Then
            ChangeSubNetMask(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True
        ElseIf e.Record("Action") = "GateWay" Then
            ChangeGateWay(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True
        ElseIf e.Record("Action") = "RestartDevice" Then
            RestartDevice(objErrorObj)
            If objErrorObj.Message = "" Then
                e.Record("Error") = "Command Added Successfully "
            Else
                e.Record("Error") = objErrorObj.Message
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Handles the onserverclick event of the btn_ClearAdminPrivilege control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Public Sub btn_ClearAdminPrivilege_onserverclick(ByVal sender As Object, ByVal e As EventArgs)
        ' The check only confirms that SelectedRecords is not Nothing. The helper reads
        ' SelectedRecords(0), so at least one row must actually be selected.
        If grid_Devices.SelectedRecords IsNot Nothing Then
            Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            ClearAdminPrivilege(objErrorObj)
            ShowMessage(objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Handles the onserverclick event of the btn_ClearLogsFromDevice control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Public Sub btn_ClearLogsFromDevice_onserverclick(ByVal sender As Object, ByVal e As EventArgs)
        If grid_Devices.SelectedRecords IsNot Nothing Then
            Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            ClearLogs(objErrorObj)
            ShowMessage(objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Handles the onserverclick event of the btn_ResetTransactionStamp control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Public Sub btn_ResetTransactionStamp_onserverclick(ByVal sender As Object, ByVal e As EventArgs)
        If grid_Devices.SelectedRecords IsNot Nothing Then
            Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            ResetTranSactionStamp(objErrorObj)
            ShowMessage(objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Handles the onserverclick event of the btn_UploadUsersToDevice control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Public Sub btn_UploadUsersToDevice_onserverclick(ByVal sender As Object, ByVal e As EventArgs)
        If grid_Devices.SelectedRecords IsNot Nothing Then
            ' Only the first selected row is used. Its serial number, id and short name are passed
            ' to the upload page as query-string values.
            Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
            Dim strDeviceId As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("DeviceId")
            Dim strDeviceName As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("DeviceSName")
            Dim strRedirectUrl As String = "UploadUsersToDevice.aspx?DeviceId=" & strDeviceId & "&SerialNumber=" & strSerialNumber & "&DeviceName=" & strDeviceName
            Response.Redirect(strRedirectUrl)

        End If
    End Sub


    ''' <summary>
    ''' Handles the onserverclick event of the btn_RestartDevice control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Public Sub btn_RestartDevice_onserverclick(ByVal sender As Object, ByVal e As EventArgs)
        If grid_Devices.SelectedRecords IsNot Nothing Then
            Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            RestartDevice(objErrorObj)
            ShowMessage(objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Handles the onserverclick event of the btn_ResetOpStamp control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Public Sub btn_ResetOpStamp_onserverclick(ByVal sender As Object, ByVal e As EventArgs)
        If grid_Devices.SelectedRecords IsNot Nothing Then
            Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            ResetOpStamp(objErrorObj)
            ShowMessage(objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Shows the message.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ShowMessage(ByVal objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        Dim errorMessage As String
        ' An empty Message is reported as success. Otherwise the validation or library message is
        ' shown.
        If objErrorObj.Message = "" Then
            errorMessage = "Command Added Succesfully."
        Else
            errorMessage = objErrorObj.Message
        End If

        Dim strScript As String
        ' JavaScriptStringEncode escapes quotes and line breaks, so a message such as Can't
        ' connect stays inside the single-quoted alert string.
        strScript = "<script language=JavaScript> alert('" + System.Web.HttpUtility.JavaScriptStringEncode(errorMessage) + "'); </script>"
        ' Under the fixed key "regJSval", a second registration in the same request is ignored, so
        ' at most one alert appears per response.
        Page.RegisterStartupScript("regJSval", strScript)
    End Sub

    ''' <summary>
    ''' Deletes the record.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Obout.Grid.GridRecordEventArgs" /> instance containing the event data.</param>
    Public Sub DeleteRecord(ByVal sender As Object, ByVal e As Obout.Grid.GridRecordEventArgs)
        ' The device to delete is taken from the hidden id field, not from the grid record. It is
        ' converted to Integer, so the field must hold numeric text.
        Dim objDeviceId As Integer = Hdn_DeviceId.Value

        Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.DeviceManagement.DeleteDeviceById(objDeviceId, objErrorObj)
        ' A non-empty Message from DeleteDeviceById is shown as the result; otherwise a fixed
        ' success text is shown.
        If objErrorObj.Message <> "" Then
            e.Record("Error") = objErrorObj.Message
        Else
            e.Record("Error") = "Device deleted successfully."
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the grid.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Public Sub RebindGrid(ByVal sender As Object, ByVal e As EventArgs)
        ' Reloads the devices from the library, repeats the column renaming and rebinds the grid.
        PopulateDataGrid()
    End Sub

    ''' <summary>
    ''' Clears the admin privilege.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ClearAdminPrivilege(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        ' Every command helper follows the same pattern. It builds a DeviceCommand with a title,
        ' command text and type, stamps it with the current time to the minute in yyyy-MM-dd HH:mm
        ' form, and queues it for the first selected row's serial number through AddDeviceCommand,
        ' which reports into objErrorObj.
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        ' bdate is passed as the same fixed value in every command helper.
        Dim bdate As String = "1900-01-01"

        ' This line throws if no row is selected, because SelectedRecords(0) is read directly.
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        objDeviceCommandBO.Title = "Clear Admin Privilege"
        objDeviceCommandBO.DeviceCommand = ""
        objDeviceCommandBO.Type = "Clear Admin Privilege"

        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

    End Sub

    ''' <summary>
    ''' Clears the logs.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ClearLogs(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")

        objDeviceCommandBO.Title = "Clear Logs"
        ' Command text takes the form C:UniqueId:<command> followed by a line feed; here the
        ' command is CLEAR LOG.
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:CLEAR LOG" & vbLf
        objDeviceCommandBO.Type = "Clear Logs"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

    End Sub

    ''' <summary>
    ''' Restarts the device.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub RestartDevice(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        objDeviceCommandBO.Title = "REBOOT"
        ' Uses the same command form as the other helpers, with REBOOT as the command. The title
        ' and type are both "REBOOT".
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:REBOOT" & vbLf
        objDeviceCommandBO.Type = "REBOOT"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

    End Sub

    ''' <summary>
    ''' Resets the op stamp.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ResetOpStamp(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        objDeviceCommandBO.Title = "Reset OpStamp"
        ' Sends CHECK, the same command text as ResetTranSactionStamp. The two differ only in
        ' title, type and which stored stamp is cleared afterwards.
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:CHECK" & vbLf
        objDeviceCommandBO.Type = "Reset OpStamp"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

        ' The stored OpStamp is set to "0" only after the command has been queued without error.
        If objErrorObj.Message = "" Then
            Dim objOpStamp As String = "0"
            ' A fresh ErrorObj replaces the caller's object through the ByRef parameter, so the
            ' caller sees this update's result. With ByVal, the caller would keep the earlier,
            ' empty object and never see an update failure.
            objErrorObj = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceOpStampBySerialNumber(strSerialNumber, objOpStamp, objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Resets the tran saction stamp.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ResetTranSactionStamp(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        objDeviceCommandBO.Title = "Reset Transaction Stamp"
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:CHECK" & vbLf
        objDeviceCommandBO.Type = "Reset Transaction Stamp"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

        ' As in ResetOpStamp, the stored transaction stamp is set to "0" only after the command is
        ' queued. A fresh ErrorObj carries that second result back to the caller.
        If objErrorObj.Message = "" Then
            Dim objTransactionStamp As String = "0"
            objErrorObj = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(strSerialNumber, objTransactionStamp, objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Changes the key of the card.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ChangeCardKey(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        ' The card key shares the txt_ChangeIpAddress box with the IP, gateway and subnet changes.
        ' Blank or whitespace-only input is rejected before anything is queued.
        If Trim(txt_ChangeIpAddress.Text) = "" Then
            objErrorObj.Message = "Please Enter The Card Key. "
            Exit Sub
        End If

        ' Control characters are refused because the value goes into a command that ends with a
        ' line feed. An embedded line break would end the command early and start a new line.
        If ContainsControlCharacter(txt_ChangeIpAddress.Text) Then
            objErrorObj.Message = "Please Enter A Valid Card Key. "
            Exit Sub
        End If

        ' Unlike the IP, gateway and subnet helpers, this helper trims the card key before placing
        ' it into the command.
        Dim strNewIpAddress As String = Trim(txt_ChangeIpAddress.Text)
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        objDeviceCommandBO.Title = "Change CardKey"
        ' SET OPTION CardKey=<value> is queued for the first selected device. No stored device
        ' field is changed here.
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:SET OPTION CardKey=" & strNewIpAddress & vbLf
        objDeviceCommandBO.Type = "Change CardKey"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)
    End Sub

    ''' <summary>
    ''' Changes the ip address.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ChangeIpAddress(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        ' Whitespace-only text counts as empty, so a value must contain at least one visible
        ' character.
        If Trim(txt_ChangeIpAddress.Text) = "" Then
            objErrorObj.Message = "Please Enter New IpAddress. "
            Exit Sub
        End If

        If ContainsControlCharacter(txt_ChangeIpAddress.Text) Then
            objErrorObj.Message = "Please Enter A Valid IpAddress. "
            Exit Sub
        End If

        ' The value is used as typed, without trimming, both in the command and in the stored IP
        ' update below.
        Dim strNewIpAddress As String = txt_ChangeIpAddress.Text
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim ObjInt As Integer
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        ' The row's DeviceId is converted to Integer so the stored IP can be updated by id after
        ' the command is queued.
        ObjInt = CType(grid_Devices.SelectedRecords(0), Hashtable)("DeviceId")
        objDeviceCommandBO.Title = "Change IpAddress"
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:SET OPTION IPAddress=" & strNewIpAddress & vbLf
        objDeviceCommandBO.Type = "Change IpAddress"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

        ' Only when queuing succeeded is the stored IP updated straight away. The result is
        ' reported through a fresh ErrorObj, as in ResetOpStamp, so an update failure reaches the
        ' caller.
        If objErrorObj.Message = "" Then
            objErrorObj = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceIpAddressById(strNewIpAddress, ObjInt, objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Changes the gate way.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ChangeGateWay(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        ' Uses the same blank and control-character checks as the other changes that read
        ' txt_ChangeIpAddress.
        If Trim(txt_ChangeIpAddress.Text) = "" Then
            objErrorObj.Message = "Please Enter GateWay. "
            Exit Sub
        End If

        If ContainsControlCharacter(txt_ChangeIpAddress.Text) Then
            objErrorObj.Message = "Please Enter A Valid GateWay. "
            Exit Sub
        End If

        Dim strNewGateWay As String = txt_ChangeIpAddress.Text
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        objDeviceCommandBO.Title = "Change GateWay"
        ' GATEIPAddress is the option name sent for the gateway. Only the command is queued; no
        ' stored device value changes.
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:SET OPTION GATEIPAddress=" & strNewGateWay & vbLf
        objDeviceCommandBO.Type = "Change GateWay"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

        'Not updating GateWay because we recieve response from device when device restarts

    End Sub

    ''' <summary>
    ''' Changes the sub net mask.
    ''' </summary>
    ''' <param name="objErrorObj">The object error obj.</param>
    Public Sub ChangeSubNetMask(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        ' Uses the same blank and control-character checks as the other changes that read
        ' txt_ChangeIpAddress.
        If Trim(txt_ChangeIpAddress.Text) = "" Then
            objErrorObj.Message = "Please Enter SubNetMask. "
            Exit Sub
        End If

        If ContainsControlCharacter(txt_ChangeIpAddress.Text) Then
            objErrorObj.Message = "Please Enter A Valid SubNetMask. "
            Exit Sub
        End If

        Dim strNewSubNetMask As String = txt_ChangeIpAddress.Text
        Dim objDeviceCommandBO As New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim adate As String = Now.ToString("yyyy-MM-dd HH:mm")
        Dim bdate As String = "1900-01-01"
        Dim strSerialNumber As String = CType(grid_Devices.SelectedRecords(0), Hashtable)("SerialNumber")
        objDeviceCommandBO.Title = "Change SubNetMask"
        ' NetMask is the option name sent for the subnet mask. As with the gateway, only the
        ' command is queued.
        objDeviceCommandBO.DeviceCommand = "C:UniqueId:SET OPTION NetMask=" & strNewSubNetMask & vbLf
        objDeviceCommandBO.Type = "Change SubNetMask"
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommandBO, adate, bdate, objErrorObj)

        'Not updating SubNetMask because we recieve response from device when device restarts
    End Sub

    Private Shared Function ContainsControlCharacter(ByVal value As String) As Boolean
        If value Is Nothing Then
            Return False
        End If
        For Each c As Char In value
            If Char.IsControl(c) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Handles the Click event of the btn_SaveChange control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub btn_SaveChange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_SaveChange.Click

        ' Runs only when SelectedRecords is not Nothing. Each helper then reads the first selected
        ' row, so a row must be selected.
        If grid_Devices.SelectedRecords IsNot Nothing Then
            Dim objErrorObj As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            ' hdn_DeviceComm selects which change to apply, and the label is set to the same text.
            ' Here "SubnetMask" is matched, while the grid callback matches "SubNetMask", so each
            ' route needs its own spelling.
            If hdn_DeviceComm.Value = "Ip Address" Then
                lbl_ChangeName.Text = "Ip Address"

                ChangeIpAddress(objErrorObj)
            ElseIf hdn_DeviceComm.Value = "SubnetMask" Then
                lbl_ChangeName.Text = "SubnetMask"

                ChangeSubNetMask(objErrorObj)
            ElseIf hdn_DeviceComm.Value = "Card Key" Then
                lbl_ChangeName.Text = "Card Key"

                ChangeCardKey(objErrorObj)
            ElseIf hdn_DeviceComm.Value = "GateWay" Then
                lbl_ChangeName.Text = "GateWay"

                ChangeGateWay(objErrorObj)
            End If

            ' Validation messages from the helpers and errors from the library both reach the user
            ' through the same alert.
            ShowMessage(objErrorObj)
        End If

    End Sub
End Class
