<%@ Page Language="C#" AutoEventWireup="false" Inherits="_Default" %>
<%@ Register TagPrefix="owd" Namespace="OboutInc.Window" Assembly="App" %>
<%@ Register TagPrefix="cc1" Namespace="WebControlCaptcha" Assembly="App" %>
<!DOCTYPE html>
<html>
<head><title>Log in</title></head>
<body>
<form id="form1" runat="server">
  <owd:Dialog ID="StaffloginDialog" runat="server" Title="Log in" VisibleOnLoad="true">
    <table>
      <tr><td><asp:Label ID="Label1" runat="server" Text="Login Name" /></td>
          <td><asp:TextBox ID="txt_LoginName" runat="server" /></td></tr>
      <tr><td><asp:Label ID="Label2" runat="server" Text="Password" /></td>
          <td><asp:TextBox ID="Txt_Password" runat="server" TextMode="Password" /></td></tr>
      <tr><td>Code</td>
          <td><cc1:CaptchaControl ID="CaptchaControl1" runat="server" /></td></tr>
    </table>
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
    <asp:Label ID="lbl_InValidError" runat="server" ForeColor="Red" /><br />
    <asp:Button ID="Btn_Ok" runat="server" Text="Log in" />
  </owd:Dialog>
  <owd:Dialog ID="wnd_UpdateLicesnseMessageWindow" runat="server" Title="Licence" Visible="false">
    <asp:Label ID="lbl_LicenseStatus" runat="server" /><br />
    <asp:Button ID="Btn_LicenseYes" runat="server" Text="Yes" CausesValidation="false" />
    <asp:Label ID="lbl_DelError" runat="server" ForeColor="Red" />
  </owd:Dialog>
</form>
</body>
</html>
