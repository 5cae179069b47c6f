<%@ Page Language="C#" Inherits="VelveRex.Logon1" %>
<html>
<head><title>Log on - <%# objAssemblyInfo.Product %></title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnPassword" runat="server" />
<h2><%# objAssemblyInfo.Product %></h2>
<table>
<tr><td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" />
<asp:RequiredFieldValidator ID="valRequired1" runat="server" ControlToValidate="txtUsername" ErrorMessage="Please enter your username." /></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="valRequired2" runat="server" ControlToValidate="txtPassword" ErrorMessage="Please enter your password." /></td></tr>
<tr><td></td><td><asp:Button ID="btnLogon" runat="server" Text="Log on" /></td></tr>
</table>
<p><asp:Label ID="lblLabel1" runat="server" ForeColor="Red" /></p>
<p>Version <%# objAssemblyInfo.Version %> <%# objAssemblyInfo.Copyright %></p>
</form>
</body>
</html>
