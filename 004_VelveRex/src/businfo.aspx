<%@ Page Language="C#" Inherits="VelveRex.BusinessInfo" %>
<html>
<head><title>Business Information</title>
<script type="text/javascript">
// Edits the job details that the contact page that opened it keeps in its hidden fields.
var aryFields = [['txtEmployeeID', 'hdnEmployeeID'], ['txtOrgLevel1', 'hdnOrgLevel1'], ['txtOrgLevel2', 'hdnOrgLevel2'],
    ['txtOrgLevel3', 'hdnOrgLevel3'], ['txtOrgLevel4', 'hdnOrgLevel4'], ['txtAssistant', 'hdnAssistantName'],
    ['txtAssistantPhone', 'hdnAssistantPhone'], ['txtManager', 'hdnManagerName'], ['txtManagerPhone', 'hdnManagerPhone']];
function init() {
    var objOpener = window.opener.document.forms[0];
    for (var i = 0; i < aryFields.length; i++) document.forms[0][aryFields[i][0]].value = objOpener[aryFields[i][1]].value;
}
function CmdOK() {
    var objOpener = window.opener.document.forms[0];
    for (var i = 0; i < aryFields.length; i++) objOpener[aryFields[i][1]].value = document.forms[0][aryFields[i][0]].value;
    window.close();
}
</script>
</head>
<body onload="init();">
<form id="Form1" runat="server">
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnOrganizationNum" runat="server" />
<input type="hidden" id="hdnJobTitle" runat="server" />
<table>
<tr><td>Employee ID</td><td><input type="text" id="txtEmployeeID" runat="server" /></td></tr>
<tr><td>Department</td><td><input type="text" id="txtOrgLevel1" runat="server" /></td></tr>
<tr><td>Division</td><td><input type="text" id="txtOrgLevel2" runat="server" /></td></tr>
<tr><td>Level 3</td><td><input type="text" id="txtOrgLevel3" runat="server" /></td></tr>
<tr><td>Level 4</td><td><input type="text" id="txtOrgLevel4" runat="server" /></td></tr>
<tr><td>Assistant</td><td><input type="text" id="txtAssistant" runat="server" /> <input type="text" id="txtAssistantPhone" runat="server" /></td></tr>
<tr><td>Manager</td><td><input type="text" id="txtManager" runat="server" /> <input type="text" id="txtManagerPhone" runat="server" /></td></tr>
</table>
<input type="button" id="btnOK" runat="server" value="OK" onclick="CmdOK();" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
