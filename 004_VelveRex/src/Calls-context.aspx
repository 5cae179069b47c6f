<%@ Page Language="C#" Inherits="VelveRex.calls_context" %>
<html>
<head><title>Calls</title></head>
<body>
<form id="Form1" runat="server">
</form>
</body>
</html>
