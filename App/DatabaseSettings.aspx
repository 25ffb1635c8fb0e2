<%@ Page Language="C#" AutoEventWireup="false" Inherits="DatabaseSettings" %>
<%@ Register TagPrefix="owd" Namespace="OboutInc.Window" Assembly="App" %>
<!DOCTYPE html>
<html>
<head><title>Database settings</title></head>
<body>
<form id="form1" runat="server">
  <owd:Window ID="DatabaseSettingsDialog" runat="server" Title="Database settings: MS SQL Server">
    <table>
      <tr><td><asp:Label ID="Lbl_ProviderName" runat="server" Text="Database Type" /></td>
          <td><asp:DropDownList ID="Drp_SqlDatabaseType" runat="server" AutoPostBack="true">
                <asp:ListItem>MS SQL Server</asp:ListItem><asp:ListItem>Oracle</asp:ListItem><asp:ListItem>PostgreSQL</asp:ListItem>
              </asp:DropDownList></td></tr>
      <tr><td><asp:Label ID="lbl_DatabaseServer" runat="server" Text="Server" /></td>
          <td><asp:TextBox ID="Txt_DatabaseServer" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Lbl_DatabaseName" runat="server" Text="Database" /></td>
          <td><asp:TextBox ID="Txt_DatabaseName" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Lbl_AuthenticationType" runat="server" Text="Authentication" /></td>
          <td><asp:DropDownList ID="Drp_AuthenticationType" runat="server" AutoPostBack="true" /></td></tr>
      <tr><td><asp:Label ID="Lbl_DatabaseUserName" runat="server" Text="User Name" /></td>
          <td><asp:TextBox ID="Txt_DatabaseUserName" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Lbl_DatabaseCode" runat="server" Text="Password" /></td>
          <td><asp:TextBox ID="Txt_DatabaseCode" runat="server" TextMode="Password" /></td></tr>
    </table>
    <asp:Button ID="btn_TestDB" runat="server" Text="Test Connection" />
    <asp:Button ID="Btn_Save" runat="server" Text="Save" /><br />
    <asp:Label ID="Lbl_Error" runat="server" ForeColor="Red" />
  </owd:Window>
  <owd:Window ID="Oracle_DatabaseSettingsDialog" runat="server" Title="Database settings: Oracle">
    <table>
      <tr><td><asp:Label ID="Label1" runat="server" Text="Database Type" /></td>
          <td><asp:DropDownList ID="drp_OracleDatabaseType" runat="server" AutoPostBack="true">
                <asp:ListItem>Oracle</asp:ListItem><asp:ListItem>MS SQL Server</asp:ListItem><asp:ListItem>PostgreSQL</asp:ListItem>
              </asp:DropDownList></td></tr>
      <tr><td><asp:Label ID="Label2" runat="server" Text="Server" /></td>
          <td><asp:TextBox ID="txt_OracleDatabaseServer" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label3" runat="server" Text="User Name" /></td>
          <td><asp:TextBox ID="txt_OraclleUserName" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label4" runat="server" Text="Password" /></td>
          <td><asp:TextBox ID="txt_OraclePassword" runat="server" TextMode="Password" /></td></tr>
      <tr><td><asp:Label ID="Label5" runat="server" Text="Port" /></td>
          <td><asp:TextBox ID="txt_PortNumber" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label6" runat="server" Text="Service Name" /></td>
          <td><asp:TextBox ID="txt_ServiceName" runat="server" /></td></tr>
    </table>
    <asp:Button ID="btn_OracleTestDB" runat="server" Text="Test Connection" />
    <asp:Button ID="btn_OracleSave" runat="server" Text="Save" /><br />
    <asp:Label ID="lbl_OracleError" runat="server" ForeColor="Red" />
  </owd:Window>
  <owd:Window ID="wnd_PostgreSQLDialog" runat="server" Title="Database settings: PostgreSQL">
    <table>
      <tr><td>Database Type</td>
          <td><asp:DropDownList ID="drp_PostgreSQLType" runat="server" AutoPostBack="true">
                <asp:ListItem>PostgreSQL</asp:ListItem><asp:ListItem>MS SQL Server</asp:ListItem><asp:ListItem>Oracle</asp:ListItem>
              </asp:DropDownList></td></tr>
      <tr><td><asp:Label ID="Label8" runat="server" Text="Server" /></td>
          <td><asp:TextBox ID="txt_PostgreSQLServer" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label11" runat="server" Text="Port" /></td>
          <td><asp:TextBox ID="txt_PostgreSQLPort" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label7" runat="server" Text="Database" /></td>
          <td><asp:TextBox ID="txt_PostgreSQLDatabaseName" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label9" runat="server" Text="User Name" /></td>
          <td><asp:TextBox ID="txt_PostgreSQLUserName" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label10" runat="server" Text="Password" /></td>
          <td><asp:TextBox ID="txt_PostgreSQLPassword" runat="server" TextMode="Password" /></td></tr>
    </table>
    <asp:Button ID="btn_PostgreSQLTestConnection" runat="server" Text="Test Connection" />
    <asp:Button ID="btn_PostgreSQLSave" runat="server" Text="Save" /><br />
    <asp:Label ID="lbl_PostgreSQLError" runat="server" ForeColor="Red" />
  </owd:Window>
</form>
</body>
</html>
