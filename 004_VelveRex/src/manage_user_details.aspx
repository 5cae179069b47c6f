<%@ Page Language="C#" Inherits="VelveRex.manage_user_details" %>
<html>
<head><title>User Details</title>
<script type="text/javascript">
function cmdPWDChange() { document.getElementById('pwdupdate').value = '1'; }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" name="userid" value="<%# DataBinder.Eval(oUserDetails, "UserID") %>" />
<input type="hidden" id="pwdupdate" runat="server" />
<input type="hidden" id="txtSignature" runat="server" />
<table>
<tr><td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td>User type</td><td><asp:DropDownList ID="lstUserType" runat="server" /></td></tr>
<tr><td>Title</td><td><asp:DropDownList ID="lstTitle" runat="server" /></td></tr>
<tr><td>First name</td><td><asp:TextBox ID="txtFirstName" runat="server" /></td></tr>
<tr><td>Last name</td><td><asp:TextBox ID="txtLastName" runat="server" /></td></tr>
<tr><td>Job title</td><td><asp:TextBox ID="txtJobTitle" runat="server" /></td></tr>
<tr><td>Organisation</td><td><asp:TextBox ID="txtOrganisation" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:TextBox ID="txtAddress" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="txtCity" runat="server" /></td></tr>
<tr><td>State</td><td><asp:TextBox ID="txtState" runat="server" /></td></tr>
<tr><td>Zip</td><td><asp:TextBox ID="txtZip" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:TextBox ID="txtCountry" runat="server" /></td></tr>
<tr><td>Home</td><td><asp:TextBox ID="txtHome" runat="server" /></td></tr>
<tr><td>Work</td><td><asp:TextBox ID="txtWork" runat="server" /></td></tr>
<tr><td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td></tr>
<tr><td>Pager</td><td><asp:TextBox ID="txtPage" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
<tr><td>Notes</td><td><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Signature</td><td><div id="divSignature" runat="server"></div></td></tr>
<tr><td>Default queue</td><td><asp:DropDownList ID="lstDefaultQueue" runat="server" /></td></tr>
</table>
<asp:CheckBox ID="cbLog" runat="server" Text="Can log on" />
<asp:CheckBox ID="cbFunctions" runat="server" Text="Manage functions" />
<asp:CheckBox ID="cbLookup" runat="server" Text="Edit lookup tables" />
<asp:CheckBox ID="cbReports" runat="server" Text="Run reports" />
<asp:CheckBox ID="cbAdminReports" runat="server" Text="Run administrator reports" />
<asp:CheckBox ID="cbAssign" runat="server" Text="Can be assigned" />
<p><input type="button" id="btnOK" runat="server" value="OK" onclick="document.forms[0].submit();" />
<input type="button" value="Cancel" onclick="window.close();" /></p>
</form>
</body>
</html>
