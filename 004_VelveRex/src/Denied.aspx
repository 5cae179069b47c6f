<%@ Page Language="C#" Inherits="VelveRex.denied" %>
<html>
<head><title><%# strTitle %></title></head>
<body>
<form id="Form1" runat="server">
<h2><%# strTitle %></h2>
<p><%# strMessage %></p>
<p><a href="Logon1.aspx">Log on</a> | System administrator: <asp:HyperLink ID="hlkAdminEmail" runat="server" /></p>
</form>
</body>
</html>
