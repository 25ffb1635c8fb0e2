Imports System.Web

Partial Public Class DatabaseSettings
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' On the first request only, the authentication dropdown is bound before the stored
            ' settings are read. LoadDatabaseDetails sets its SelectedValue, and that value has to
            ' match one of the bound items. On postbacks, the controls keep their posted values
            ' and nothing is reloaded.
            LoadAuthenticationDetail()
            LoadDatabaseDetails()
        End If
    End Sub
    ''' <summary>
    ''' Saves the SQL Server dialog. The type is passed as the fixed string "MS SQL Server",
    ''' whatever the dialog's type dropdown shows. The library reports failure by filling
    ''' objError.Message, and an empty message is treated as success.
    ''' </summary>
    Protected Sub btn_Save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_Save.Click
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' Authentication goes as the selected item's text. The dropdown is bound from a plain
        ' string array, so text and value are the same string, e.g. "Windows Authentication".
        eTimeTrackLiteLibrary.Manage.SettingsManagement.SaveSqlDBSettings("MS SQL Server", Txt_DatabaseServer.Text, Txt_DatabaseName.Text, Drp_AuthenticationType.SelectedItem.Text, Txt_DatabaseUserName.Text, Txt_DatabaseCode.Text, objError)
        If (objError.Message <> "") Then
            Lbl_Error.Visible = True
            Lbl_Error.Text = "Error:-" & objError.Message
        Else
            ' Only the success path sets the label to blue, and error paths leave its colour
            ' alone.
            Lbl_Error.ForeColor = Drawing.Color.Blue
            Lbl_Error.Visible = True
            Lbl_Error.Text = "Database Updated Successfully"
            ' The script is written straight into the response, so after the save the browser
            ' replaces the location of window.parent with Default.aspx. When the page is not
            ' framed, window.parent is the page itself.
            Response.Write("<script type='text/javascript'>window.parent.location.href='./Default.aspx'</script>")
        End If
    End Sub
    ''' <summary>
    ''' Reads the stored settings, opens the dialog that matches the stored type, then either shows
    ''' the read error and stops, or fills that dialog's fields from the stored values.
    ''' </summary>
    Sub LoadDatabaseDetails()
        Dim DbServer As String = ""
        Dim DatabaseName As String = ""
        Dim DatabaseUserName As String = ""
        Dim DatabasePassword As String = ""
        Dim intAuthentication As Boolean
        Dim ErrorObject As eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim strAuthentication As String = ""
        Dim DbType As String = ""
        Dim PortNumber As String = ""
        Dim StrServiceName As String = ""

        ErrorObject = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        ' Results come back through the arguments, not a return value. Each string starts as "",
        ' so any value left unset still compares as empty below.
        eTimeTrackLiteLibrary.Manage.SettingsManagement.GetDBSettings(DbType, DbServer, DatabaseName, strAuthentication, intAuthentication, DatabaseUserName, DatabasePassword, PortNumber, StrServiceName, ErrorObject)



        ' At most one dialog is opened here, chosen by exact string match on the stored type. An
        ' empty or unknown type opens none, and the last error branch below partly covers that
        ' case.
        If DbType = "MS SQL Server" Then
            DatabaseSettingsDialog.Visible = True
            DatabaseSettingsDialog.VisibleOnLoad = True

        ElseIf DbType = "Oracle" Then
            Oracle_DatabaseSettingsDialog.Visible = True
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = True

        ElseIf DbType = "PostgreSQL" Then
            wnd_PostgreSQLDialog.Visible = True
            wnd_PostgreSQLDialog.VisibleOnLoad = True
        End If

        ' Each error goes to the label of the dialog just opened, and every branch returns so no
        ' fields are filled after a failed read. Example: DbType "" with Message "timeout" fails
        ' the first three tests. The fourth then opens the SQL Server dialog so the message has a
        ' visible place to appear.
        If ErrorObject.Message <> "" And DbType = "Oracle" Then
            lbl_OracleError.Visible = True
            lbl_OracleError.Text = ErrorObject.Message
            Return
        ElseIf ErrorObject.Message <> "" And DbType = "MS SQL Server" Then
            Lbl_Error.Visible = True
            Lbl_Error.Text = ErrorObject.Message
            Return
        ElseIf ErrorObject.Message <> "" And DbType = "PostgreSQL" Then
            lbl_PostgreSQLError.Visible = True
            lbl_PostgreSQLError.Text = ErrorObject.Message
            Return
        ElseIf ErrorObject.Message <> "" Then
            DatabaseSettingsDialog.Visible = True
            DatabaseSettingsDialog.VisibleOnLoad = True
            Lbl_Error.Visible = True
            Lbl_Error.Text = ErrorObject.Message
            Return
        End If

        ' With no error, only the matching dialog is filled. An unknown type with no error leaves
        ' every dialog hidden and every field empty.
        If DbType = "Oracle" Then

            ' Assigning SelectedItem.Value rewrites the Value of whichever item is currently
            ' selected. It does not change which item is selected.
            drp_OracleDatabaseType.SelectedItem.Value = DbType
            txt_OracleDatabaseServer.Text = DbServer
            txt_OraclleUserName.Text = DatabaseUserName
            txt_OraclePassword.Text = DatabasePassword
            txt_PortNumber.Text = PortNumber
            txt_ServiceName.Text = StrServiceName

        ElseIf DbType = "MS SQL Server" Then

            Drp_SqlDatabaseType.SelectedItem.Value = DbType
            Lbl_Error.Visible = False
            Lbl_Error.Text = ""
            Txt_DatabaseServer.Text = DbServer
            Txt_DatabaseName.Text = DatabaseName
            Txt_DatabaseUserName.Text = DatabaseUserName
            Txt_DatabaseCode.Text = DatabasePassword
            ' The stored string must equal one of the two bound items. Setting SelectedValue in
            ' code raises no SelectedIndexChanged event, so the enable/disable logic is called
            ' directly afterwards.
            Drp_AuthenticationType.SelectedValue = strAuthentication
            Drp_AuthenticationType_Changed()
        ElseIf DbType = "PostgreSQL" Then
            drp_PostgreSQLType.SelectedItem.Value = DbType
            lbl_PostgreSQLError.Visible = False
            lbl_PostgreSQLError.Text = ""
            txt_PostgreSQLServer.Text = DbServer
            txt_PostgreSQLDatabaseName.Text = DatabaseName
            txt_PostgreSQLPort.Text = PortNumber
            txt_PostgreSQLUserName.Text = DatabaseUserName
            txt_PostgreSQLPassword.Text = DatabasePassword
        End If
    End Sub
    ''' <summary>
    ''' Binds the two authentication modes. Each item's text and value are the same string, and the
    ''' comparisons with "Windows Authentication" elsewhere in this class depend on that.
    ''' </summary>
    Public Sub LoadAuthenticationDetail()

        Dim myarray() As String
        Dim i As Integer = 0
        ' VB declares an upper bound, not a length, so (1) gives two slots, indexes 0 and 1.
        Dim array_list(1) As String
        array_list(0) = "Windows Authentication"
        array_list(1) = "Sql Server Authentication"
        myarray = array_list
        Drp_AuthenticationType.DataSource = myarray
        Drp_AuthenticationType.DataBind()
    End Sub

    ''' <summary>
    ''' Selects a mode and sets the credential boxes in one step. Any string other than "Windows
    ''' Authentication", including empty, falls to SQL Server authentication with both boxes
    ''' enabled.
    ''' </summary>
    Public Sub LoadAuthenticationDetail(ByVal Authentication As String)

        If Authentication = "Windows Authentication" Then
            Drp_AuthenticationType.SelectedValue = "Windows Authentication"
            Txt_DatabaseUserName.Enabled = False
            Txt_DatabaseCode.Enabled = False
        Else
            Drp_AuthenticationType.SelectedValue = "Sql Server Authentication"
            Txt_DatabaseUserName.Enabled = True
            Txt_DatabaseCode.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Tests the SQL Server values currently in the form without saving them. The returned string
    ''' is empty when the connection worked, otherwise it holds the error text.
    ''' </summary>
    Protected Sub btn_TestDB_Click(sender As Object, e As EventArgs) Handles btn_TestDB.Click
        Lbl_Error.Visible = True
        Dim ErrorMessage As String = ""
        ' DropDownList.Text returns the selected value, which here equals the text that Save
        ' passes.
        ErrorMessage = eTimeTrackLiteLibrary.DatabaseConnection.TestSqlDB("MS SQL Server", Txt_DatabaseServer.Text, Txt_DatabaseName.Text, Drp_AuthenticationType.Text, Txt_DatabaseUserName.Text, Txt_DatabaseCode.Text)
        If ErrorMessage <> "" Then
            Lbl_Error.Text = "Error:-" & ErrorMessage
        Else
            Lbl_Error.ForeColor = Drawing.Color.Blue
            Lbl_Error.Text = "Connection established Successfully."
        End If
    End Sub

    ''' <summary>
    ''' The Oracle test uses server, user, password, port and service name. The Oracle dialog has no
    ''' database-name field.
    ''' </summary>
    Protected Sub btn_OracleTestDB_Click(sender As Object, e As EventArgs) Handles btn_OracleTestDB.Click
        lbl_OracleError.Visible = True
        Dim ErrorMessage As String = ""
        ErrorMessage = eTimeTrackLiteLibrary.DatabaseConnection.TestOracleDB(txt_OracleDatabaseServer.Text, txt_OraclleUserName.Text, txt_OraclePassword.Text, txt_PortNumber.Text, txt_ServiceName.Text)
        If ErrorMessage <> "" Then
            lbl_OracleError.Text = "Error:-" & ErrorMessage
        Else
            lbl_OracleError.ForeColor = Drawing.Color.Blue
            lbl_OracleError.Text = "Connection established Successfully."
        End If
    End Sub

    Protected Sub btn_PostGreSqlTestDB_Click(sender As Object, e As EventArgs) Handles btn_PostgreSQLTestConnection.Click
        lbl_PostgreSQLError.Visible = True
        Dim ErrorMessage As String = ""
        ' The port goes through as the raw typed text and is never converted to a number here.
        Dim strPortNumber As String = txt_PostgreSQLPort.Text
        ErrorMessage = eTimeTrackLiteLibrary.DatabaseConnection.TestPostgreSQLDB(txt_PostgreSQLServer.Text, strPortNumber, txt_PostgreSQLDatabaseName.Text, txt_PostgreSQLUserName.Text, txt_PostgreSQLPassword.Text)
        If ErrorMessage <> "" Then
            lbl_PostgreSQLError.Text = "Error:-" & ErrorMessage
        Else
            lbl_PostgreSQLError.ForeColor = Drawing.Color.Blue
            lbl_PostgreSQLError.Text = "Connection established Successfully."
        End If
    End Sub
    ''' <summary>
    ''' Each dialog has its own type dropdown, so switching database type is possible from any of
    ''' them. This handler and the two below share one pattern: open the dialog for the chosen type
    ''' and hide the other two, setting Visible and VisibleOnLoad together as LoadDatabaseDetails
    ''' does. Example: choosing "PostgreSQL" here hides the Oracle and SQL Server dialogs and opens
    ''' the PostgreSQL one, whose fields keep whatever they last held. A value outside the three
    ''' names changes nothing.
    ''' </summary>
    Protected Sub drp_OracleDatabaseType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles drp_OracleDatabaseType.SelectedIndexChanged
        If drp_OracleDatabaseType.SelectedValue = "Oracle" Then
            DatabaseSettingsDialog.Visible = False
            DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = False
            wnd_PostgreSQLDialog.VisibleOnLoad = False
            Oracle_DatabaseSettingsDialog.Visible = True
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = True
            drp_OracleDatabaseType.SelectedValue = "Oracle"
        ElseIf drp_OracleDatabaseType.SelectedValue = "MS SQL Server" Then
            DatabaseSettingsDialog.Visible = True
            DatabaseSettingsDialog.VisibleOnLoad = True
            Oracle_DatabaseSettingsDialog.Visible = False
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = False
            wnd_PostgreSQLDialog.VisibleOnLoad = False
            drp_OracleDatabaseType.SelectedValue = "MS SQL Server"
        ElseIf drp_OracleDatabaseType.SelectedValue = "PostgreSQL" Then
            DatabaseSettingsDialog.Visible = False
            DatabaseSettingsDialog.VisibleOnLoad = False
            Oracle_DatabaseSettingsDialog.Visible = False
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = True
            wnd_PostgreSQLDialog.VisibleOnLoad = True
            drp_OracleDatabaseType.SelectedValue = "PostgreSQL"
        End If
    End Sub

    ''' <summary>
    ''' Same switching as the Oracle dropdown handler, driven by the SQL Server dialog's type
    ''' dropdown.
    ''' </summary>
    Protected Sub Drp_SqlDatabaseType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Drp_SqlDatabaseType.SelectedIndexChanged
        If Drp_SqlDatabaseType.SelectedValue = "Oracle" Then
            DatabaseSettingsDialog.Visible = False
            DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = False
            wnd_PostgreSQLDialog.VisibleOnLoad = False
            Oracle_DatabaseSettingsDialog.Visible = True
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = True
            Drp_SqlDatabaseType.SelectedValue = "Oracle"
        ElseIf Drp_SqlDatabaseType.SelectedValue = "MS SQL Server" Then
            DatabaseSettingsDialog.Visible = True
            DatabaseSettingsDialog.VisibleOnLoad = True
            Oracle_DatabaseSettingsDialog.Visible = False
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = False
            wnd_PostgreSQLDialog.VisibleOnLoad = False
            Drp_SqlDatabaseType.SelectedValue = "MS SQL Server"
        ElseIf Drp_SqlDatabaseType.SelectedValue = "PostgreSQL" Then
            DatabaseSettingsDialog.Visible = False
            DatabaseSettingsDialog.VisibleOnLoad = False
            Oracle_DatabaseSettingsDialog.Visible = False
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = True
            wnd_PostgreSQLDialog.VisibleOnLoad = True
            Drp_SqlDatabaseType.SelectedValue = "PostgreSQL"
        End If
    End Sub

    ''' <summary>
    ''' Same switching again, driven by the PostgreSQL dialog's type dropdown, so all three dialogs
    ''' can switch to one another.
    ''' </summary>
    Protected Sub drp_PostgreSQLType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles drp_PostgreSQLType.SelectedIndexChanged
        If drp_PostgreSQLType.SelectedValue = "Oracle" Then
            DatabaseSettingsDialog.Visible = False
            DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = False
            wnd_PostgreSQLDialog.VisibleOnLoad = False
            Oracle_DatabaseSettingsDialog.Visible = True
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = True
            drp_PostgreSQLType.SelectedValue = "Oracle"
        ElseIf drp_PostgreSQLType.SelectedValue = "MS SQL Server" Then
            DatabaseSettingsDialog.Visible = True
            DatabaseSettingsDialog.VisibleOnLoad = True
            Oracle_DatabaseSettingsDialog.Visible = False
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = False
            wnd_PostgreSQLDialog.VisibleOnLoad = False
            drp_PostgreSQLType.SelectedValue = "MS SQL Server"
        ElseIf drp_PostgreSQLType.SelectedValue = "PostgreSQL" Then
            DatabaseSettingsDialog.Visible = False
            DatabaseSettingsDialog.VisibleOnLoad = False
            Oracle_DatabaseSettingsDialog.Visible = False
            Oracle_DatabaseSettingsDialog.VisibleOnLoad = False
            wnd_PostgreSQLDialog.Visible = True
            wnd_PostgreSQLDialog.VisibleOnLoad = True
            drp_PostgreSQLType.SelectedValue = "PostgreSQL"
        End If
    End Sub

    ''' <summary>
    ''' Only forwards the event. The toggle lives in a separate method so that LoadDatabaseDetails
    ''' can run it after restoring the stored mode.
    ''' </summary>
    Protected Sub Drp_AuthenticationType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Drp_AuthenticationType.SelectedIndexChanged
        Drp_AuthenticationType_Changed()
    End Sub
    ''' <summary>
    ''' Windows Authentication disables the user name and password boxes. Any other selected value
    ''' enables them, including an empty one.
    ''' </summary>
    Public Sub Drp_AuthenticationType_Changed()
        If Drp_AuthenticationType.SelectedValue = "Windows Authentication" Then
            Txt_DatabaseUserName.Enabled = False
            Txt_DatabaseCode.Enabled = False
        Else
            Txt_DatabaseUserName.Enabled = True
            Txt_DatabaseCode.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Saves the Oracle dialog under the fixed type "Oracle", using the same error-object
    ''' convention as the SQL Server save.
    ''' </summary>
    Protected Sub btn_OracleSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_OracleSave.Click
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        eTimeTrackLiteLibrary.Manage.SettingsManagement.SaveOracleDBSettings("Oracle", txt_OracleDatabaseServer.Text, txt_OraclleUserName.Text, txt_OraclePassword.Text, txt_PortNumber.Text, txt_ServiceName.Text, objError)
        If (objError.Message <> "") Then
            lbl_OracleError.Visible = True
            lbl_OracleError.Text = "Error:-" & objError.Message
        Else
            lbl_OracleError.ForeColor = Drawing.Color.Blue
            lbl_OracleError.Visible = True
            lbl_OracleError.Text = "Database Updated Successfully"
            ' On success, the parent window is sent to Default.aspx, here by a path one level up
            ' from this page.
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>")
        End If
    End Sub

    ''' <summary>
    ''' Saves the PostgreSQL dialog under the fixed type "PostgreSQL". Arguments follow the same
    ''' order as the PostgreSQL test: server, port, database, user, password.
    ''' </summary>
    Protected Sub btn_PostgreSQLSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_PostgreSQLSave.Click
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        Dim strPortNumber As String = txt_PostgreSQLPort.Text
        eTimeTrackLiteLibrary.Manage.SettingsManagement.SavePostgreSQLSettings("PostgreSQL", txt_PostgreSQLServer.Text, strPortNumber, txt_PostgreSQLDatabaseName.Text, txt_PostgreSQLUserName.Text, txt_PostgreSQLPassword.Text, objError)
        If (objError.Message <> "") Then
            lbl_PostgreSQLError.Visible = True
            lbl_PostgreSQLError.Text = "Error:-" & objError.Message
        Else
            lbl_PostgreSQLError.ForeColor = Drawing.Color.Blue
            lbl_PostgreSQLError.Visible = True
            lbl_PostgreSQLError.Text = "Database Updated Successfully"
            ' On success, the parent window is sent to Default.aspx, resolved relative to the
            ' current page's folder.
            Response.Write("<script type='text/javascript'>window.parent.location.href='Default.aspx'</script>")
        End If
    End Sub

End Class
