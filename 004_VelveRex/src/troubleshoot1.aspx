<%@ Page Language="C#" Inherits="VelveRex.troubleshoot1" %>
<html>
<head><title>Troubleshoot</title></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
