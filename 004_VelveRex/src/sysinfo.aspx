<%@ Page Language="C#" Inherits="VelveRex.sysinfo" %>
<html>
<head><title>System Information</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnReload" runat="server" />
<h3>Licence</h3>
<table>
<tr><td>Licence key</td><td><asp:Label ID="lblLicenseKey" runat="server" /></td></tr>
<tr><td>Mode</td><td><asp:Label ID="lblLicenseMode" runat="server" /></td></tr>
<tr><td>Type</td><td><asp:Label ID="lblLicenseType" runat="server" /></td></tr>
<tr><td>Users</td><td><asp:Label ID="lblLicenseUsers" runat="server" /></td></tr>
</table>
<h3>Services</h3>
<table>
<tr><td>Mail-out service last ran</td><td><asp:Label ID="lblBelroLorMailOut" runat="server" /></td></tr>
<tr><td>E-mail waiting to be sent</td><td id="tdWaitingEmail"><%# intWaitingEmail %></td></tr>
</table>
<input type="button" value="Reload settings" onclick="document.getElementById('hdnReload').value = '1'; document.forms[0].submit();" />
</form>
</body>
</html>
