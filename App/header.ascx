<%@ Control Language="C#" AutoEventWireup="false" Inherits="header" %>
<div class="header" style="background:#345;color:#fff;padding:6px 8px;margin-bottom:6px">
  <b>Time Attendance</b> &nbsp;
  <a runat="server" href="~/Main.aspx" target="_top" style="color:#fff">Main menu</a> |
  <a runat="server" href="~/Manage/DeviceList.aspx" style="color:#fff">Devices</a> |
  <a runat="server" href="~/Manage/EmployeeDeviceLogs.aspx" style="color:#fff">Device logs</a> |
  <a runat="server" href="~/LogOff.aspx" target="_top" style="color:#fff">Log off</a>
</div>
