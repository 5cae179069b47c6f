<%@ Page Language="C#" Inherits="jalleVan.EndorsementInfo" %>
<html>
<head><title>Endorsement</title>
<script type="text/javascript">
function CmdSubmit(strDelete, strAdd) {
    document.getElementById('hdnDelete').value = strDelete;
    document.getElementById('hdnAdd').value = strAdd;
    document.forms[0].submit();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnEndorsementID" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnAdd" runat="server" />
<table>
<tr><td>Endorsement</td><td><select id="selEndorsements" runat="server"></select></td></tr>
<tr><td>License No</td><td><input type="text" id="txtLicenseNo" runat="server" /></td></tr>
<tr><td>Notes</td><td><textarea id="txtNotes" runat="server"></textarea></td></tr>
</table>
<input type="button" id="btnOK" runat="server" value="OK" onclick="CmdSubmit('', '');" />
<input type="button" id="btnDelete" runat="server" value="Delete" onclick="CmdSubmit('1', '');" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
<h4>Endorsement list</h4>
<table>
<tr><td>New Endorsement</td><td><input type="text" id="txtEndorsementName" runat="server" /></td></tr>
<tr><td>Description</td><td><textarea id="txtDescription" runat="server"></textarea></td></tr>
<tr><td></td><td><input type="button" id="btnAdd" runat="server" value="Add" onclick="CmdSubmit('', '1');" /></td></tr>
<tr><td>Remove</td><td><select id="selRemoveEndorse" runat="server"></select>
<input type="button" id="btnRemove" runat="server" value="Remove" onclick="CmdSubmit('2', '');" /></td></tr>
</table>
<input type="text" id="Text1" runat="server" hidden />
</form>
</body>
</html>
