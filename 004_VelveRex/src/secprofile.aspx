<%@ Page Language="C#" Inherits="VelveRex.secprofile" %>
<html>
<head><title>Security Profile</title>
<script type="text/javascript">
<%= strJS1 %>
function cmdChangeProfile(objList) {
    var intIndex = objList.selectedIndex;
    document.getElementById('txtProfileName').value = intIndex > 0 ? objList.options[intIndex].text : '';
    document.getElementById('txtProfileDesc').value = intIndex > 0 ? spDesc[intIndex] : '';
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<table>
<tr><td>Profile</td><td><asp:DropDownList ID="lstSecProfiles" runat="server" onchange="cmdChangeProfile(this);" /></td></tr>
<tr><td>Name</td><td><asp:TextBox ID="txtProfileName" runat="server" /></td></tr>
<tr><td>Description</td><td><asp:TextBox ID="txtProfileDesc" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<asp:Button ID="btnUpdate" runat="server" Text="Update" OnClick="Update_Click" />
<input type="button" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
