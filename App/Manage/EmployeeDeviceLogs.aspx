<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_EmployeeDeviceLogs" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc1" %>
<%@ Register TagPrefix="obout" Namespace="Obout.Grid" Assembly="App" %>
<%@ Register TagPrefix="ofl" Namespace="OboutInc.Flyout2" Assembly="App" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Device logs</title>
  <script type="text/javascript">
    function byId(id) { return document.getElementById(id); }
    // Selects the option whose value is v, or v without or with a leading zero.
    function setSel(id, v) {
      var s = byId(id), n = parseInt(v, 10), tries = [v, String(n), (n < 10 ? '0' : '') + n];
      for (var i = 0; i < tries.length; i++) {
        for (var j = 0; j < s.options.length; j++) if (s.options[j].value == tries[i]) { s.selectedIndex = j; return; }
      }
    }
    // Opens the edit form with a grid record.
    function openLog(r) {
      byId('hdn_EmployeeManulEntryId').value = r.DeviceLogId;
      byId('txt_EmployeeName').value = r.EmployeeName;
      byId('txt_EmployeeCode').value = r.UserId;
      setSel('drp_WorkCode', r.WorkCode);
      setSel('drp_DeviceName', r.DeviceId);
      var d = r.LogDate.split(/[- :]/);
      setSel('drp_Year', d[0]); setSel('drp_Month', d[1]); setSel('drp_Day', d[2]);
      setSel('drp_Hour', d[3]); setSel('drp_Minuts', d[4]);
      setSel('drp_Direcion', r.Direction);
      byId('Flyout1').style.display = 'block';
      return false;
    }
    // Called by the grid before its Delete command posts: the page deletes the log in hdn_EmployeeManulEntryId.
    function deleteLog(command, r) { byId('hdn_EmployeeManulEntryId').value = r.DeviceLogId; return true; }
  </script>
</head>
<body>
<form id="form1" runat="server">
  <uc1:header ID="MyHeader" runat="server" />
  Device: <asp:DropDownList ID="drp_FilterDevice" runat="server" AutoPostBack="true" />

  <obout:Grid ID="Dg_EmployeeLogRecords" runat="server" OnInsertCommand="InsertRecord" OnUpdateCommand="InsertRecord"
      OnDeleteCommand="DeleteRecord" OnRebind="RebindGrid" OnClientCommand="deleteLog">
    <Columns>
      <obout:Column ID="Column1" runat="server" DataField="DeviceLogId" HeaderText="Log Id" />
      <obout:Column ID="Column2" runat="server" DataField="LogDate" HeaderText="Log Date" />
      <obout:Column ID="Column3" runat="server" DataField="EmployeeCode" HeaderText="Employee Code" />
      <obout:Column ID="Column4" runat="server" DataField="EmployeeName" HeaderText="Employee Name" />
      <obout:Column ID="Column5" runat="server" DataField="UserId" HeaderText="Code in Device" />
      <obout:Column ID="Column6" runat="server" DataField="DeviceSName" HeaderText="Device" />
      <obout:Column ID="Column7" runat="server" DataField="DeviceId" HeaderText="Device Id" Visible="false" />
      <obout:Column ID="Column8" runat="server" DataField="Direction" HeaderText="Direction" />
      <obout:Column ID="Column9" runat="server" DataField="WorkCode" HeaderText="Work Code" />
      <obout:Column ID="Column10" runat="server" DataField="CompanySName" HeaderText="Company" />
      <obout:Column ID="Column11" runat="server" DataField="DepartmentSName" HeaderText="Department" />
      <obout:Column ID="Column12" runat="server" DataField="CategorySName" HeaderText="Category" />
      <obout:Column ID="Column13" runat="server" DataField="DeviceLogId" HeaderText="Edit" TemplateId="tplEditActualLeavesBtn" HeaderTemplateId="tplAddBtn" />
      <obout:Column ID="Column14" runat="server" HeaderText="Delete" AllowDelete="true" />
    </Columns>
    <Templates>
      <obout:GridTemplate ID="tplEditActualLeavesBtn" runat="server"><Template><a href="#" onclick="return openLog(Grid_Record(this))">Edit</a></Template></obout:GridTemplate>
      <obout:GridTemplate ID="tplAddBtn" runat="server"><Template><a href="#" onclick="__doPostBack('Dg_EmployeeLogRecords','Rebind');return false;">Refresh</a></Template></obout:GridTemplate>
    </Templates>
  </obout:Grid>

  <ofl:Flyout ID="Flyout1" runat="server">
    <table>
      <tr><td>Employee Name</td><td><asp:TextBox ID="txt_EmployeeName" runat="server" /></td></tr>
      <tr><td>Code in Device</td><td><asp:TextBox ID="txt_EmployeeCode" runat="server" /></td></tr>
      <tr><td>Work Code</td><td><asp:DropDownList ID="drp_WorkCode" runat="server" /></td></tr>
      <tr><td>Device</td><td><asp:DropDownList ID="drp_DeviceName" runat="server" /></td></tr>
      <tr><td>Date</td><td><select id="drp_Day" runat="server"></select> <select id="drp_Month" runat="server"></select> <select id="drp_Year" runat="server"></select></td></tr>
      <tr><td>Time</td><td><asp:DropDownList ID="drp_Hour" runat="server" /> : <asp:DropDownList ID="drp_Minuts" runat="server" /></td></tr>
      <tr><td>Direction</td><td><select id="drp_Direcion" runat="server"><option value="in">In</option><option value="out">Out</option></select></td></tr>
    </table>
    <asp:Label ID="Lbl_InvalidError" runat="server" ForeColor="Red" />
    <asp:HiddenField ID="hdn_EmployeeManulEntryId" runat="server" Value="0" />
    <input type="button" value="Save" onclick="__doPostBack('Dg_EmployeeLogRecords','Update')" />
    <input type="button" value="Cancel" onclick="byId('Flyout1').style.display='none'" />
  </ofl:Flyout>
</form>
</body>
</html>
