<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_DeviceList" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc1" %>
<%@ Register TagPrefix="obout" Namespace="Obout.Grid" Assembly="App" %>
<%@ Register TagPrefix="oem" Namespace="OboutInc.EasyMenu_Pro" Assembly="App" %>
<%@ Register TagPrefix="owd" Namespace="OboutInc.Window" Assembly="App" %>
<%@ Register TagPrefix="ofl" Namespace="OboutInc.Flyout2" Assembly="App" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Devices</title>
  <script type="text/javascript">
    function byId(id) { return document.getElementById(id); }
    var directions = { 'in': 'In Device', 'out': 'Out Device', 'altinout': 'Alternate In/Out Device', 'inout': 'System Direction(In/Out) Device' };
    // Opens the add/edit form with a grid record (edit) or empty (add: DeviceId 0).
    function openDevice(r) {
      r = r || { DeviceId: '0', DeviceFName: '', DeviceSName: '', SerialNumber: '', ConnectionType: 'Tcp/IP', IpAddress: '', TimeZone: '', DeviceDirection: 'in', DeviceType: 'Attendance' };
      byId('Hdn_DeviceId').value = r.DeviceId;
      byId('Hdn_SerialNumber').value = r.SerialNumber;
      byId('txt_DeviceFName').value = r.DeviceFName;
      byId('txt_DeviceShortName').value = r.DeviceSName;
      byId('txt_SerialNo').value = r.SerialNumber;
      byId('drp_ConnectionType').value = r.ConnectionType;
      byId('txt_IpAddress').value = r.IpAddress;
      byId('txt_TimeZone').value = r.TimeZone;
      byId('drp_DeviceDiretion').value = directions[r.DeviceDirection] || 'In Device';
      var types = document.getElementsByName('rbtn_DeviceType');
      for (var i = 0; i < types.length; i++) types[i].checked = (types[i].value == r.DeviceType) || (i == 0 && r.DeviceType == '');
      byId('Flyout1').style.display = 'block';
      return false;
    }
    // Posts the form as the grid's Insert (new device) or Update command; the device type goes with the record as ShiftType.
    function saveDevice() {
      var types = document.getElementsByName('rbtn_DeviceType');
      for (var i = 0; i < types.length; i++) if (types[i].checked) byId('ShiftType').value = types[i].value;
      __doPostBack('grid_Devices', byId('Hdn_DeviceId').value == '0' ? 'Insert' : 'Update');
    }
    // Called by the grid before its Delete command posts: the page deletes the device in Hdn_DeviceId.
    function deleteDevice(command, r) { byId('Hdn_DeviceId').value = r.DeviceId; return true; }
    // Opens the change window for one device setting (hdn_DeviceComm tells btn_SaveChange which).
    function openChange(what) {
      byId('hdn_DeviceComm').value = what;
      byId('lbl_ChangeName').innerHTML = what;
      byId('Wnd_ChangeDeviceDetails').style.display = 'block';
      return false;
    }
  </script>
