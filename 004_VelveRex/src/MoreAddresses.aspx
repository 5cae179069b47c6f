<%@ Page Language="C#" Inherits="VelveRex.MoreAddresses" %>
<html>
<head><title>Addresses</title>
<script type="text/javascript">
function CmdSubmit() { document.forms[0].submit(); }
function CmdSort(intSortBy) { document.getElementById('hdnSortBy').value = intSortBy; CmdSubmit(); }
function CmdPage(intDir) { document.getElementById('hdnDir').value = intDir; CmdSubmit(); }
function CmdRecordClick(objRow) {
    var objRows = objRow.parentNode.rows;
    for (var i = 0; i < objRows.length; i++) objRows[i].style.backgroundColor = '';
    objRow.style.backgroundColor = '#C0C0C0';
}
function CmdEditAddress(intAddressNumber, intAddressTypeID) {
    window.open('NewAddress.aspx?ParentTypeID=' + document.getElementById('hdnParentTypeID').value + '&ParentID=' + document.getElementById('hdnParentID').value
        + '&AddressNumber=' + intAddressNumber + '&AddressTypeID=' + intAddressTypeID);
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<input type="hidden" id="hdnParentID" runat="server" />
<input type="hidden" id="hdnParentTypeID" runat="server" />
<table id="Table1" runat="server"><tr><td>
<asp:DataGrid ID="dgAddresses" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Addresses">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblAddressName" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblAddress" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblPhone" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:HyperLink ID="hypEmail" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No additional addresses found." />
</td></tr></table>
<table id="tblPager" runat="server"><tr>
<td><input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" /></td>
<td>Page <input type="text" id="txtPageNum" runat="server" size="3" onchange="CmdSubmit();" /> (<asp:Label ID="lblPageNum" runat="server" />)
of <asp:Label ID="lblNumPages" runat="server" />, <asp:Label ID="lblNumRecords" runat="server" /> records</td>
<td><input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" /></td>
</tr></table>
</form>
</body>
</html>
