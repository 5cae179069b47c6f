<%@ Page Language="C#" Inherits="VelveRex.ContactSelection" %>
<html>
<head><title>Select Contacts</title>
<script type="text/javascript">
// The chosen contacts go into the opener's field (names) and hidden field (ContactID[,OrganizationID] values).
var intSelectMode = <%# intSelectMode %>, intTypeID = <%# intTypeID %>;
var strUpdateField = '<%# strUpdateField %>', strHiddenField = '<%# strHiddenField %>';
function Selected(blnValues) {
    var objList = document.forms[0].selContacts, aryItems = [];
    for (var i = 0; i < objList.options.length; i++)
        if (objList.options[i].selected) aryItems.push(blnValues ? objList.options[i].value : objList.options[i].text);
    return aryItems.join(';');
}
function CmdFilter() {
    var strName = document.forms[0].txtName.value.toLowerCase(), objList = document.forms[0].selContacts;
    for (var i = 0; i < objList.options.length; i++)
        if (objList.options[i].text.toLowerCase().indexOf(strName) == 0) { objList.selectedIndex = i; break; }
}
function CmdAdd(strField) { var f = document.forms[0]; f[strField].value += (f[strField].value ? ';' : '') + Selected(false); }
function CmdOK() {
    var objOpener = window.opener.document, f = document.forms[0];
    if (f.hdnTo.value || f.hdnCc.value || f.hdnBcc.value) {
        if (objOpener.getElementById('hdnTo')) objOpener.getElementById('hdnTo').value = f.hdnTo.value;
        if (objOpener.getElementById('hdnCc')) objOpener.getElementById('hdnCc').value = f.hdnCc.value;
        if (objOpener.getElementById('hdnBcc')) objOpener.getElementById('hdnBcc').value = f.hdnBcc.value;
    }
    if (strUpdateField) objOpener.getElementById(strUpdateField).value = Selected(false);
    if (strHiddenField) objOpener.getElementById(strHiddenField).value = Selected(true);
    window.close();
}
function CmdClear() {
    if (strUpdateField) window.opener.document.getElementById(strUpdateField).value = '';
    if (strHiddenField) window.opener.document.getElementById(strHiddenField).value = '';
    window.close();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnTo" runat="server" />
<input type="hidden" id="hdnCc" runat="server" />
<input type="hidden" id="hdnBcc" runat="server" />
<input type="text" id="txtName" runat="server" onkeyup="CmdFilter();" /><br />
<select id="selContacts" runat="server" size="15" multiple="true"></select><br />
<input type="button" id="btnTo" runat="server" value="To" onclick="CmdAdd('hdnTo');" />
<input type="button" id="btnCc" runat="server" value="Cc" onclick="CmdAdd('hdnCc');" />
<input type="button" id="btnBcc" runat="server" value="Bcc" onclick="CmdAdd('hdnBcc');" />
<input type="button" id="btnOK" runat="server" value="OK" onclick="CmdOK();" />
<input type="button" id="btnClear" runat="server" value="Clear" onclick="CmdClear();" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
<asp:DataGrid ID="dgSelectContact" runat="server" Visible="false" />
</form>
</body>
</html>
