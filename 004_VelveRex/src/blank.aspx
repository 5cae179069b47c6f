<%@ Page Language="C#" Inherits="VelveRex.blank" %>
<html>
<head><title></title></head>
<body><form id="Form1" runat="server"></form></body>
</html>
