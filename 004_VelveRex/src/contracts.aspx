<%@ Page Language="C#" Inherits="VelveRex.ContractList" %>
<html>
<head><title>Contracts</title>
<script type="text/javascript">
function CmdSubmit() { document.forms[0].submit(); }
function CmdSort(intSortBy) { document.getElementById('hdnSortBy').value = intSortBy; CmdSubmit(); }
function CmdPage(intDir) { document.getElementById('hdnDir').value = intDir; CmdSubmit(); }
function CmdRecordClick(objRow) { }
function CmdEditContract(strContractID) { window.open('Transaction.aspx?ContractID=' + strContractID, 'Transactions'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<table id="Table1" runat="server"><tr><td>Contracts</td></tr></table>
<asp:DataGrid ID="dgContracts" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Contracts">
<Columns>
<asp:BoundColumn DataField="ContractNum" />
<asp:BoundColumn DataField="ContractTitle" />
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No contracts found." />
<table id="tblPager" runat="server"><tr><td>
<input type="button" id="btnPrev" runat="server" value="Previous" onclick="CmdPage(-1);" />
Page <input type="text" id="txtPageNum" runat="server" size="3" /> (<asp:Label ID="lblPageNum" runat="server" />) of <asp:Label ID="lblNumPages" runat="server" />
<input type="button" id="btnNext" runat="server" value="Next" onclick="CmdPage(1);" />
Contracts: <asp:Label ID="lblNumRecords" runat="server" />
</td></tr></table>
</form>
</body>
</html>
