<%@ Page Language="C#" Inherits="VelveRex.ContactList" EnableEventValidation="false" %>
<%-- Mono raises the changed event of a grid checkbox after Page_Load has rebound the grid; its event validation then fails on the row that is gone. --%>
<html>
<head><title>Contacts</title>
<script type="text/javascript">
function Form() { return document.forms[0]; }
function CmdSort(intSortBy) { Form().hdnSortBy.value = intSortBy; Form().submit(); }
function CmdPage(intDir) { Form().hdnDir.value = intDir; Form().submit(); }
function CmdDelete() { Form().hdnDelete.value = '1'; Form().submit(); }
function CmdRecordClick(objRow, strContactID, strOrganizationID) { Form().hdnContactIDs.value = strContactID; }
function CmdEditContact(strContactID) { window.open('Contact.aspx?ContactID=' + strContactID); }
function goContext(objRow, strContactID) { window.open('contactsummary.aspx?ContactID=' + strContactID + '&OrganizationID=' + Form().hdnOrganizationID.value); }
function CmdUnlockRecord(strContactID, intUserID) { window.open('unlock_record.aspx?ParentTypeID=2&ParentID=' + strContactID); }
function CmdRecordSearchTime(strContactID) {
    var objRequest = new XMLHttpRequest();
    objRequest.open('GET', 'wsCheckContact.asmx/RecordSearchDateTime?ParentID=' + strContactID + '&Keywords=' + encodeURIComponent(Form().hdnKeywords.value));
    objRequest.send();
}
// FunctionSelection.aspx fills hdnFunction and hdnFunctionID; the next postback invites the ticked contacts.
function CmdInvite() { window.open('FunctionSelection.aspx?updateField=hdnFunction&hiddenField=hdnFunctionID'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnFunction" runat="server" />
<input type="hidden" id="hdnFunctionID" runat="server" />
<input type="hidden" id="hdnSortBy" runat="server" />
<input type="hidden" id="hdnMaxPages" runat="server" />
<input type="hidden" id="hdnDir" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<input type="hidden" id="hdnContactIDs" runat="server" />
<input type="hidden" id="hdnAFilter" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnKeywords" runat="server" />
<input type="hidden" id="hdnUsing" runat="server" />
<input type="hidden" id="hdnSearchWithin" runat="server" />
<input type="hidden" id="hdnDateField" runat="server" />
<input type="hidden" id="hdnSDate" runat="server" />
<input type="hidden" id="hdnEDate" runat="server" />
<input type="hidden" id="hdnCategory1" runat="server" />
<input type="hidden" id="hdnCategory2" runat="server" />
<table id="Table1" runat="server"><tr><td>
<input type="checkbox" id="chkShowArchive" runat="server" onclick="document.forms[0].submit();" /><span id="lblShowArchive" runat="server">Show archived</span>
<input type="button" id="Button1" runat="server" value="Invite" onclick="CmdInvite();" />
<input type="button" id="Button2" runat="server" value="Send invitations" onclick="document.forms[0].submit();" />
<input type="text" id="Text1" runat="server" visible="false" />
</td></tr></table>
<asp:DataGrid ID="dgContacts" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_Contacts">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkInvite" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblFullName" runat="server" /><input type="hidden" id="hdnContactID" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblOrganization" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="lblPhone" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:HyperLink ID="hypEmail" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Image ID="imgLock" runat="server" Visible="false" /><asp:Image ID="imgSearch" runat="server" Visible="false" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No contacts found." />
<table id="tblPager" runat="server"><tr><td>
<input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
<input type="text" id="txtPageNum" runat="server" size="3" />
<input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
(<asp:Label ID="lblNumRecords" runat="server" /> records)
</td></tr></table>
</form>
</body>
</html>
