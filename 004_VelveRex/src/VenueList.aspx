<%@ Page Language="C#" Inherits="VelveRex.VenueList" %>
<html>
<head><title>Venues</title>
<script type="text/javascript">
var strVenueID = '', blnToDelete = false;
function CmdSubmit() { document.forms[0].submit(); }
function CmdSort(intSortBy) { document.getElementById('hdnSortBy').value = intSortBy; CmdSubmit(); }
function CmdPage(intDir) { document.getElementById('hdnDir').value = intDir; CmdSubmit(); }
function CmdRecordClick(objRow, strID, blnDelete) { strVenueID = strID; blnToDelete = blnDelete; }
function CmdDoubleClick() { if (strVenueID != '') window.open('Venue.aspx?VenueID=' + strVenueID, 'Venue'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<table id="Table1" runat="server"><tr><td>
<a href="javascript:window.open('Venue.aspx', 'Venue');">New venue</a> <a href="manageVenues.aspx">Archive or restore</a>
<input type="checkbox" id="chkShowArchive" runat="server" /> <span id="lblShowArchive" runat="server">Show archived</span>
</td></tr></table>
<asp:DataGrid ID="dgVenues" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Venues">
<Columns>
<asp:BoundColumn DataField="VenueName1" />
<asp:BoundColumn DataField="LastUpdated" />
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No venues found." />
<table id="tblPager" runat="server"><tr><td>
<input type="button" id="btnPrev" runat="server" value="Previous" onclick="CmdPage(-1);" />
Page <input type="text" id="txtPageNum" runat="server" size="3" /> (<asp:Label ID="lblPageNum" runat="server" />) of <asp:Label ID="lblNumPages" runat="server" />
<input type="button" id="btnNext" runat="server" value="Next" onclick="CmdPage(1);" />
Venues: <asp:Label ID="lblNumRecords" runat="server" />
</td></tr></table>
</form>
</body>
</html>
