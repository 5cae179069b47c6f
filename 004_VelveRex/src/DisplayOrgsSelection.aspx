<%@ Page Language="C#" Inherits="VelveRex.OrganizationSelection" %>
<html>
<head><title>Select an organization</title>
<script type="text/javascript">
var intSelectMode = <%# intSelectMode %>;
var strUpdateField = '<%# strUpdateField %>';
var strHiddenField = '<%# strHiddenField %>';
function CmdSetFields(strText, strValue) {
    window.opener.document.getElementById(strUpdateField).value = strText;
    if (strHiddenField != '') window.opener.document.getElementById(strHiddenField).value = strValue;
    window.close();
}
function CmdOK() {
    var selOrganizations = document.getElementById('selOrganizations');
    if (selOrganizations.selectedIndex < 0) return;
    CmdSetFields(selOrganizations.options[selOrganizations.selectedIndex].text, selOrganizations.value);
}
function CmdFind() {
    var strName = document.getElementById('txtName').value.toLowerCase();
    var selOrganizations = document.getElementById('selOrganizations');
    for (var i = 0; i < selOrganizations.options.length; i++)
        if (selOrganizations.options[i].text.toLowerCase().indexOf(strName) == 0) { selOrganizations.selectedIndex = i; return; }
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
Find <input type="text" id="txtName" runat="server" onkeyup="CmdFind();" /><br />
<select id="selOrganizations" runat="server" size="15" ondblclick="CmdOK();"></select><br />
<input type="button" id="btnOK" runat="server" value="OK" onclick="CmdOK();" />
<input type="button" id="btnClear" runat="server" value="Clear" onclick="CmdSetFields('', '');" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
