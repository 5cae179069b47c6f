<%@ Page Language="C#" Inherits="VelveRex.MainFunction" EnableEventValidation="false" %>
<%-- Mono validates a checked grid box after Page_Load has bound the grid again (archive), when its id is gone: no event validation here. --%>
<html>
<head><title>Functions</title>
<script type="text/javascript">
function CmdSubmit() { document.forms[0].submit(); }
function CmdSort(intSortBy) { document.getElementById('hdnSortBy').value = intSortBy; CmdSubmit(); }
function CmdPage(intDir) { document.getElementById('hdnDir').value = intDir; CmdSubmit(); }
function CmdDelete() { document.getElementById('hdnDelete').value = '1'; CmdSubmit(); }
function CmdRecordClick(objRow) { }
function CmdEditFunction(strFunctionID) { window.open('Function.aspx?FunctionID=' + strFunctionID, 'Function'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnAFilter" runat="server" />
<input type="hidden" id="hdnKeywords" runat="server" />
<input type="hidden" id="hdnUsing" runat="server" />
<input type="hidden" id="hdnSearchWithin" runat="server" />
<input type="hidden" id="hdnDateField" runat="server" />
<input type="hidden" id="hdnSDate" runat="server" />
<input type="hidden" id="hdnEDate" runat="server" />
<input type="hidden" id="hdnCategory1" runat="server" />
<p><a href="javascript:window.open('Function.aspx', 'Function');">New function</a>
<input type="checkbox" id="chkShowArchive" runat="server" onclick="CmdSubmit();" /> <span id="lblShowArchive" runat="server">Show archived</span></p>
<asp:DataGrid ID="dgFunctions" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Functions">
<Columns>
<asp:BoundColumn DataField="FunctionName" />
<asp:BoundColumn DataField="VenueName" />
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblFunctionDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /><input type="hidden" id="hdnFunctionID" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No functions found." />
<p><input type="button" id="btnPrev" runat="server" value="Previous" onclick="CmdPage(-1);" />
Page <input type="text" id="txtPageNum" runat="server" size="3" /> (<asp:Label ID="lblPageNum" runat="server" />) of <asp:Label ID="lblNumPages" runat="server" />
<input type="button" id="btnNext" runat="server" value="Next" onclick="CmdPage(1);" />
Functions: <asp:Label ID="lblNumRecords" runat="server" /></p>
</form>
</body>
</html>
