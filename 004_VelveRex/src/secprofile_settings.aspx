<%@ Page Language="C#" Inherits="VelveRex.secprofile_settings" %>
<html>
<head><title>Security Profile Settings</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" name="spid" value="<%= strSecProfileID %>" />
<table>
<tr><td></td><td>Yes</td><td>No</td></tr>
<%= strClientBlock1 %>
</table>
</form>
</body>
</html>
