<%@ Page Language="C#" Inherits="VelveRex.Warning" %>
<html>
<head><title>Warning</title></head>
<body>
<form id="Form1" runat="server">
<h2>Warning</h2>
<p>This page cannot be shown here. <a href="main.aspx">Return to VelveRex</a></p>
</form>
</body>
</html>
