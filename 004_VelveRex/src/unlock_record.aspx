<%@ Page Language="C#" Inherits="VelveRex.unlock_record" %>
<html>
<head><title>Unlock record</title></head>
<body><form id="Form1" runat="server"></form></body>
</html>
