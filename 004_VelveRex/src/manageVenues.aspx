<%@ Page Language="C#" Inherits="VelveRex.ManageVenues" %>
<html>
<head><title>Manage Venues</title>
<script type="text/javascript">
function CmdDelete(intMode) { var objFrame = window.frames['ifmVenues']; if (objFrame.strVenueID == '') return;
  document.getElementById('hdnVenueID').value = objFrame.strVenueID; document.getElementById('hdnDelete').value = intMode; document.forms[0].submit(); }
function CmdEdit() { var objFrame = window.frames['ifmVenues']; if (objFrame.strVenueID != '') window.open('Venue.aspx?VenueID=' + objFrame.strVenueID, 'Venue'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnVenueID" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<iframe name="ifmVenues" src="VenueList.aspx" width="100%" height="400" frameborder="0"></iframe>
<p><input type="button" id="btnAdd" runat="server" value="Add" onclick="window.open('Venue.aspx', 'Venue');" />
<input type="button" id="btnEdit" runat="server" value="Edit" onclick="CmdEdit();" />
<input type="button" id="btnDelete" runat="server" value="Archive" onclick="CmdDelete(1);" />
<input type="button" value="Restore" onclick="CmdDelete(-1);" />
<input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="window.frames['ifmVenues'].location.reload();" />
<input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" /></p>
</form>
</body>
</html>
