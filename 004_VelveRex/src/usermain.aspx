<%@ Page Language="C#" Inherits="VelveRex.usermain" %>
<html>
<head><title>Users</title>
<script type="text/javascript">
var strUserID = '';
function cmdSelectUser(strID, strName) { strUserID = strID; document.getElementById('spnSelected').innerHTML = strName; }
function cmdAdd() { window.open('manage_user_details.aspx'); }
function cmdEdit() { if (strUserID != '') window.open('manage_user_details.aspx?userid=' + strUserID); }
function cmdSecurity() { if (strUserID != '') window.open('apply_security_profile.aspx?UserID=' + strUserID); }
function cmdRemove() { if (strUserID != '' && confirm('Remove this user?')) document.getElementById('ifrUsers').src = 'user_list.aspx?del=1&userid=' + strUserID; }
function cmdRefresh() { document.getElementById('ifrUsers').src = 'user_list.aspx'; }
</script>
</head>
<body>
<form id="Form1" runat="server">
<h3>Users</h3>
<iframe id="ifrUsers" src="user_list.aspx" width="400" height="300"></iframe>
<p>Selected: <span id="spnSelected"></span></p>
<input type="button" id="btnAdd" runat="server" value="Add" onclick="cmdAdd();" />
<input type="button" id="btnEdit" runat="server" value="Edit" onclick="cmdEdit();" />
<input type="button" id="btnSecurity" runat="server" value="Security" onclick="cmdSecurity();" />
<input type="button" id="btnRemove" runat="server" value="Remove" onclick="cmdRemove();" />
<input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="cmdRefresh();" />
</form>
</body>
</html>
