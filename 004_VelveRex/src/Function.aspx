<%@ Page Language="C#" Inherits="VelveRex._Function" %>
<html>
<head><title><%# strPageTitle %></title>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>;
function CmdSave(intMode) { document.getElementById('hdnSave').value = intMode; document.forms[0].submit(); }
function CmdSelectVenue() { window.open('VenueSelection.aspx?updateField=hdnVenueName&hiddenField=hdnVenueID', 'VenueSelection'); }
function CmdSelectDate() { window.open('modalCal.aspx?dfield=txtDate&dmode=0&cdtime=' + escape(document.getElementById('txtDate').value), 'Calendar'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnFunctionID" runat="server" />
<input type="hidden" id="hdnVenueID" runat="server" />
<input type="hidden" id="hdnVenueName" runat="server" />
<input type="hidden" id="hdnTabID" runat="server" />
<input type="hidden" id="hdnGroupOwnerID" value="0" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<h2><%# strPageTitle %></h2>
<table>
<tr><td>Name</td><td><input type="text" id="txtName" runat="server" /></td></tr>
<tr><td>Date</td><td><input type="text" id="txtDate" runat="server" /> <a href="javascript:CmdSelectDate();">Calendar</a></td></tr>
<tr><td>Venue</td><td><a href="javascript:CmdSelectVenue();">Select venue</a></td></tr>
<tr><td>Category</td><td><select id="selCategory" runat="server"></select></td></tr>
<tr><td>Guests</td><td><input type="checkbox" id="chkGuests" runat="server" /></td></tr>
<tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Notes</td><td><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Owner</td><td><%# strGroupOwner %></td></tr>
</table>
<p style="<%# intReadonly == 1 ? "display: none" : "" %>"><input type="button" value="Save" onclick="CmdSave(1);" /> <input type="button" value="Save and Close" onclick="CmdSave(2);" /></p>
</form>
</body>
</html>
