<%@ Page Language="C#" Inherits="VelveRex.Venue" %>
<html>
<head><title>Venue</title>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>;
function CmdSave(intMode) { document.getElementById('hdnSave').value = intMode; document.forms[0].submit(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnVenueID" runat="server" />
<input type="hidden" id="hdnAddressID" runat="server" />
<input type="hidden" id="hdnTabID" runat="server" />
<input type="hidden" id="hdnGroupOwnerID" value="0" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<h2>Venue</h2>
<table>
<tr><td>Name</td><td><input type="text" id="txtVenueName1" runat="server" /></td></tr>
<tr><td>Second name</td><td><input type="text" id="txtVenueName2" runat="server" /></td></tr>
<tr><td>Location</td><td><input type="text" id="txtLocation1" runat="server" /> <input type="text" id="txtLocation2" runat="server" />
<input type="text" id="txtLocation3" runat="server" /> <input type="text" id="txtLocation4" runat="server" /></td></tr>
<tr><td>Street</td><td><input type="text" id="txtStreet1" runat="server" /> <input type="text" id="txtStreet2" runat="server" /> <input type="text" id="txtStreet3" runat="server" /></td></tr>
<tr><td>City</td><td><input type="text" id="txtCity" runat="server" /></td></tr>
<tr><td>State</td><td><select id="selStates" runat="server"></select></td></tr>
<tr><td>Postcode</td><td><input type="text" id="txtPCode" runat="server" /></td></tr>
<tr><td>Country</td><td><select id="selCountries" runat="server"></select></td></tr>
<tr><td>Phone</td><td><input type="text" id="txtPhone1" runat="server" /> <input type="text" id="txtPhone2" runat="server" /> <input type="text" id="txtPhone3" runat="server" /></td></tr>
<tr><td>Fax</td><td><input type="text" id="txtFax1" runat="server" /> <input type="text" id="txtFax2" runat="server" /></td></tr>
<tr><td>E-mail</td><td><input type="text" id="txtEmail1" runat="server" /> <input type="text" id="txtEmail2" runat="server" /></td></tr>
<tr><td>Web site</td><td><input type="text" id="txtWebURL" runat="server" /></td></tr>
<tr><td>FTP site</td><td><input type="text" id="txtFTP" runat="server" /></td></tr>
<tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td></tr>
<tr><td>Instructions</td><td><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Owner</td><td><%# strGroupOwner %></td></tr>
</table>
<p style="<%# intReadonly == 1 ? "display: none" : "" %>"><input type="button" value="Save" onclick="CmdSave(1);" /> <input type="button" value="Save and Close" onclick="CmdSave(2);" /></p>
</form>
</body>
</html>
