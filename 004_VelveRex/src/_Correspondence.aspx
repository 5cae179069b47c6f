<%@ Page Language="C#" Inherits="VelveRex.Correspondence" EnableEventValidation="false" %>
<%-- Mono validates a checked grid box after Page_Load has bound the grid again (delete), when its id is gone: no event validation here. --%>
<html>
<head><title>Correspondence</title>
<script type="text/javascript">
function $(strID) { return document.getElementById(strID); }
function CmdSubmit() { document.forms[0].submit(); }
function CmdSort(intSortBy) { $('hdnSortBy').value = intSortBy; CmdSubmit(); }
function CmdPage(intDir) { $('hdnDir').value = intDir; CmdSubmit(); }
function CmdDelete() { $('hdnDelete').value = '1'; CmdSubmit(); }
function CmdRecordClick(objRow) { }
function CmdNew() {
  window.open('NewCorrespondence.aspx?TypeID=' + $('hdnTypeID').value + '&ContactID=' + $('hdnContactID').value +
    '&OrganizationID=' + $('hdnOrganizationID').value + '&FunctionID=' + $('hdnFunctionID').value, 'Correspondence');
}
function CmdEditCorrespondence(strCorrespondenceID, strContactID) {
  window.open('NewCorrespondence.aspx?TypeID=' + $('hdnTypeID').value + '&CorrespondenceID=' + strCorrespondenceID + '&ContactID=' + strContactID, 'Correspondence');
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnGroupOwnerID" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<input type="hidden" id="hdnFunctionID" runat="server" />
<input type="hidden" id="hdnTypeID" runat="server" />
<input type="hidden" id="hdnVSRSEnabled" runat="server" />
<input type="hidden" id="hdnBelroLorURL" runat="server" />
<table id="Table1" runat="server"><tr><td><a href="javascript:CmdNew();">New correspondence</a></td></tr></table>
<asp:DataGrid ID="dgCorrespondences" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Correspondence">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblSubject" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblFullName" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="OrganizationName" />
<asp:BoundColumn DataField="CorrespondenceType" />
<asp:BoundColumn DataField="Status" />
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn Visible="false"><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /><input type="hidden" id="hdnCorrespondenceID" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No correspondence found." />
<table id="tblPager" runat="server"><tr><td>
<input type="button" id="btnPrev" runat="server" value="Previous" onclick="CmdPage(-1);" />
Page <input type="text" id="txtPageNum" runat="server" size="3" /> (<asp:Label ID="lblPageNum" runat="server" />) of <asp:Label ID="lblNumPages" runat="server" />
<input type="button" id="btnNext" runat="server" value="Next" onclick="CmdPage(1);" />
Correspondence: <asp:Label ID="lblNumRecords" runat="server" />
</td></tr></table>
</form>
</body>
</html>
