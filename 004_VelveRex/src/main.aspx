<%@ Page Language="C#" Inherits="VelveRex.main" %>
<html>
<head><title><%# strApplicationName %></title>
<script type="text/javascript">
var strBasePath = '<%# strBasePath %>';
function CmdLogout() { document.getElementById('hdnLogout').value = '2'; document.forms[0].submit(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnLogout" runat="server" />
<table width="100%"><tr>
<td><b><%# strApplicationName %></b> <asp:Literal ID="Literal1" runat="server" /></td>
<td>User: <%# DataBinder.Eval(oUserDetails, "Username") %> (<%# oSecurityCheck.UserID %>, helpdesk <asp:Literal ID="ltrSRSUser" runat="server" />) <asp:Literal ID="Literal2" runat="server" /></td>
<td><a href="<%# strBelroLorURL %>" style="<%# blnEnableBelroLor ? "" : "display: none" %>">Helpdesk</a>
<a href="javascript:CmdLogout();">Log out</a> <asp:Literal ID="Literal3" runat="server" /></td>
</tr></table>
<asp:PlaceHolder ID="plc1" runat="server" />
<h3><%# hshSystemLabels[strViewingTitle == "Contacts" ? "SysLabel4" : "SysLabel2"] %></h3>
<iframe src="manager_panels.aspx" width="100%" height="600" frameborder="0"></iframe>
<iframe src="SystemRefresh.aspx" width="0" height="0" frameborder="0"></iframe>
</form>
</body>
</html>
