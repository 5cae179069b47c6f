<%@ Page Language="C#" Inherits="VelveRex.Confirm" %>
<html>
<head><title>Confirm</title></head>
<body>
<form id="Form1" runat="server">
<p><%# strMessage %></p>
<input type="button" value="OK" onclick="window.close();" />
</form>
</body>
</html>
