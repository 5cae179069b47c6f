<%@ Page Language="C#" Inherits="VelveRex.License" %>
<html>
<head><title>License</title></head>
<body>
<form id="Form1" runat="server">
<h2>License</h2>
<p><asp:Label ID="lblSysMessage" runat="server" /></p>
<p>Please contact your system administrator: <asp:HyperLink ID="hlkAdminEmail" runat="server" /></p>
</form>
</body>
</html>
