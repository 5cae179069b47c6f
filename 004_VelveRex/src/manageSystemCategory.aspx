<%@ Page Language="C#" Inherits="VelveRex.ManageSystemCategory" %>
<html>
<head><title>System Categories</title></head>
<body>
<form id="Form1" runat="server">
</form>
</body>
</html>