</head>
<body>
<form id="form1" runat="server">
  <uc1:header ID="MyHeader" runat="server" />
  <p>Tick a device, then choose a command from the menu.</p>
  <oem:EasyMenu ID="EasyMenu1" runat="server">
    <oem:MenuItem ID="menuItem4" runat="server"><a id="btn_ClearLogsFromDevice" runat="server" onserverclick="btn_ClearLogsFromDevice_onserverclick">Clear Logs</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator2" runat="server" />
    <oem:MenuItem ID="btn_ChangeIpAddress" runat="server"><a href="#" onclick="return openChange('Ip Address')">Change IP Address</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator3" runat="server" />
    <oem:MenuItem ID="menuItem3" runat="server"><a id="btn_ResetTransactionStamp" runat="server" onserverclick="btn_ResetTransactionStamp_onserverclick">Reset Transaction Stamp</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator4" runat="server" />
    <oem:MenuItem ID="menuItem5" runat="server"><a id="btn_ResetOpStamp" runat="server" onserverclick="btn_ResetOpStamp_onserverclick">Reset Operation Stamp</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator5" runat="server" />
    <oem:MenuItem ID="menuItem6" runat="server"><a id="A1" runat="server" onserverclick="btn_UploadUsersToDevice_onserverclick">Upload Users</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator6" runat="server" />
    <oem:MenuItem ID="menuItem7" runat="server"><a href="#" onclick="return openChange('SubnetMask')">Change Subnet Mask</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator7" runat="server" />
    <oem:MenuItem ID="menuItem8" runat="server"><a id="btn_RestartDevice" runat="server" onserverclick="btn_RestartDevice_onserverclick">Restart Device</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator8" runat="server" />
    <oem:MenuItem ID="menuItem9" runat="server"><a href="#" onclick="return openChange('GateWay')">Change Gateway</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator9" runat="server" />
    <oem:MenuItem ID="menuItem10" runat="server"><a href="#" onclick="return openChange('Card Key')">Change Card Key</a></oem:MenuItem>
    <oem:MenuSeparator runat="server" />
    <oem:MenuItem runat="server"><a runat="server" onserverclick="btn_ClearAdminPrivilege_onserverclick">Clear Admin Privilege</a></oem:MenuItem>
  </oem:EasyMenu>

  <obout:Grid ID="grid_Devices" runat="server" OnInsertCommand="InsertRecord" OnUpdateCommand="InsertRecord"
      OnDeleteCommand="DeleteRecord" OnRebind="RebindGrid" OnClientCommand="deleteDevice">
    <Columns>
      <obout:Column ID="Column1" runat="server" DataField="DeviceId" HeaderText="Id" />
      <obout:Column ID="Column2" runat="server" DataField="DeviceFName" HeaderText="Name" />
      <obout:Column ID="Column3" runat="server" DataField="DeviceSName" HeaderText="Short Name" />
      <obout:Column ID="Column4" runat="server" DataField="SerialNumber" HeaderText="Serial Number" />
      <obout:Column ID="Column5" runat="server" DataField="DeviceDirection" HeaderText="Direction" />
      <obout:Column ID="Column6" runat="server" DataField="ConnectionType" HeaderText="Connection" />
      <obout:Column ID="Column7" runat="server" DataField="IpAddress" HeaderText="IP Address" />
      <obout:Column ID="Column8" runat="server" DataField="DeviceType" HeaderText="Type" />
      <obout:Column ID="Column9" runat="server" DataField="TimeZone" HeaderText="Time Zone" />
      <obout:Column ID="Column10" runat="server" DataField="LastPing" HeaderText="Last Ping" TemplateId="LastPing_Template" />
      <obout:Column ID="Column11" runat="server" DataField="TransactionStamp" HeaderText="Transaction Stamp" TemplateId="DeviceStatus_Template" />
      <obout:Column ID="Column12" runat="server" DataField="DeviceId" HeaderText="Edit" TemplateId="tplEditBtn" HeaderTemplateId="tplAddBtn" />
      <obout:Column ID="Column13" runat="server" HeaderText="Delete" AllowDelete="true" />
      <obout:Column runat="server" HeaderText="Users" TemplateId="tplViewUsersInDeviceBtn" />
    </Columns>
    <Templates>
      <obout:GridTemplate ID="tplEditBtn" runat="server"><Template><a href="#" onclick="return openDevice(Grid_Record(this))">Edit</a></Template></obout:GridTemplate>
      <obout:GridTemplate ID="tplAddBtn" runat="server"><Template><a href="#" onclick="return openDevice(null)">Add</a></Template></obout:GridTemplate>
      <obout:GridTemplate ID="tplViewUsersInDeviceBtn" runat="server"><Template><a href="DeviceUsers.aspx?DeviceId={DeviceId:url}&amp;SerialNumber={SerialNumber:url}">Users</a></Template></obout:GridTemplate>
      <obout:GridTemplate ID="LastPing_Template" runat="server"><Template>{LastPing}</Template></obout:GridTemplate>
      <obout:GridTemplate ID="DeviceStatus_Template" runat="server"><Template>{TransactionStamp}</Template></obout:GridTemplate>
    </Templates>
  </obout:Grid>

  <ofl:Flyout ID="Flyout1" runat="server">
    <table>
      <tr><td>Device Name</td><td><asp:TextBox ID="txt_DeviceFName" runat="server" /></td></tr>
      <tr><td>Short Name</td><td><asp:TextBox ID="txt_DeviceShortName" runat="server" /></td></tr>
      <tr><td>Serial Number</td><td><asp:TextBox ID="txt_SerialNo" runat="server" /></td></tr>
      <tr><td>Connection Type</td><td><select id="drp_ConnectionType" runat="server"><option>Tcp/IP</option><option>Serial</option><option>USB</option></select></td></tr>
      <tr><td>IP Address</td><td><asp:TextBox ID="txt_IpAddress" runat="server" /></td></tr>
      <tr><td>Time Zone</td><td><asp:TextBox ID="txt_TimeZone" runat="server" /></td></tr>
      <tr><td>Direction</td><td><select id="drp_DeviceDiretion" runat="server"><option>In Device</option><option>Out Device</option><option>Alternate In/Out Device</option><option>System Direction(In/Out) Device</option></select></td></tr>
      <tr><td>Device Type</td><td><asp:RadioButtonList ID="rbtn_DeviceType" runat="server" RepeatDirection="Horizontal">
            <asp:ListItem Selected="True">Attendance</asp:ListItem><asp:ListItem>Access Control</asp:ListItem></asp:RadioButtonList></td></tr>
    </table>
    <asp:Label ID="Lbl_InvalidError" runat="server" ForeColor="Red" />
    <asp:HiddenField ID="Hdn_DeviceId" runat="server" Value="0" />
    <asp:HiddenField ID="Hdn_SerialNumber" runat="server" />
    <input type="hidden" id="ShiftType" name="grid_Devices$Record$ShiftType" />
    <input type="button" value="Save" onclick="saveDevice()" />
    <input type="button" value="Cancel" onclick="byId('Flyout1').style.display='none'" />
  </ofl:Flyout>

  <owd:Window ID="Wnd_ChangeDeviceDetails" runat="server" Title="Change device setting">
    New <asp:Label ID="lbl_ChangeName" runat="server" />:
    <asp:TextBox ID="txt_ChangeIpAddress" runat="server" />
    <asp:HiddenField ID="hdn_DeviceComm" runat="server" />
    <asp:Button ID="btn_SaveChange" runat="server" Text="Save" />
    <asp:Label ID="lbl_Error" runat="server" ForeColor="Red" />
  </owd:Window>
</form>
</body>
</html>
