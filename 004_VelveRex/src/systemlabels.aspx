<%@ Page Language="C#" Inherits="VelveRex.systemlabels" %>
<html>
<head><title>System Labels</title></head>
<body>
<form id="Form1" runat="server">
<h3>System Labels</h3>
<table width="100%"><tr><td id="cellIFRAME" runat="server"><iframe src="list.aspx" width="100%" height="500"></iframe></td></tr></table>
</form>
</body>
</html>
