<%@ Page Language="C#" Inherits="VelveRex.Invitation" %>
<html>
<head><title>Invitation</title>
<script type="text/javascript">
var intParentTypeID = <%# intParentTypeID %>;
function $(strID) { return document.getElementById(strID); }
function init() {
  var objCaller = window.opener.document;
  $('txtSentDate').value = objCaller.getElementById('hdnSentDate').value;
  $('chkReplied').checked = objCaller.getElementById('hdnReplied').value == 'True';
  $('chkPresent').checked = objCaller.getElementById('hdnPresent').value == 'True';
  $('radAttending').checked = objCaller.getElementById('hdnAttending').value == '1';
  $('radNAttending').checked = objCaller.getElementById('hdnAttending').value == '2';
  $('txtAttendingWith').value = objCaller.getElementById('hdnAttendingWith').value;
}
function CmdOK() {
  var objCaller = window.opener.document;
  objCaller.getElementById('hdnSentDate').value = $('txtSentDate').value;
  objCaller.getElementById('hdnReplied').value = $('chkReplied').checked ? 'True' : 'False';
  objCaller.getElementById('hdnPresent').value = $('chkPresent').checked ? 'True' : 'False';
  objCaller.getElementById('hdnAttending').value = $('radAttending').checked ? '1' : ($('radNAttending').checked ? '2' : '0');
  objCaller.getElementById('hdnAttendingWith').value = $('txtAttendingWith').value;
  window.close();
}
</script>
</head>
<body onload="init();">
<form id="Form1" runat="server">
<input type="hidden" id="hdnFunctionID" runat="server" />
<input type="hidden" id="hdnAddressID" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<table>
<tr><td>Sent</td><td><input type="text" id="txtSentDate" runat="server" /></td></tr>
<tr><td>Replied</td><td><input type="checkbox" id="chkReplied" runat="server" /></td></tr>
<tr><td>Attending</td><td><input type="radio" id="radAttending" name="Attending" runat="server" /> Yes <input type="radio" id="radNAttending" name="Attending" runat="server" /> No</td></tr>
<tr><td>Present</td><td><input type="checkbox" id="chkPresent" runat="server" /></td></tr>
<tr><td>Attending with</td><td><input type="text" id="txtAttendingWith" runat="server" /></td></tr>
</table>
<p><input type="button" id="btnOK" runat="server" value="OK" onclick="CmdOK();" /> <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" /></p>
</form>
</body>
</html>
