<%@ Page Language="C#" Inherits="VelveRex.NewOrganization" %>
<html>
<head><title><%# strPageTitle %></title>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>;
function CmdSave(intSave) {
    var f = document.forms[0];
    f.hdnOrganization.value = f.txtOrganizationName.value;
    f.hdnSave.value = intSave;
    f.submit();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnOrganizationNumber" runat="server" />
<input type="hidden" id="hdnAddressID" runat="server" />
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<input type="hidden" id="hdnOrganization" runat="server" />
<input type="hidden" id="hdnTabID" runat="server" />
<input type="hidden" id="hdnEmployeeID" runat="server" />
<input type="hidden" id="hdnOrgLevel1" runat="server" />
<input type="hidden" id="hdnOrgLevel2" runat="server" />
<input type="hidden" id="hdnOrgLevel3" runat="server" />
<input type="hidden" id="hdnOrgLevel4" runat="server" />
<input type="hidden" id="hdnAssistantName" runat="server" />
<input type="hidden" id="hdnAssistantPhone" runat="server" />
<input type="hidden" id="hdnManagerName" runat="server" />
<input type="hidden" id="hdnManagerPhone" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<h2 id="pageTitle"><%# strPageTitle %></h2>
<table>
<tr><td>Organization</td><td><input type="text" id="txtOrganizationName" value="<%# hdnOrganization.Value %>"
 onchange="document.forms[0].hdnOrganizationID.value = '';" />
<a href="javascript:window.open('DisplayOrgsSelection.aspx?updateField=txtOrganizationName&hiddenField=hdnOrganizationID');">...</a></td></tr>
<tr><td>Job title</td><td><input type="text" id="txtJobTitle" runat="server" />
<a href="javascript:window.open('businfo.aspx?ContactID=' + document.forms[0].hdnContactID.value);">...</a></td></tr>
</table>
<table id="tblAddress" runat="server">
<tr><td colspan="2"><input type="checkbox" id="chkMailingAddress" runat="server" /> Mailing address <input type="checkbox" id="chkPrivate" runat="server" /> Private</td></tr>
<tr><td>Street</td><td><input type="text" id="txtStreet1" runat="server" /><br /><input type="text" id="txtStreet2" runat="server" /><br /><input type="text" id="txtStreet3" runat="server" /></td></tr>
<tr><td>City</td><td><input type="text" id="txtCity" runat="server" /></td></tr>
<tr><td>State</td><td><select id="selStates" runat="server"></select></td></tr>
<tr><td>Post code</td><td><input type="text" id="txtPCode" runat="server" /></td></tr>
<tr><td>Country</td><td><select id="selCountries" runat="server"></select></td></tr>
<tr><td>Phone</td><td><input type="text" id="txtPhone1" runat="server" /><br /><input type="text" id="txtPhone2" runat="server" /><br /><input type="text" id="txtPhone3" runat="server" /></td></tr>
<tr><td>Fax</td><td><input type="text" id="txtFax1" runat="server" /><br /><input type="text" id="txtFax2" runat="server" /></td></tr>
<tr><td>E-mail</td><td><input type="text" id="txtEmail1" runat="server" /><br /><input type="text" id="txtEmail2" runat="server" /></td></tr>
<tr><td>Web site</td><td><input type="text" id="txtWebSiteURL" runat="server" /></td></tr>
<tr><td>FTP site</td><td><input type="text" id="txtFTPSiteURL" runat="server" /></td></tr>
</table>
<table>
<tr><td>Notes</td><td><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td></tr>
<tr><td>Instructions</td><td><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<input type="button" value="Save" onclick="CmdSave(1);" <%# intReadonly == 1 ? "disabled" : "" %> />
<input type="button" value="Save and Close" onclick="CmdSave(2);" <%# intReadonly == 1 ? "disabled" : "" %> />
<input type="button" value="Close" onclick="window.close();" />
</form>
</body>
</html>
