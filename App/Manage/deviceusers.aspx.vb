Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage

Public Class Manage_DeviceUsers
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents MyHeader As header
    Protected Column10 As Global.Obout.Grid.Column
    Protected Column2 As Global.Obout.Grid.Column
    Protected Column11 As Global.Obout.Grid.Column
    Protected Column1 As Global.Obout.Grid.Column
    Protected Column7 As Global.Obout.Grid.Column
    Protected Column3 As Global.Obout.Grid.Column
    Protected Column4 As Global.Obout.Grid.Column
    Protected Column5 As Global.Obout.Grid.Column
    Protected Column6 As Global.Obout.Grid.Column
    Protected Column8 As Global.Obout.Grid.Column
    Protected Column9 As Global.Obout.Grid.Column
    Protected Column12 As Global.Obout.Grid.Column
    Protected WithEvents CheckTemplate As Global.Obout.Grid.GridTemplate
    Protected WithEvents CheckAllTemplate As Global.Obout.Grid.GridTemplate
    Protected WithEvents DevicePassword_Template As Global.Obout.Grid.GridTemplate
    Protected WithEvents Dg_Employees As Global.Obout.Grid.Grid
    Protected WithEvents menuItem1 As Global.OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents menuSeparator1 As Global.OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents menuItem4 As Global.OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents menuSeparator2 As Global.OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents lnk_UpdateName As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents menuItem2 As Global.OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents menuSeparator3 As Global.OboutInc.EasyMenu_Pro.MenuSeparator
    Protected WithEvents btn_UploadUserstoOtherDevice As Global.OboutInc.EasyMenu_Pro.MenuItem
    Protected WithEvents EasyMenu1 As Global.OboutInc.EasyMenu_Pro.EasyMenu
    Protected WithEvents drp_Privilage As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btn_Save As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Hdn_Satus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdn_LoginUserIds As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lbl_Error As Global.System.Web.UI.WebControls.Label
    Protected WithEvents wnd_ChangePrivilege As Global.OboutInc.Window.Window
    Protected WithEvents btn_DelYes As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Btn_DeleteNo As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lbl_DelError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents wnd_DeleteMessageWindow As Global.OboutInc.Window.Window
    Protected WithEvents drp_Device As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents hdn_DeviceComm As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents btn_UploadUsers As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Wnd_Devices As Global.OboutInc.Window.Window
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Without a logged-in user in session the page loads without devices in the drop-down or
        ' rows in the grid, and no query-string values are read.
        If Session("LoginUser") Is Nothing Then
            Exit Sub
        End If

        ' The drop-down and grid are filled only on the first request, so postbacks from the menu
        ' and windows keep the grid's selection, which every command handler reads.
        If Not Me.IsPostBack Then
            LoadDevice()
            PopulateDatagrid()
        End If
    End Sub

    ''' <summary>
    ''' Fills the grid in two steps: it lists the users stored on the device named by the query
    ''' string, then loads the bio details of only those employees through a DataView filter built
    ''' from their ids.
    ''' </summary>
    Private Sub PopulateDatagrid()
        Dim SearchString As String
        Dim DeviceId As Integer
        Dim EmpFilterExpr As String
        Dim Employees As New DataView
        Dim ErrorObj As New ErrorObj


        EmpFilterExpr = " 1=0 " ' no one, when the device has no punches

        ' The "DeviceId" query-string value picks whose users are listed; uploads to another
        ' device use the drop-down instead.
        DeviceId = Request.QueryString("DeviceId")

        Dim ds As New DataSet
        Dim dv As New DataView
        SearchString = " DeviceId=" & DeviceId
        DeviceManagement.GetDeviceUsersListByDeviceId(ds, SearchString, ErrorObj, " asc")

        Dim dw As DataRow
        If ds.Tables.Count > 0 Then
            ' DataColumnCollection name lookups ignore case when there is no exact match, so both
            ' renames reach the same column and leave it named "EmployeeId" for the filter built
            ' below.
            ds.Tables(0).Columns("EMPLOYEEID").ColumnName = "EmployeeId"
            ds.Tables(0).Columns("employeeid").ColumnName = "EmployeeId"
            ErrorObj = New ErrorObj
            ' With no user rows the filter stays " 1=0 ", which matches nothing, so the grid binds
            ' to an empty view instead of to every employee.
            If ds.Tables(0).Rows.Count > 0 Then

                EmpFilterExpr = "EmployeeId In("

                For Each dw In ds.Tables(0).Rows
                    EmpFilterExpr = EmpFilterExpr & dw("EmployeeId") & ","

                Next
                ' Trims the trailing comma left by the loop: for employee ids 5 and 9 the text
                ' "EmployeeId In(5,9," becomes "EmployeeId In(5,9" and then "EmployeeId In(5,9)".
                EmpFilterExpr = EmpFilterExpr.Remove(EmpFilterExpr.LastIndexOf(","))
                EmpFilterExpr = EmpFilterExpr & ")"

            End If
            ' The company list and invisible-access flag of the logged-in user narrow the result
            ' further, so device users outside those companies are not shown.
            EmployeeManagement.GetEmployeeBioDetailsWithFilterExperession(Employees, DirectCast(Session("LoginUser"), User).CompanyIdList, DirectCast(Session("LoginUser"), User).AccessInvisible, EmpFilterExpr, ErrorObj, True, " asc")


            If Not Employees.Table Is Nothing Then
                ' The grid's columns and selected records use "EmployeeId", so the returned column
                ' is renamed before binding.
                Employees.Table.Columns("employeeid").ColumnName = "EmployeeId"
                Dg_Employees.DataSource = Employees
                Dg_Employees.DataBind()
            End If


        End If
    End Sub

    ''' <summary>
    ''' Fills the target-device drop-down that the upload commands read; if the lookup reports an
    ''' error or finds no device, the list is left empty.
    ''' </summary>
    Private Sub LoadDevice()
        Dim ErrorObj As New ErrorObj
        Dim Devices As New ArrayList

        DeviceManagement.GetDeviceNamesList(Devices, ErrorObj)
        If ErrorObj.Message <> "" Then
            Exit Sub
        End If

        If Devices.Count > 0 Then
            Me.drp_Device.DataSource = Devices
            ' Each item in the list must expose "Id" and "Name" properties for these bindings.
            Me.drp_Device.DataValueField = "Id"
            Me.drp_Device.DataTextField = "Name"
            Me.drp_Device.DataBind()
        End If
    End Sub

#Region "Upload Users from one device to another"

    ''' <summary>
    ''' Queues a user record carrying the new privilege for the device whose serial number is in the
    ''' query string; the device password is looked up by the user's device code so the record also
    ''' carries it.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_ChangePrivilege(ByVal UserPin As String, ByVal Privilege As String)
        Dim ExecuteOn As String
        Dim MasterExecuteOn As String
        Dim DeviceCmd As DeviceCommand
        Dim ErrorObj As New ErrorObj
        Dim EmployeeName As String
        Dim EmployeeEmail As String
        Dim EmployeeDevicePassword As String

        DeviceCmd = New DeviceCommand

        EmployeeName = ""
        EmployeeEmail = ""
        EmployeeDevicePassword = ""

        EmployeeManagement.GetEmployeeBioInfoByEmployeeDeviceCode(UserPin, EmployeeName, EmployeeEmail, EmployeeDevicePassword, ErrorObj)

        ' The lookup's ErrorObj is replaced so its message cannot carry into the queueing call
        ' below.
        ErrorObj = New ErrorObj
        ' Fields are tab separated and the record ends with a line feed; pin "101", privilege "0"
        ' and stored password " 12 " give "C:UniqueId:DATA USER
        ' PIN=101<tab>Pri=0<tab>Passwd=12<lf>".
        DeviceCmd.DeviceCommand = "C:UniqueId:DATA USER PIN=" & UserPin & vbTab & "Pri=" & Privilege & vbTab & "Passwd=" & Trim(EmployeeDevicePassword) & vbLf
        DeviceCmd.Type = "Add User"
        MasterExecuteOn = "1900-01-01"
        ' The execute time is kept to the minute, in the "yyyy-MM-dd HH:mm" form passed to
        ' AddDeviceCommand.
        ExecuteOn = Now.ToString("yyyy-MM-dd HH:mm")
        Dim DeviceSerialNo As String
        DeviceSerialNo = Request.QueryString("SerialNumber").ToString()
        DeviceCmd.Title = DeviceCmd.Type & " " & UserPin
        DeviceManagement.AddDeviceCommand(DeviceSerialNo, DeviceCmd, ExecuteOn, MasterExecuteOn, ErrorObj)

    End Sub

    ''' <summary>
    ''' Queues one DEL_USER record per pin for the query-string device; unlike the other commands it
    ''' needs no employee lookup.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_DeleteUser(ByVal UserPin As String)
        Dim ExecuteOn As String
        Dim MasterExecuteOn As String
        Dim DeviceCmd As DeviceCommand
        Dim ErrorObj As New ErrorObj
        DeviceCmd = New DeviceCommand
        DeviceCmd.DeviceCommand = "C:UniqueId:DATA DEL_USER PIN=" & UserPin & vbLf
        DeviceCmd.Type = "Delete User"
        MasterExecuteOn = "1900-01-01"
        ExecuteOn = Now.ToString("yyyy-MM-dd HH:mm")
        Dim DeviceSerialNo As String
        DeviceSerialNo = Request.QueryString("SerialNumber").ToString()
        DeviceCmd.Title = DeviceCmd.Type & " " & UserPin
        DeviceManagement.AddDeviceCommand(DeviceSerialNo, DeviceCmd, ExecuteOn, MasterExecuteOn, ErrorObj)

    End Sub

    ''' <summary>
    ''' Same queueing steps as the privilege change, but the record carries the name from the grid
    ''' row instead of a privilege.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_UpdateNameToDevice(ByVal UserPin As String, ByVal UserName As String)
        Dim ExecuteOn As String
        Dim MasterExecuteOn As String
        Dim DeviceCmd As DeviceCommand
        Dim ErrorObj As New ErrorObj
        Dim EmployeeName As String
        Dim EmployeeEmail As String
        Dim EmployeeDevicePassword As String

        DeviceCmd = New DeviceCommand

        EmployeeName = ""
        EmployeeEmail = ""
        EmployeeDevicePassword = ""

        EmployeeManagement.GetEmployeeBioInfoByEmployeeDeviceCode(UserPin, EmployeeName, EmployeeEmail, EmployeeDevicePassword, ErrorObj)

        ErrorObj = New ErrorObj
        DeviceCmd.DeviceCommand = "C:UniqueId:DATA USER PIN=" & UserPin & vbTab & "Name=" & UserName & vbTab & "Passwd=" & Trim(EmployeeDevicePassword) & vbLf
        DeviceCmd.Type = "Add User"
        MasterExecuteOn = "1900-01-01"
        ExecuteOn = Now.ToString("yyyy-MM-dd HH:mm")
        Dim DeviceSerialNo As String
        DeviceSerialNo = Request.QueryString("SerialNumber").ToString()
        DeviceCmd.Title = DeviceCmd.Type & " " & UserPin
        DeviceManagement.AddDeviceCommand(DeviceSerialNo, DeviceCmd, ExecuteOn, MasterExecuteOn, ErrorObj)

    End Sub

    ''' <summary>
    ''' Queues a name update for each selected grid row; the alert is registered whether or not any
    ''' row was selected.
    ''' </summary>
    Protected Sub lnk_UpdateName_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnk_UpdateName.ServerClick

        If Not Me.Dg_Employees.SelectedRecords Is Nothing Then
            Dim SelectedRecord As Hashtable
            For Each SelectedRecord In Me.Dg_Employees.SelectedRecords


                Me.ExecuteDeviceCommands_UpdateNameToDevice(SelectedRecord.Item("EmployeeCodeInDevice"), SelectedRecord.Item("EmployeeName"))

            Next
        End If

        ShowMessage("Command Added Successfully")

    End Sub


    ''' <summary>
    ''' Runs from the confirm button of the delete window and queues one delete command per selected
    ''' row.
    ''' </summary>
    Protected Sub Btn_DeleteYes_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_DelYes.Click

        If Not Me.Dg_Employees.SelectedRecords Is Nothing Then
            Dim SelectedRecord As Hashtable
            For Each SelectedRecord In Me.Dg_Employees.SelectedRecords


                Me.ExecuteDeviceCommands_DeleteUser(SelectedRecord.Item("EmployeeCodeInDevice"))

            Next
        End If

        ShowMessage("Command Added Successfully. Please Restart the Device for Proper Update.")

    End Sub

    ''' <summary>
    ''' The privilege is read once from the drop-down and applied to every selected row.
    ''' </summary>
    Protected Sub btn_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Save.Click
        Dim Privilege As String
        Privilege = Me.drp_Privilage.Value
        If Not Me.Dg_Employees.SelectedRecords Is Nothing Then
            Dim SelectedRecord As Hashtable
            For Each SelectedRecord In Me.Dg_Employees.SelectedRecords


                Me.ExecuteDeviceCommands_ChangePrivilege(SelectedRecord.Item("EmployeeCodeInDevice"), Privilege)

            Next
        End If
        ShowMessage("Command Added Successfully")
    End Sub

    ''' <summary>
    ''' JavaScriptStringEncode escapes quotes and line breaks so the message can sit inside the
    ''' single-quoted alert literal. The key is fixed, and a second registration under the same key
    ''' is ignored, so within one request only the first message shown is the one the user sees.
    ''' </summary>
    Public Sub ShowMessage(ByVal Msg As String)
        Dim ScriptBuilder As String
        ScriptBuilder = "<script language=JavaScript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(Msg) & "'); </script>"
        Me.Page.RegisterStartupScript("regJSval", ScriptBuilder)

    End Sub

    ''' <summary>
    ''' Builds a filter over the selected employee ids, such as " EmployeeId in (5,9) and BioType =
    ''' 'Fingerprint'" for ids 5 and 9, and hands it to UploadUsers, which queues the commands for
    ''' the device chosen in the drop-down.
    ''' </summary>
    Protected Sub btn_UploadUsers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_UploadUsers.Click
        Dim UserFilterExp As String
        Dim EmpCount As Integer
        Dim i As Integer
        i = 0
        EmpCount = 0
        UserFilterExp = ""
        If Not Me.Dg_Employees.SelectedRecords Is Nothing Then
            Dim SelectedRecord As Hashtable
            For Each SelectedRecord In Me.Dg_Employees.SelectedRecords


                UserFilterExp = UserFilterExp + SelectedRecord.Item("EmployeeId").ToString() + ","
                EmpCount = EmpCount + 1
            Next

            ' When the selection is empty the filter stays an empty string and is passed to
            ' UploadUsers as it is.
            If UserFilterExp <> "" Then

                UserFilterExp = UserFilterExp.Remove(UserFilterExp.LastIndexOf(","))
                UserFilterExp = " EmployeeId in (" & UserFilterExp & ")"
                UserFilterExp = UserFilterExp & " and BioType = 'Fingerprint'"
            End If


            UploadUsers(UserFilterExp)

        End If
    End Sub

    ''' <summary>
    ''' Loads all fingerprint rows for the filter once, then for each selected record queues an
    ''' add-user command followed by one fingerprint command per stored template. The user record is
    ''' queued before its fingerprints for every employee.
    ''' </summary>
    Public Sub UploadUsers(ByVal FilterExpression As String)
        Dim vw_EmployeeBio As DataView = New DataView
        Dim i, LoopCount, iEmployeeId As Integer
        Dim ErrorObj As ErrorObj = New ErrorObj
        LoopCount = 0
        Dim x As Integer = 0
        i = 0
        EmployeeManagement.GetEmployeeBioWithFilterExperession(vw_EmployeeBio, FilterExpression, ErrorObj)
        Dim Count As Integer
        Count = 0
        Dim User As Integer
        User = 0
        Dim FingerPrintCount As Integer
        FingerPrintCount = 0

        If Not Me.Dg_Employees.SelectedRecords Is Nothing Then
            Dim SelectedRecord As Hashtable
            ' Records are read by index in selection order, so commands are queued in the same
            ' order as the grid's selection.
            While LoopCount < Me.Dg_Employees.SelectedRecords.Count

                SelectedRecord = Me.Dg_Employees.SelectedRecords(LoopCount)

                Dim devcodeinfastekdevice As String = ""
                Dim devcoameInfastkdevice As String = ""
                Dim devname1 As String = ""
                Dim EmpRFID As String = ""
                Dim password As String = ""
                ' Every uploaded user gets privilege "0"; the privilege the user has on the source
                ' device is not copied.
                Dim Privilege As String = "0"
                devcodeinfastekdevice = SelectedRecord.Item("EmployeeCodeInDevice")
                devcoameInfastkdevice = SelectedRecord.Item("EmployeeName")
                password = SelectedRecord.Item("DevicePassword")
                devname1 = SelectedRecord.Item("EmployeeDeviceGroup")
                EmpRFID = SelectedRecord.Item("EmployeeRFIDNumber")
                iEmployeeId = SelectedRecord.Item("EmployeeId")
                ' All values are trimmed before they are written into the tab-separated record, so
                ' stray spaces do not end up in the command text.
                Me.ExecuteDeviceCommands_AddUser(Trim(devcodeinfastekdevice), Trim(devcoameInfastkdevice), Trim(Privilege), Trim(password), Trim(EmpRFID), Trim(devname1))

                ' Without a bio table only the user records are queued and no fingerprints are
                ' sent.
                If Not vw_EmployeeBio.Table Is Nothing Then
                    ' The RowFilter is replaced on each pass, so the view holds only the current
                    ' employee's fingerprint rows; an employee without templates gets just the
                    ' user record.
                    vw_EmployeeBio.RowFilter = " EmployeeId=" & iEmployeeId & " and BioType='Fingerprint' "
                    For Each DRV As DataRowView In vw_EmployeeBio
                        Dim BioId As String
                        BioId = ""
                        Dim Bio As String
                        Bio = ""
                        ' BioId becomes the FID field and Bio the template text of the fingerprint
                        ' command.
                        BioId = DRV.Item("BioId")
                        Bio = DRV.Item("Bio")
                        Me.ExecuteDeviceCommands_AddUserFingerPrint(Trim(devcodeinfastekdevice), BioId, Bio)

                    Next
                End If
                LoopCount = LoopCount + 1

            End While

            ' When a queueing call has already registered an error alert, this message shares its
            ' key and is not shown.
            ShowMessage("Command Added Successfully.")
        End If


    End Sub

    ''' <summary>
    ''' Queues a full user record (name, privilege, password, card and group) for the device chosen
    ''' in the drop-down, not the one in the query string. The device is looked up on every call to
    ''' get its serial number.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUser(ByVal UserPin As String, ByVal UserName As String, ByVal Privilege As String, ByVal Password As String, ByVal Card As String, ByVal UserGroup As String)
        Dim ExecuteOn As String
        Dim MasterExecuteOn As String
        Dim DeviceCmd As DeviceCommand
        Dim ErrorObj As New ErrorObj
        Dim DeviceId As Integer
        DeviceCmd = New DeviceCommand
        ' A pin of "101", name "Ann" and empty password, card and group give "C:UniqueId:DATA USER
        ' PIN=101<tab>Name=Ann<tab>Pri=0<tab>Passwd=<tab>Card=<tab>Grp=<lf>".
        DeviceCmd.DeviceCommand = "C:UniqueId:DATA USER PIN=" & UserPin & vbTab & "Name=" & UserName & vbTab & "Pri=" & Privilege & vbTab & "Passwd=" & Password & vbTab & "Card=" & Card & vbTab & "Grp=" & UserGroup & vbLf
        DeviceCmd.Type = "Add User"
        MasterExecuteOn = "1900-01-01"
        ExecuteOn = Now.ToString("yyyy-MM-dd HH:mm")

        Dim Device As New Device()
        DeviceId = Me.drp_Device.SelectedValue()
        Device.DeviceId = DeviceId
        DeviceManagement.GetDeviceDetailsById(Device, ErrorObj)
        ' The lookup's error is cleared so that only a failure from AddDeviceCommand produces an
        ' alert below.
        ErrorObj = New ErrorObj
        DeviceCmd.Title = DeviceCmd.Type & " " & UserPin
        DeviceManagement.AddDeviceCommand(Device.SerialNumber, DeviceCmd, ExecuteOn, MasterExecuteOn, ErrorObj)
        ' An error is reported through ShowMessage; the caller's loop still continues with the
        ' next record.
        If ErrorObj.Message <> "" Then
            ShowMessage(ErrorObj.Message)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Queues one fingerprint template, identified by pin and FID, for the drop-down device, using
    ''' the same lookup and timing as the add-user command.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserFingerPrint(ByVal UserPin As String, ByVal FID As String, ByVal FingerPrint As String)
        Dim ExecuteOn As String
        Dim MasterExecuteOn As String
        Dim DeviceCmd As DeviceCommand
        Dim ErrorObj As New ErrorObj
        Dim DeviceId As Integer
        DeviceCmd = New DeviceCommand
        DeviceCmd.DeviceCommand = "C:UniqueId:DATA FP PIN=" & UserPin & vbTab & "FID=" & FID & vbTab & "TMP=" & FingerPrint & vbLf
        DeviceCmd.Type = "Add User Fingerprint"
        MasterExecuteOn = "1900-01-01"
        ExecuteOn = Now.ToString("yyyy-MM-dd HH:mm")

        Dim Device As New Device()
        DeviceId = Me.drp_Device.SelectedValue()
        Device.DeviceId = DeviceId
        DeviceManagement.GetDeviceDetailsById(Device, ErrorObj)
        ErrorObj = New ErrorObj
        ' The title names both the pin and the FID, so each template queued for one user gets its
        ' own title.
        DeviceCmd.Title = "Add User " & UserPin & " Fingerprint " & FID
        DeviceManagement.AddDeviceCommand(Device.SerialNumber, DeviceCmd, ExecuteOn, MasterExecuteOn, ErrorObj)
        If ErrorObj.Message <> "" Then
            ShowMessage(ErrorObj.Message)
            Exit Sub
        End If
    End Sub

#End Region

End Class
