<%@ Page Language="C#" Inherits="VelveRex.FunctionSelection" %>
<html>
<head><title>Select a Function</title>
<script type="text/javascript">
var intSelectMode = <%# intSelectMode %>, strUpdateField = '<%# strUpdateField %>', strHiddenField = '<%# strHiddenField %>';
function CmdSet(strText, strValue) {
  var objCaller = window.opener ? window.opener.document : null;
  if (objCaller && objCaller.getElementById(strUpdateField)) objCaller.getElementById(strUpdateField).value = strText;
  if (objCaller && strHiddenField != '' && objCaller.getElementById(strHiddenField)) objCaller.getElementById(strHiddenField).value = strValue;
  window.close();
}
function CmdOK() { var objList = document.getElementById('selFunctions'); if (objList.selectedIndex >= 0) CmdSet(objList.options[objList.selectedIndex].text, objList.value); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<p>Name <input type="text" id="txtName" runat="server" /></p>
<p><select id="selFunctions" runat="server" size="10"></select></p>
<p><input type="button" id="btnOK" runat="server" value="OK" onclick="CmdOK();" />
<input type="button" id="btnClear" runat="server" value="Clear" onclick="CmdSet('', '');" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" /></p>
</form>
</body>
</html>
