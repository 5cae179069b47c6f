<%@ Page Language="C#" Inherits="VelveRex.apply_security_profile" %>
<html>
<head><title>Security Profiles</title>
<script type="text/javascript">
function cmdMove(strFrom, strTo) {
    var objFrom = document.getElementById(strFrom), objTo = document.getElementById(strTo);
    if (objFrom.selectedIndex >= 0) objTo.appendChild(objFrom.options[objFrom.selectedIndex]);
}
function cmdOK() {
    var objCurrent = document.getElementById('lstCurrent'), aryIDs = [];
    for (var i = 0; i < objCurrent.options.length; i++) aryIDs.push(objCurrent.options[i].value);
    document.getElementById('memlist').value = aryIDs.join(',');
    document.forms[0].submit();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnUserID" runat="server" />
<input type="hidden" id="memlist" runat="server" />
<table><tr>
<td>Available<br /><select id="lstAvailable" runat="server" size="8"></select></td>
<td><input type="button" value="&gt;" onclick="cmdMove('lstAvailable', 'lstCurrent');" /><br />
<input type="button" value="&lt;" onclick="cmdMove('lstCurrent', 'lstAvailable');" /></td>
<td>Member of<br /><select id="lstCurrent" runat="server" size="8"></select></td>
</tr></table>
<input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
<input type="button" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
