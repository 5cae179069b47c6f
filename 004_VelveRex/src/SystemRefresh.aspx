<%@ Page Language="C#" Inherits="VelveRex.SystemRefresh" %>
<html>
<head><title></title><meta http-equiv="refresh" content="<%# intRefresh %>" /></head>
<body><form id="Form1" runat="server"></form></body>
</html>
