Imports System.Data.DataView
Imports System.Collections
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Manage.EmployeeManagement
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage.DeviceManagement
Imports eTimeTrackLiteLibrary.Data.Admin

''' <summary>
''' Lists employees in a grid and queues device commands to add the selected ones, and optionally
''' their fingerprint templates, to the device whose serial number is given in the query string.
''' </summary>
Public Class Manage_UploadUsersToDevice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents MyHeader As Global.header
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
    Protected WithEvents Chk_ListEmpWithBioDetails As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents drp_ToGroup As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Chk_UserInfo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_Card As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_Password As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_FingerPrints As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btn_Upload As Global.System.Web.UI.WebControls.Button
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Without a logged-in user in session nothing is bound, since PopulateDatagrid reads
        ' CompanyIdList and AccessInvisible from that session object.
        If (Session("LoginUser") Is Nothing) Then
            Return
        End If

        ' Binding only on the first request keeps the grid's row selection across postbacks, so
        ' btn_Upload_Click and UploadUsers can read SelectedRecords.
        If (Not IsPostBack) Then
            PopulateDatagrid()


        End If

    End Sub

    ''' <summary>
    ''' Binds Dg_Employees to employees with positive ids, limited by the session user's company
    ''' list and invisible-access setting; the bio-details checkbox decides what the lookup returns.
    ''' </summary>
    Private Sub PopulateDatagrid()

        Dim dvEmp As New DataView
        Dim errObj As New ErrorObj
        Dim FilterExpression As String
        Dim ShowBioDetails As Boolean

        FilterExpression = ""
        FilterExpression = " EmployeeId>0 "
        ShowBioDetails = Chk_ListEmpWithBioDetails.Checked

        GetEmployeeBioDetailsWithFilterExperession(dvEmp, CType(Session("LoginUser"), User).CompanyIdList, CType(Session("LoginUser"), User).AccessInvisible, FilterExpression, errObj, ShowBioDetails, " asc")
        ' A non-empty error message stops here, so the grid is not rebound.
        If errObj.Message <> "" Then
            ShowMessage(errObj.Message)
            Exit Sub
        End If

        ' Sets the column name to exactly "EmployeeId", the key later read from selected rows.
        dvEmp.Table.Columns("employeeid").ColumnName = "EmployeeId"
        Dg_Employees.DataSource = dvEmp
        Dg_Employees.DataBind()

    End Sub

    ''' <summary>
    ''' Builds one "Add User" command and hands it to AddDeviceCommand with the current time and the
    ''' device serial number from the query string.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUser(ByVal UserPin As String, ByVal UserName As String, ByVal Privilege As String, ByVal Password As String, ByVal Card As String, ByVal UserGroup As String)
        Dim Error_Renamed As New ErrorObj
        Dim dc As New DeviceCommand
        Dim Timezone As String
        Dim Sdate As String
        Dim SerialNumber As String

        ' Fields are tab-separated Key=Value pairs ended by a line feed; pin 101, name Ann,
        ' privilege 0, no password or card and group 1 give
        ' "...PIN=101<tab>Name=Ann<tab>Pri=0<tab>Passwd=<tab>Card=<tab>Grp=1" then LF.
        dc.DeviceCommand = "C:UniqueId:DATA USER PIN=" + UserPin + _
                            vbTab + "Name=" + UserName + _
                            vbTab + "Pri=" + Privilege + _
                            vbTab + "Passwd=" + Password + _
                            vbTab + "Card=" + Card + _
                            vbTab + "Grp=" + UserGroup + vbLf
        dc.Type = "Add User"
        ' The same fixed value is passed for every command built on this page.
        Timezone = "1900-01-01"
        ' Minute-precision local time in the form yyyy-MM-dd HH:mm.
        Sdate = Now.ToString("yyyy-MM-dd HH:mm")
        ' The page must be opened with a SerialNumber query value, as every queued command is tied
        ' to it.
        SerialNumber = Request.QueryString("SerialNumber").ToString()
        ' For example "Add User 101".
        dc.Title = dc.Type + " " + UserPin
        AddDeviceCommand(SerialNumber, dc, Sdate, Timezone, Error_Renamed)
        ' An error is shown as an alert but does not stop the caller, so UploadUsers goes on with
        ' the next employee.
        If Error_Renamed.Message <> "" Then
            ShowMessage(Error_Renamed.Message)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ExecuteDeviceCommands_AddUser, but for one fingerprint template: the user's
    ''' pin, the finger id FID and the template data TMP.
    ''' </summary>
    Public Sub ExecuteDeviceCommands_AddUserFingerPrint(ByVal UserPin As String, ByVal FID As String, ByVal FingerPrint As String)
        Dim Error_Renamed As New ErrorObj
        Dim dc As New DeviceCommand
        Dim Timezone As String
        Dim Sdate As String
        Dim SerialNumber As String

        dc.DeviceCommand = "C:UniqueId:DATA FP PIN=" + UserPin + _
                            vbTab + "FID=" + FID + _
                            vbTab + "TMP=" + FingerPrint + vbLf
        dc.Type = "Add User Fingerprint"
        Timezone = "1900-01-01"
        Sdate = Now.ToString("yyyy-MM-dd HH:mm")
        SerialNumber = Request.QueryString("SerialNumber").ToString()
        ' For example pin 101 and FID 3 give "Add User 101 Fingerprint 3".
        dc.Title = "Add User " + UserPin + " Fingerprint " + FID
        AddDeviceCommand(SerialNumber, dc, Sdate, Timezone, Error_Renamed)
        If Error_Renamed.Message <> "" Then
            ShowMessage(Error_Renamed.Message)
        End If
    End Sub

    Protected Sub btn_Upload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Upload.Click
        Dim dirRow As Hashtable
        Dim FilterExpression As String
        Dim lvalue As Integer
        Dim NumSelectedRecords As Integer
        Dim EmpIdValue As Integer

        lvalue = 0
        NumSelectedRecords = 0
        FilterExpression = ""

        ' Nothing selected means nothing to upload.
        If Dg_Employees.SelectedRecords Is Nothing Then
            Exit Sub
        End If

        For Each dirRow In Dg_Employees.SelectedRecords

            ' Rows whose id does not parse as an integer are left out of the filter, though they
            ' are still counted.
            If Integer.TryParse(Convert.ToString(dirRow.Item("EmployeeId")), EmpIdValue) Then
                FilterExpression = FilterExpression + EmpIdValue.ToString + ","
            End If
            NumSelectedRecords = NumSelectedRecords + 1

        Next

        If FilterExpression <> "" Then
            ' Drops the trailing comma and wraps the list: "5,9," becomes " EmployeeId in (5,9)".
            FilterExpression = FilterExpression.Remove(FilterExpression.LastIndexOf(","))
            '*** !!! After Standardisation change to Following Expression 
            FilterExpression = " EmployeeId in (" & FilterExpression & ")"
            '*** !!! End Of Expression 

            If chk_FingerPrints.Checked = True Then
                ' Restricts the bio lookup in UploadUsers to fingerprint rows.
                FilterExpression += " and BioType = 'Fingerprint'"
            End If

        End If

        ' If no id parsed, the filter is passed on empty.
        UploadUsers(FilterExpression)


    End Sub

    ''' <summary>
    ''' User commands come from the grid selection; the filter is only used to load bio rows when
    ''' fingerprints are requested, and those rows are then matched per employee.
    ''' </summary>
    Public Sub UploadUsers(ByVal FilterExpression As String)
        Dim dvEmployeeBio As New DataView
        Dim dirRow As Hashtable

        Dim Error_Renamed As ErrorObj
        Error_Renamed = New ErrorObj
        Dim lvalue As Integer
        Dim Lindex As Integer


        lvalue = 0
        Dim EmpCodeIndex As Integer
        Dim NumSelectedRecords As Integer = 0

        EmpCodeIndex = 0

        ' dvEmployeeBio.Table stays Nothing unless this lookup runs, which is what the check
        ' inside the loop relies on to skip fingerprints.
        If chk_FingerPrints.Checked = True Then
            GetEmployeeBioWithFilterExperession(dvEmployeeBio, FilterExpression, Error_Renamed)
            If Error_Renamed.Message <> "" Then
                ShowMessage(Error_Renamed.Message)
                Exit Sub
            End If
        End If

        Dim EmpCodeinDevice As String
        Dim EmpName As String
        Dim Pass As String
        Dim PIN2 As String
        Dim DeviceGroup As String
        Dim RFID As String
        Dim EmpId As Integer

        Dim MemPin, MemBio As String

        Dim UploadCount As Integer = 0
        Dim UploadFingerprintCount As Integer = 0
        Dim UploadBioPhotoCount As Integer = 0

        If Dg_Employees.SelectedRecords Is Nothing Then
            Exit Sub
        End If

        ' Rows are read by position, in the grid's selection order.
        For Lindex = 0 To Dg_Employees.SelectedRecords.Count - 1
            dirRow = Dg_Employees.SelectedRecords.Item(Lindex)
            EmpCodeinDevice = ""
            EmpName = ""
            RFID = ""
            Pass = ""
            DeviceGroup = ""
            ' Privilege is always sent as "0" for every uploaded user.
            PIN2 = "0"

            ' Each selected row must carry these keys; values are taken as-is and trimmed when the
            ' command is built.
            EmpCodeinDevice = dirRow.Item("EmployeeCodeInDevice")
            EmpName = dirRow.Item("EmployeeName")
            Pass = dirRow.Item("DevicePassword")
            DeviceGroup = dirRow.Item("EmployeeDeviceGroup")
            RFID = dirRow.Item("EmployeeRFIDNumber")
            EmpId = dirRow.Item("EmployeeId")

            ' Unchecked options blank the password or card, so the command carries empty Passwd=
            ' or Card= fields.
            If chk_Password.Checked = False Then
                Pass = ""
            End If

            If chk_Card.Checked = False Then
                RFID = ""
            End If

            ExecuteDeviceCommands_AddUser(Trim(EmpCodeinDevice), Trim(EmpName), Trim(PIN2), Trim(Pass), Trim(RFID), Trim(DeviceGroup))

            If Not (dvEmployeeBio.Table Is Nothing) Then

                ' Filter is reset for each employee; EmpId 9 gives " EmployeeId=9 and
                ' BioType='Fingerprint' ", so only that employee's templates are iterated.
                dvEmployeeBio.RowFilter = " EmployeeId=" & EmpId & " and BioType='Fingerprint' "

                For Each drvBio As System.Data.DataRowView In dvEmployeeBio

                    MemPin = ""
                    MemBio = ""

                    ' BioId becomes the command's FID and Bio its template data.
                    MemPin = drvBio.Item("BioId")
                    MemBio = drvBio.Item("Bio")

                    ' Uses the same device code as the user command so the template belongs to
                    ' that device user.
                    ExecuteDeviceCommands_AddUserFingerPrint(Trim(EmpCodeinDevice), MemPin, MemBio)


                Next

            End If


        Next

        Dim Msg As String

        ' Shown after the loop whatever individual AddDeviceCommand calls reported.
        Msg = "Command Added Successfully."

        ShowMessage(Msg)


    End Sub

    Public Sub ShowMessage(ByVal Msg As String)
        ' The message is placed inside a single-quoted JavaScript string and shown as an alert
        ' when the page renders.
        Dim HtmlScriptCode As String = ("<script language=JavaScript> alert('" + (Msg + "'); </script>"))
        ' Every call uses the key "regJSval"; a startup script whose key is already registered is
        ' not added again, so only the first message of a request is shown.
        Me.Page.RegisterStartupScript("regJSval", HtmlScriptCode)
    End Sub

End Class
