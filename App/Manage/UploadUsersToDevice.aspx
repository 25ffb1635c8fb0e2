<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manage_UploadUsersToDevice" %>
<%@ Register Src="~/header.ascx" TagName="header" TagPrefix="uc1" %>
<%@ Register TagPrefix="obout" Namespace="Obout.Grid" Assembly="App" %>
<!DOCTYPE html>
<html>
<head><title>Upload users to device</title></head>
<body>
<form id="form1" runat="server">
  <uc1:header ID="MyHeader" runat="server" />
  <p>Tick the employees to upload to the device, choose what to send, then Upload.</p>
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
  <p>
    <asp:CheckBox ID="Chk_ListEmpWithBioDetails" runat="server" Text="List only employees with biometric details" Checked="true" />
    <asp:DropDownList ID="drp_ToGroup" runat="server" Visible="false" />
    <asp:CheckBox ID="Chk_UserInfo" runat="server" Text="User information" Checked="true" Enabled="false" />
    <asp:CheckBox ID="chk_Card" runat="server" Text="Card" Checked="true" />
    <asp:CheckBox ID="chk_Password" runat="server" Text="Password" Checked="true" />
    <asp:CheckBox ID="chk_FingerPrints" runat="server" Text="Fingerprints" Checked="true" />
    <asp:Button ID="btn_Upload" runat="server" Text="Upload" />
  </p>
</form>
</body>
</html>
