Imports System.Data
Imports System.Web.UI.WebControls
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Utilities
Imports Obout.Grid
Imports OboutInc.Flyout2

Partial Class Manage_EmployeeDeviceLogs
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles the Load event of the Page control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the session holds no logged-in user, a script sends the parent window to the
        ' default page rather than only this frame, and no permission check or data loading runs
        ' on this request.
        If Session("LoginUser") Is Nothing Then
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        Else
            ' The permission check runs on every request, postbacks included, and before any data
            ' loading, so a user without the view permission is redirected before the grid is
            ' filled.
            CheckPermission()

            ' The dropdowns and the grid are filled only on the first request; on postbacks the
            ' controls keep their posted selections and the grid is rebound by the event handlers.
            If Not IsPostBack Then
                LoadDevice()
                LoadValueInFromAndToDate()
                LoadTimings()

                LoadDevice()

                LoadDeviceForManualEntries()
                LoadWorkCode()

                ' The grid is bound last because GenerateFilterExpression reads drp_FilterDevice,
                ' which LoadDevice fills; while its "All" item (Id 0) is selected, no device
                ' condition is added.
                PopulateDatagrid()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the permission.
    ''' </summary>
    ''' <remarks></remarks>
    Sub CheckPermission()
        ' One loop index is shared by both passes over the grid columns.
        Dim i As Integer

        'Check For View
        If Not CType(Session("LoginUser"), User).PermissionNameList.Contains("ViewLogRecords") Then
            ' Users without ViewLogRecords leave the page here. Response.Redirect ends the
            ' response by default, so the column changes below are never reached.
            Response.Redirect("~/UserPermissions.aspx")
        Else
            ' Without DeleteLogRecords, the first column titled "Delete" loses its delete ability
            ' and its title, and the loop stops at that column.
            If Not CType(Session("LoginUser"), User).PermissionNameList.Contains("DeleteLogRecords") Then
                For i = 0 To Dg_EmployeeLogRecords.Columns.Count - 1
                    If Dg_EmployeeLogRecords.Columns(i).HeaderText = "Delete" Then
                        Dg_EmployeeLogRecords.Columns(i).HeaderText = ""
                        Dg_EmployeeLogRecords.Columns(i).AllowDelete = False
                        Exit For
                    End If
                Next
            End If

            'To make header fields blank, for inpage editing.
            For i = 0 To Dg_EmployeeLogRecords.Columns.Count - 1
                ' The second pass blanks the titles of the Delete and Edit columns for in-page
                ' editing. A column already blanked by the first pass no longer matches here.
                If (Dg_EmployeeLogRecords.Columns(i).HeaderText = "Delete") Or (Dg_EmployeeLogRecords.Columns(i).HeaderText = "Edit") Then
                    Dg_EmployeeLogRecords.Columns(i).HeaderText = ""
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, this updates an existing manual entry through UpdateManualEntryById. Every
    ''' value is read from the edit controls rather than from e.Record, and the result message is
    ''' returned through the record's "Error" field.
    ''' </summary>
    Public Sub InsertRecord(ByVal sender As Object, ByVal e As GridRecordEventArgs)
        Dim err As New ErrorObj
        Dim newManualEntrydata As New ManualEntry
        newManualEntrydata.Direction = drp_Direcion.Value

        ' The entry to update is identified by the hidden field; CInt throws if that value is
        ' empty or not numeric.
        newManualEntrydata.ManualEntryId = CInt(hdn_EmployeeManulEntryId.Value)

        ' The text is built as year-month-day, a space, then hour:minute from the dropdowns. The
        ' exact digits depend on the values that CommonFunctions gave those items.
        Dim gridDate As String = drp_Year.Value + "-" + drp_Month.Value + "-" + drp_Day.Value + " " + (drp_Hour.SelectedValue + ":" + drp_Minuts.SelectedValue)

        ' An invalid date and time stops the update here, before anything is saved, and the
        ' message is shown in the record's Error field.
        If Not CommonFunctions.ValidateTime(gridDate) Then
            e.Record("Error") = "Please enter valid DateTime"
            Exit Sub
        End If

        newManualEntrydata.EmployeeName = txt_EmployeeName.Text
        ' The round trip through a "yyyy-MM-dd HH:mm:ss" string drops fractions of a second. CDate
        ' parses gridDate using the current culture.
        newManualEntrydata.ManualEntryDate = CDate(CDate(gridDate).ToString("yyyy-MM-dd HH:mm:ss"))
        ' CInt throws if drp_DeviceName has no selected value, which happens when
        ' LoadDeviceForManualEntries found no devices and left it unbound.
        newManualEntrydata.DeviceId = CInt(drp_DeviceName.SelectedValue)
        newManualEntrydata.UserId = txt_EmployeeCode.Text
        newManualEntrydata.WorkCode = drp_WorkCode.SelectedValue

        ManualEntryManagement.UpdateManualEntryById(newManualEntrydata, err)

        ' The library reports failure by setting err.Message; an empty message means the update
        ' succeeded.
        If err.Message <> "" Then
            e.Record("Error") = err.Message
            Exit Sub
        End If

        Lbl_InvalidError.ForeColor = Drawing.Color.Blue
        e.Record("Error") = "Manual Entry Updated Successfully."
    End Sub

    ''' <summary>
    ''' Loads the value in FromAndTo date.
    ''' </summary>
    ''' <remarks></remarks>
    Sub LoadValueInFromAndToDate()

        CommonFunctions.LoadCalender(drp_Year, drp_Month, drp_Day)
        CommonFunctions.LoadTime(drp_Hour, drp_Minuts)
    End Sub

    ''' <summary>
    ''' Loads the valu in from and to time.
    ''' </summary>
    ''' <remarks></remarks>
    Sub LoadTimings()
        CommonFunctions.LoadTime(drp_Hour, drp_Minuts)
    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the drp_FilterDevice control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Protected Sub drp_FilterCompany_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drp_FilterDevice.SelectedIndexChanged
        PopulateDatagrid()
    End Sub


    ''' <summary>
    ''' Deletes the record.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Obout.Grid.GridRecordEventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Public Sub DeleteRecord(ByVal sender As Object, ByVal e As GridRecordEventArgs)

        ' Permission is checked again on the server, because CheckPermission only disables the
        ' column. A missing session user is refused in the same way.
        Dim loginUser As User = CType(Session("LoginUser"), User)
        If loginUser Is Nothing OrElse Not loginUser.PermissionNameList.Contains("DeleteLogRecords") Then
            e.Record("Error") = "You do not have permission to delete log records."
            Exit Sub
        End If

        Dim err As New ErrorObj
        ' The entry to delete comes from the hidden field, not from e.Record; CType throws if that
        ' value is empty or not numeric.
        Dim ManualEntryId As Integer = CType(hdn_EmployeeManulEntryId.Value, Integer)

        ManualEntryManagement.DeleteManualEntryById(ManualEntryId, err)

        If err.Message <> "" Then
            e.Record("Error") = err.Message
            Exit Sub
        End If

        Lbl_InvalidError.ForeColor = Drawing.Color.Blue
        e.Record("Error") = "Device Log Deleted Successfully. "

    End Sub

    ''' <summary>
    ''' Loads the log rows for the logged-in user's company list, narrowed by
    ''' GenerateFilterExpression, into dv and binds them to the grid. On error the message is shown
    ''' in red and the grid keeps its previous data.
    ''' </summary>
    Private Sub PopulateDatagrid()

        Dim err As New ErrorObj
        Dim FilterExpression As String
        Dim dv As New DataView
        FilterExpression = GenerateFilterExpression()

        ManualEntryManagement.GetEmployeeLogDetailsWithFilterExperession(dv, CType(Session("LoginUser"), User).CompanyIdList, FilterExpression, err)

        If err.Message <> "" Then
            Lbl_InvalidError.ForeColor = Drawing.Color.Red
            Lbl_InvalidError.Text = err.Message
            Exit Sub
        End If

        Dim ds As New DataSet()

        Dg_EmployeeLogRecords.DataSource = dv
        Dg_EmployeeLogRecords.DataBind()

    End Sub

    ''' <summary>
    ''' Fills the grid with generated rows instead of stored data: 90,000 rows whose ids count from
    ''' 0, all with direction "In" and device "1".
    ''' </summary>
    Private Sub PopulateDatagrid1()

        Dim dt As New DataTable()
        Dim counter As Integer
        counter = 0
        'Here we go for the fabrication (a.k.a the datatable)

        dt.Columns.Add("DeviceLogId")
        ' Columns added without a type are String columns, so every value below is stored as text.
        dt.Columns.Add("LogDate")
        dt.Columns.Add("DeviceSName")
        dt.Columns.Add("Direction")
        dt.Columns.Add("DeviceId")

        While counter < 90000
            Dim dr As DataRow = dt.NewRow()
            dr("DeviceLogId") = CType(counter, String)
            dr("LogDate") = "2010-01-" & CType(counter, String)
            dr("DeviceSName") = "Device " & CType(counter, String)
            dr("Direction") = "In"
            dr("DeviceId") = "1"

            dt.Rows.Add(dr)

            counter += 1
        End While
        '>Tadaaaa!! We're done with the generation of our datasource

        'Now, what do we do? Bind, that's what!
        Dg_EmployeeLogRecords.DataSource = dt
        Dg_EmployeeLogRecords.DataBind()
    End Sub

    ''' <summary>
    ''' Fills drp_WorkCode with Id values and Name texts. On error the method returns quietly and
    ''' the dropdown stays empty.
    ''' </summary>
    Public Sub LoadWorkCode()

        Dim lstworkCode As New ArrayList
        Dim err As New ErrorObj

        WorkCodeManagement.GetWorkCodeNamesList(lstworkCode, err)

        If err.Message <> "" Then
            Exit Sub
        End If

        drp_WorkCode.DataSource = lstworkCode
        drp_WorkCode.DataValueField = "Id"
        drp_WorkCode.DataTextField = "Name"
        drp_WorkCode.DataBind()
    End Sub

    ''' <summary>
    ''' This event-signature handler rebinds the grid using the current device filter.
    ''' </summary>
    Public Sub RebindGrid(ByVal sender As Object, ByVal e As EventArgs)
        PopulateDatagrid()
    End Sub

    Private Sub LoadDeviceForManualEntries()
        Dim err As New ErrorObj
        Dim lstDevice As New ArrayList

        ManualEntryManagement.GetManualEntriersDeviceList(lstDevice, err)

        If err.Message <> "" Then
            Exit Sub
        End If

        ' The device dropdown for manual entries is bound only when the list is non-empty;
        ' otherwise it keeps whatever items it already had.
        If lstDevice.Count > 0 Then

            drp_DeviceName.DataSource = lstDevice
            drp_DeviceName.DataValueField = "Id"
            drp_DeviceName.DataTextField = "Name"

            drp_DeviceName.DataBind()


        End If
    End Sub

    ''' <summary>
    ''' Loads the device.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadDevice()
        Dim err As New ErrorObj
        Dim lstDevice As New ArrayList

        ManualEntryManagement.GetDeviceList(lstDevice, err)

        If err.Message <> "" Then
            Exit Sub
        End If

        ' The "All" item with Id 0 is inserted only when at least one device exists.
        ' GenerateFilterExpression treats 0 as no device filter, and with no devices the dropdown
        ' stays unbound.
        If lstDevice.Count > 0 Then

            'Insert text value at 0th position
            Dim DevicerecordsTemp As New RecordList
            DevicerecordsTemp.Id = 0
            DevicerecordsTemp.Name = "All"
            lstDevice.Insert(0, DevicerecordsTemp)

            drp_FilterDevice.DataSource = lstDevice
            drp_FilterDevice.DataValueField = "Id"
            drp_FilterDevice.DataTextField = "Name"

            drp_FilterDevice.DataBind()

        End If
    End Sub

    ''' <summary>
    ''' Builds the filter string passed to GetEmployeeLogDetailsWithFilterExperession. Device 3
    ''' selected gives " DeviceId = 3 and  DeviceLogId &gt;0 ", while "All" or no selection gives "
    ''' DeviceLogId &gt;0 ". The final condition is always appended, so the "and" never dangles.
    ''' </summary>
    Function GenerateFilterExpression() As String

        Dim FilterExpression As String = ""

        ' AndAlso keeps an empty value from reaching CDbl, but a non-numeric value would still
        ' make CDbl throw.
        If drp_FilterDevice.SelectedValue <> "" AndAlso CDbl(drp_FilterDevice.SelectedValue) <> 0 Then
            FilterExpression += " DeviceId = " + drp_FilterDevice.SelectedValue + " and "
        End If

        FilterExpression += " DeviceLogId >0 "
        Return FilterExpression
    End Function

End Class
