<%@ Page Language="C#" Inherits="VelveRex.secprofilemain" %>
<html>
<head><title>Security Profiles</title>
<script type="text/javascript">
function cmdSelectProfile(strID) {
    document.getElementById('hdnSPID').value = strID;
    document.getElementById('ifrSettings').src = 'secprofile_settings.aspx?spid=' + strID;
}
function cmdAdd() { window.open('secprofile.aspx'); }
function cmdRemove() {
    if (document.getElementById('hdnSPID').value != '' && confirm('Remove this security profile?')) {
        document.getElementById('hdnDelete').value = '1';
        document.forms[0].submit();
    }
}
function cmdOK() { var objFrame = window.frames['ifrSettings']; if (objFrame.document.forms[0]) objFrame.document.forms[0].submit(); }
function cmdRefresh() { document.getElementById('ifrList').src = 'secprofile_list.aspx'; document.getElementById('ifrSettings').src = 'blank.aspx'; }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnSPID" runat="server" />
<h3>Security Profiles</h3>
<iframe id="ifrList" name="ifrList" src="secprofile_list.aspx" width="250" height="300"></iframe>
<iframe id="ifrSettings" name="ifrSettings" src="blank.aspx" width="400" height="300"></iframe>
<p><input type="button" id="btnAdd" runat="server" value="Add / Rename" onclick="cmdAdd();" />
<input type="button" id="btnRemove" runat="server" value="Remove" onclick="cmdRemove();" />
<input type="button" id="btnOK" runat="server" value="Save Settings" onclick="cmdOK();" /></p>
</form>
</body>
</html>
