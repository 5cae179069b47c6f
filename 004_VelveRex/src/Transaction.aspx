<%@ Page Language="C#" Inherits="VelveRex.Transaction" %>
<html>
<head><title>Contract Transactions</title>
<script type="text/javascript">
function $(strID) { return document.getElementById(strID); }
function CmdSubmit() { document.forms[0].submit(); }
function CmdSort(intSortBy) { $('hdnSortBy').value = intSortBy; CmdSubmit(); }
function CmdPage(intDir) { $('hdnDir').value = intDir; CmdSubmit(); }
function CmdSave() { $('hdnSave').value = '1'; CmdSubmit(); }
function CmdDelete() { $('hdnDelete').value = '1'; CmdSubmit(); }
function CmdRecordClick(objRow) { }
function CmdEditTransaction(intTransactionID) { location.href = 'Transaction.aspx?ContractID=' + $('hdnContractID').value + '&TransactionID=' + intTransactionID; }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnTransactionID" runat="server" />
<input type="hidden" id="hdnContractID" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<asp:DataGrid ID="dgTransactions" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Transactions">
<Columns>
<asp:BoundColumn DataField="TransactionName" />
<asp:BoundColumn DataField="AccountCode" />
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblCredit" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDebit" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No transactions found." />
<p><input type="button" id="btnPrev" runat="server" value="Previous" onclick="CmdPage(-1);" />
Page <input type="text" id="txtPageNum" runat="server" size="3" /> (<asp:Label ID="lblPageNum" runat="server" />) of <asp:Label ID="lblNumPages" runat="server" />
<input type="button" id="btnNext" runat="server" value="Next" onclick="CmdPage(1);" />
Transactions: <asp:Label ID="lblNumRecords" runat="server" /></p>
<table>
<tr><td>Name</td><td><input type="text" id="txtTransName" runat="server" /></td></tr>
<tr><td>Description</td><td><asp:TextBox ID="txtTransDescription" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Account code</td><td><select id="selAccountCode" runat="server"></select></td></tr>
<tr><td>Credit</td><td><input type="text" id="txtCredit" runat="server" /></td></tr>
<tr><td>Debit</td><td><input type="text" id="txtDebit" runat="server" /></td></tr>
<tr><td>Tax code</td><td><select id="selTaxCode" runat="server"></select></td></tr>
<tr><td>Date</td><td><input type="text" id="txtTransDate" runat="server" /></td></tr>
<tr><td>Hours</td><td><input type="text" id="txtHours" runat="server" /></td></tr>
<tr><td>Notes</td><td><asp:TextBox ID="txtTransNotes" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<p><input type="button" value="Save" onclick="CmdSave();" /> <input type="button" id="btnDelete" runat="server" value="Delete" onclick="CmdDelete();" />
<input type="button" value="New" onclick="location.href = 'Transaction.aspx?ContractID=' + $('hdnContractID').value;" /></p>
</form>
</body>
</html>
