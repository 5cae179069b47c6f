<%@ Page Language="C#" %>
<html>
<head><title>Log on</title><meta http-equiv="refresh" content="0;url=Logon1.aspx" /></head>
<body><a href="Logon1.aspx">Log on</a></body>
</html>
