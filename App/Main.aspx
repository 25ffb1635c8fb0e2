<%@ Page Language="C#" AutoEventWireup="false" Inherits="Main" %>
<%@ Register TagPrefix="oem" Namespace="OboutInc.EasyMenu_Pro" Assembly="App" %>
<%@ Register TagPrefix="owd" Namespace="OboutInc.Window" Assembly="App" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Main menu</title></head>
<body>
<form id="form1" runat="server">
  <oem:EasyMenu ID="EasymenuMain" runat="server">
    <oem:MenuSeparator ID="mainMenuSeparator1" runat="server" />
    <oem:MenuItem ID="MenuItem4" runat="server"><a href="Main.aspx" target="_top">Home</a></oem:MenuItem>
    <oem:MenuSeparator ID="mainMenuSeparator2" runat="server" />
    <oem:MenuItem ID="MenuItem5" runat="server"><a href="Manage/DeviceList.aspx" target="content">Devices</a></oem:MenuItem>
    <oem:MenuSeparator ID="mainMenuSeparator3" runat="server" />
    <oem:MenuItem ID="MenuItem8" runat="server"><a href="Manage/EmployeeDeviceLogs.aspx" target="content">Device Logs</a></oem:MenuItem>
    <oem:MenuSeparator ID="MenuSeparator5" runat="server" />
    <oem:MenuItem ID="MenuItem1" runat="server"><a href="DatabaseSettings.aspx" target="content">Database Settings</a></oem:MenuItem>
    <oem:MenuSeparator ID="MenuSeparator11" runat="server" />
    <oem:MenuItem ID="MenuItem2" runat="server"><a href="AboutUs.aspx" target="content">About</a></oem:MenuItem>
    <oem:MenuSeparator ID="MenuSeparator2" runat="server" />
    <oem:MenuItem ID="LogOff1" runat="server"><a href="LogOff.aspx" target="_top">Log off</a></oem:MenuItem>
  </oem:EasyMenu>
  <owd:Window ID="mySessionTimeOutWindow" runat="server" Title="Session">
    <asp:Label ID="lblSession" runat="server" Text="Your session has ended." /> <a href="Default.aspx" target="_top">Log in</a>
  </owd:Window>
  <iframe name="content" src="Manage/DeviceList.aspx" style="width:100%;height:640px;border:0"></iframe>
</form>
</body>
</html>
