<%@ Page Language="C#" Inherits="VelveRex.ModalForm" %>
<html>
<head><title><%# strPageTitle %></title></head>
<body>
<form id="Form1" runat="server">
<iframe src="<%# strFormURL %>" width="<%# strWindowWidth %>" height="<%# strWindowHeight %>" frameborder="0"></iframe>
</form>
</body>
</html>
