<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head><title>About</title></head>
<body>
  <h3>About</h3>
  <p>Time attendance web site: devices send their punches here; the site keeps the devices, their users
     and their logs.</p>
  <p>To update the licence key, contact your supplier.</p>
  <p><a href="Default.aspx" target="_top">Log in</a></p>
</body>
</html>
