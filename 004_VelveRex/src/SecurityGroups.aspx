<%@ Page Language="C#" Inherits="VelveRex.SecurityGroups" %>
<html>
<head><title>Security Groups</title>
<script type="text/javascript">
var strUpdateField = '<%# strUpdateField %>';
function cmdSet(strID, strName) {
    if (window.opener) {
        var objField = window.opener.document.getElementById(strUpdateField);
        if (objField) objField.value = strID;
        if (window.opener.cmdSetSecurityGroup) window.opener.cmdSetSecurityGroup(strID, strName);
    }
    window.close();
}
function cmdOK() { var objList = document.getElementById('selSecurityGroup'); if (objList.selectedIndex >= 0) cmdSet(objList.value, objList.options[objList.selectedIndex].text); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="text" id="txtName" runat="server" />
<select id="selSecurityGroup" runat="server" size="10" ondblclick="cmdOK();"></select>
<p><input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
<input type="button" id="btnClear" runat="server" value="Clear" onclick="cmdSet('0', '');" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" /></p>
</form>
</body>
</html>
