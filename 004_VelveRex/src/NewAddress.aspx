<%@ Page Language="C#" Inherits="VelveRex.NewAddress" EnableEventValidation="false" %>
<html>
<head><title><%# strPageTitle %></title>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>;
function CmdSave(intSave) {
    if (intReadonly == 1) { if (intSave == 2) window.close(); return; }
    document.getElementById('hdnSave').value = intSave;
    document.forms[0].submit();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnParentID" runat="server" />
<input type="hidden" id="hdnParentTypeID" runat="server" />
<input type="hidden" id="hdnAddressNumber" runat="server" />
<input type="hidden" id="hdnTabID" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<h2><%# strPageTitle %></h2>
<table>
<tr><td>Address name</td><td><input type="text" id="txtAddressName" runat="server" /></td><td>Type</td><td><asp:DropDownList ID="selAddressType" runat="server" /></td></tr>
<tr><td>Mailing address <input type="checkbox" id="chkMailingAddress" runat="server" /></td><td>Private <input type="checkbox" id="chkPrivate" runat="server" /></td></tr>
<tr><td>Street</td><td><input type="text" id="txtStreet1" runat="server" /></td><td>Phone</td><td><input type="text" id="txtPhone1" runat="server" /></td></tr>
<tr><td></td><td><input type="text" id="txtStreet2" runat="server" /></td><td></td><td><input type="text" id="txtPhone2" runat="server" /></td></tr>
<tr><td></td><td><input type="text" id="txtStreet3" runat="server" /></td><td></td><td><input type="text" id="txtPhone3" runat="server" /></td></tr>
<tr><td>City</td><td><input type="text" id="txtCity" runat="server" /></td><td>Fax</td><td><input type="text" id="txtFax1" runat="server" /></td></tr>
<tr><td>State</td><td><select id="selStates" runat="server"></select></td><td></td><td><input type="text" id="txtFax2" runat="server" /></td></tr>
<tr><td>Postcode</td><td><input type="text" id="txtPCode" runat="server" /></td><td>E-mail</td><td><input type="text" id="txtEmail1" runat="server" /></td></tr>
<tr><td>Country</td><td><select id="selCountries" runat="server"></select></td><td></td><td><input type="text" id="txtEmail2" runat="server" /></td></tr>
<tr><td>Web site</td><td><input type="text" id="txtWebSiteURL" runat="server" /></td><td>FTP site</td><td><input type="text" id="txtFTPSiteURL" runat="server" /></td></tr>
<tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td><td>Instructions</td><td><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<input type="button" value="Save" onclick="CmdSave(1);" />
<input type="button" value="Save and close" onclick="CmdSave(2);" />
</form>
</body>
</html>
