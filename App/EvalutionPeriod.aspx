<%@ Page Language="C#" AutoEventWireup="false" Inherits="EvalutionPeriod" %>
<!DOCTYPE html>
<html>
<head><title>Evaluation period</title></head>
<body>
<form id="form1" runat="server">
  <p>This copy runs in its evaluation period: <asp:Label ID="lbl_Days" runat="server" /> day(s) left.</p>
  <p><a href="Main.aspx">Continue</a></p>
</form>
</body>
</html>
