<%@ Page Language="C#" Inherits="VelveRex.ScheduledMaintenance" %>
<html>
<head><title>Scheduled maintenance</title>
<script type="text/javascript">
function CmdSubmit() { document.forms[0].submit(); }
function CmdSort(intSortBy) { document.getElementById('hdnSortBy').value = intSortBy; CmdSubmit(); }
function CmdPage(intDir) { document.getElementById('hdnDir').value = intDir; CmdSubmit(); }
function CmdRecordClick(objRow) {
    var objRows = objRow.parentNode.rows;
    for (var i = 0; i < objRows.length; i++) objRows[i].style.backgroundColor = '';
    objRow.style.backgroundColor = '#C0C0C0';
}
function CmdViewDetails(intParentTypeID, strParentID) {
    window.open(intParentTypeID == 1 ? 'Organization.aspx?OrganizationID=' + strParentID : 'Contact.aspx?ContactID=' + strParentID);
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<input type="hidden" id="hdnSortBy" runat="server" />
<asp:DataGrid ID="dgMaintenance" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Maintenance">
<Columns>
<asp:BoundColumn DataField="Title" />
<asp:BoundColumn DataField="ScheduledMaintenance" />
<asp:TemplateColumn><ItemTemplate><asp:Image ID="imgStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Visible="false" Text="No scheduled maintenance found." />
<table id="tblPager" runat="server"><tr>
<td><input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" /></td>
<td>Page <input type="text" id="txtPageNum" runat="server" size="3" onchange="CmdSubmit();" /> (<asp:Label ID="lblPageNum" runat="server" />)
of <asp:Label ID="lblNumPages" runat="server" />, <asp:Label ID="lblNumRecords" runat="server" /> records</td>
<td><input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" /></td>
</tr></table>
</form>
</body>
</html>
