<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_DeviceUsers" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc1" %>
<%@ Register TagPrefix="obout" Namespace="Obout.Grid" Assembly="App" %>
<%@ Register TagPrefix="oem" Namespace="OboutInc.EasyMenu_Pro" Assembly="App" %>
<%@ Register TagPrefix="owd" Namespace="OboutInc.Window" Assembly="App" %>
<!DOCTYPE html>
<html>
<head>
  <title>Device users</title>
  <script type="text/javascript">
    function openWindow(id) { document.getElementById(id).style.display = 'block'; return false; }
    function closeWindow(id) { document.getElementById(id).style.display = 'none'; return false; }
  </script>
</head>
<body>
<form id="form1" runat="server">
  <uc1:header ID="MyHeader" runat="server" />
  <p>Tick the users, then choose a command from the menu.</p>
  <obout:Grid ID="Dg_Employees" runat="server">
    <Columns>
      <obout:Column ID="Column1" runat="server" DataField="EmployeeId" HeaderText="Id" />
      <obout:Column ID="Column2" runat="server" DataField="EmployeeCode" HeaderText="Employee Code" />
      <obout:Column ID="Column3" runat="server" DataField="EmployeeName" HeaderText="Employee Name" />
      <obout:Column ID="Column4" runat="server" DataField="EmployeeCodeInDevice" HeaderText="Code in Device" />
      <obout:Column ID="Column5" runat="server" DataField="CompanySName" HeaderText="Company" />
      <obout:Column ID="Column6" runat="server" DataField="DepartmentSName" HeaderText="Department" />
      <obout:Column ID="Column7" runat="server" DataField="CategorySName" HeaderText="Category" />
      <obout:Column ID="Column8" runat="server" DataField="EmployeeRFIDNumber" HeaderText="Card" />
      <obout:Column ID="Column9" runat="server" DataField="DevicePassword" HeaderText="Password" TemplateId="DevicePassword_Template" />
      <obout:Column ID="Column10" runat="server" DataField="EmployeeDeviceGroup" HeaderText="Group" />
      <obout:Column ID="Column11" runat="server" DataField="FPCount" HeaderText="Fingerprints" />
      <obout:Column ID="Column12" runat="server" DataField="FaceCount" HeaderText="Faces" />
    </Columns>
    <Templates>
      <obout:GridTemplate ID="DevicePassword_Template" runat="server"><Template>****</Template></obout:GridTemplate>
    </Templates>
  </obout:Grid>
  <oem:EasyMenu ID="EasyMenu1" runat="server">
    <oem:MenuItem ID="menuItem1" runat="server"><a href="#" onclick="return openWindow('wnd_ChangePrivilege')">Change Privilege</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator1" runat="server" />
    <oem:MenuItem ID="menuItem4" runat="server"><a href="#" onclick="return openWindow('wnd_DeleteMessageWindow')">Delete from Device</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator2" runat="server" />
    <oem:MenuItem ID="menuItem2" runat="server"><a id="lnk_UpdateName" runat="server">Update Name to Device</a></oem:MenuItem>
    <oem:MenuSeparator ID="menuSeparator3" runat="server" />
    <oem:MenuItem ID="btn_UploadUserstoOtherDevice" runat="server"><a href="#" onclick="return openWindow('Wnd_Devices')">Upload to Other Device</a></oem:MenuItem>
  </oem:EasyMenu>
  <owd:Window ID="wnd_ChangePrivilege" runat="server" Title="Change privilege">
    Privilege:
    <select id="drp_Privilage" runat="server">
      <option value="0">User</option><option value="2">Enroller</option><option value="6">Administrator</option><option value="14">Super Administrator</option>
    </select>
    <asp:Button ID="btn_Save" runat="server" Text="Save" />
    <input type="hidden" id="Hdn_Satus" runat="server" />
    <asp:HiddenField ID="Hdn_LoginUserIds" runat="server" />
    <asp:Label ID="lbl_Error" runat="server" ForeColor="Red" />
  </owd:Window>
  <owd:Window ID="wnd_DeleteMessageWindow" runat="server" Title="Delete users">
    Delete the ticked users from the device?
    <asp:Button ID="btn_DelYes" runat="server" Text="Yes" />
    <input type="button" id="Btn_DeleteNo" runat="server" value="No" onclick="closeWindow('wnd_DeleteMessageWindow')" />
    <asp:Label ID="lbl_DelError" runat="server" ForeColor="Red" />
  </owd:Window>
  <owd:Window ID="Wnd_Devices" runat="server" Title="Upload users to other device">
    <asp:Label ID="Label1" runat="server" Text="Device" />
    <asp:DropDownList ID="drp_Device" runat="server" />
    <asp:HiddenField ID="hdn_DeviceComm" runat="server" />
    <asp:Button ID="btn_UploadUsers" runat="server" Text="Upload" />
  </owd:Window>
</form>
</body>
</html>
