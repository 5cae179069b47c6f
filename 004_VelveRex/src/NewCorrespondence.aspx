<%@ Page Language="C#" Inherits="VelveRex.NewCorrespondence" ValidateRequest="false" %>
<html>
<head><title>Correspondence</title>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>, intStatusID = <%# intStatusID %>;
function $(strID) { return document.getElementById(strID); }
function CmdShowRecipients() {
  var aryFields = ['To', 'Cc', 'Bcc'];
  for (var i = 0; i < aryFields.length; i++) $('div' + aryFields[i]).innerHTML = $('hdn' + aryFields[i]).value.replace(/\[[^\]]*\]/g, '');
}
function CmdSelectContacts(strField) {
  window.open('ContactSelection.aspx?TypeID=' + $('hdnTypeID').value + '&selMode=1&updateField=div' + strField + '&hiddenField=hdn' + strField, 'ContactSelection');
}
function CmdLoadStatus() {
  var objRequest = new XMLHttpRequest(), objStatus = $('selStatus');
  objRequest.open('GET', 'wsGetCorrespondenceStatus.asmx/GetCorrespondenceStatusByTypeID?CorrespondenceType=' + $('selType').value, false);
  objRequest.send(null);
  objStatus.options.length = 1;
  var aryRows = objRequest.responseXML ? objRequest.responseXML.getElementsByTagName('Table') : [];
  for (var i = 0; i < aryRows.length; i++) {
    var strID = aryRows[i].getElementsByTagName('StatusID')[0].textContent;
    objStatus.options[objStatus.options.length] = new Option(aryRows[i].getElementsByTagName('Status')[0].textContent, strID, false, strID == intStatusID);
  }
}
function CmdAttach() { window.open('attachmentmgr.aspx?CorrespondenceID=' + $('hdnCorrespondenceID').value + '&UpdateGuid=' + $('hdnUpdateGuid').value, 'Attachments'); }
function CmdSave(intMode) {
  $('txtHTMLDocument').value = $('txtMessage').value;
  $('selType').disabled = false;
  $('hdnSave').value = intMode;
  $('editor').submit();
}
function init() { $('txtMessage').value = $('txtHTMLDocument').value; CmdShowRecipients(); CmdLoadStatus(); }
</script>
</head>
<body onload="init();">
<form id="editor" runat="server">
<input type="hidden" id="hdnCorrespondenceID" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnUpdateGuid" runat="server" />
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnTypeID" runat="server" />
<input type="hidden" id="hdnFunctionExpiried" runat="server" />
<input type="hidden" id="hdnFunctionID" runat="server" />
<input type="hidden" id="hdnAddressOrgID" runat="server" />
<input type="hidden" id="hdnRepOrgID" runat="server" />
<input type="hidden" id="hdnSalutation" value="False" runat="server" />
<input type="hidden" id="hdnPostnominals" value="False" runat="server" />
<input type="hidden" id="hdnTitle" value="False" runat="server" />
<input type="hidden" id="hdnSentDate" runat="server" />
<input type="hidden" id="hdnReplied" value="False" runat="server" />
<input type="hidden" id="hdnPresent" value="False" runat="server" />
<input type="hidden" id="hdnAttending" value="0" runat="server" />
<input type="hidden" id="hdnAttendingWith" runat="server" />
<input type="hidden" id="txtHTMLDocument" runat="server" />
<input type="hidden" id="txtTemplateID" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<p><asp:Label ID="lblReadonly" runat="server" Visible="<%# intReadonly == 1 %>" Text="Read only" /></p>
<table>
<tr><td>Type</td><td><select id="selType" runat="server" onchange="CmdLoadStatus();"></select>
Status <select id="selStatus" runat="server"></select></td></tr>
<tr><td>Performed on</td><td><input type="text" id="txtPerformedOn" runat="server" />
Duration <select id="selHH" runat="server"></select>:<select id="selMM" runat="server"></select>:<select id="selSS" runat="server"></select></td></tr>
<tr><td><button id="btnTo" runat="server" type="button" onclick="CmdSelectContacts('To');">To</button></td><td><div id="divTo" runat="server"></div><input type="hidden" id="hdnTo" runat="server" /></td></tr>
<tr><td><button id="btnCc" runat="server" type="button" onclick="CmdSelectContacts('Cc');">Cc</button></td><td><div id="divCc" runat="server"></div><input type="hidden" id="hdnCc" runat="server" /></td></tr>
<tr><td><button id="btnBcc" runat="server" type="button" onclick="CmdSelectContacts('Bcc');">Bcc</button></td><td><div id="divBcc" runat="server"></div><input type="hidden" id="hdnBcc" runat="server" /></td></tr>
<tr><td>Subject</td><td><input type="text" id="txtSubject" runat="server" size="60" /></td></tr>
<tr><td><a href="javascript:CmdAttach();"><img id="imgAttachment" runat="server" alt="Attach" /></a><img id="imgAttachmentSpacer" runat="server" alt="" /></td>
<td><iframe id="AttachmentsFrame" runat="server" width="100%" height="40" frameborder="0"></iframe></td></tr>
<tr><td><span id="tdSpacer1" runat="server"></span></td><td><textarea id="txtMessage" rows="15" cols="80"></textarea>
<div id="IxvadorEditFrame" runat="server"><select id="IxvadorEditStyle" runat="server"></select></div></td></tr>
</table>
<p style="<%# intReadonly == 1 ? "display: none" : "" %>"><input type="button" value="Save" onclick="CmdSave(1);" /> <input type="button" value="Save and Close" onclick="CmdSave(2);" /></p>
</form>
</body>
</html>
