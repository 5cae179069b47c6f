<%@ Page Language="C#" Inherits="VelveRex.Organization" EnableEventValidation="false" %>
<html>
<head><title><%# strPageTitle %></title>
<script type="text/javascript" src="categories.js"></script>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>;
var intMaxTopTabs = <%# intMaxTopTabs %>;
var intMaxClassificationLevel = <%# intMaxClassificationLevel %>;
var intUserID = <%# DataBinder.Eval(oUserDetails, "UserID") %>;
<asp:Literal ID="ltrLevelArray" runat="server" />
function CmdTab(intTab) {
    document.getElementById('hdnTabID').value = intTab;
    for (var i = 1; i <= intMaxTopTabs; i++) document.getElementById('sidetab' + i).style.display = (i == intTab ? '' : 'none');
}
function CmdSave(intClose) {
    if (intReadonly == 1) { if (intClose == 1) window.close(); return; }
    document.getElementById('hdnClose').value = intClose;
    document.forms[0].submit();
}
function CmdContact() {
    document.getElementById('hdnContactID').value = '';
    document.getElementById('hdnContactName').value = document.getElementById('txtPrimaryContact').value;
}
function CmdClassification() {
    var strList = '';
    for (var i = 0; i < aryClassificationLevels.length; i++) if (aryClassificationLevels[i]) strList += (strList == '' ? '' : ';') + aryClassificationLevels[i];
    document.getElementById('hdnCategoryList').value = strList;
}
function CmdSetClassification() {
    var intLevel = document.getElementById('selClassification').value;
    aryClassificationLevels[intLevel - 1] = document.getElementById('selCategory1').value + ',' + document.getElementById('selCategory2').value;
    CmdClassification();
}
function CmdOpen(strUrl) { window.open(strUrl); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnClose" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnContactName" runat="server" />
<input type="hidden" id="hdnTabID" runat="server" />
<input type="hidden" id="hdnGroupOwnerID" runat="server" />
<input type="hidden" id="hdnCategoryList" runat="server" />
<input type="hidden" id="hdnBelroLorURL" runat="server" />
<input type="hidden" id="hdnVSRSEnabled" runat="server" />
<input type="hidden" id="hdnFirstName" runat="server" />
<input type="hidden" id="hdnLastName" runat="server" />
<input type="hidden" id="hdnAccountManagerID" runat="server" />
<input type="hidden" id="hdnCreateOPA" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<h2><%# strPageTitle %></h2>
<p>Owner: <%# strGroupOwner %></p>
<table id="tblTopTabs" runat="server"><tr>
<td id="tabs1" runat="server"><a href="javascript:CmdTab(1);"><%# hshSystemLabels["SysLabel1"] %></a></td>
<td id="tabs2" runat="server"><a href="javascript:CmdTab(2);"><%# hshSystemLabels["SysLabel12"] %></a></td>
<td id="tabs3" runat="server"><a href="javascript:CmdTab(3);">Account</a></td>
<td id="tabs4" runat="server"><a href="javascript:CmdTab(4);">Custom</a></td>
</tr></table>
<p>
<a href="javascript:CmdOpen('MoreAddresses.aspx?ParentTypeID=1&amp;ParentID=' + document.getElementById('hdnOrganizationID').value);"><%# hshSystemLabels["SysLabel13"] %><%# strAddressCount %></a>
<a href="javascript:CmdOpen('ContactList.aspx?OrganizationID=' + document.getElementById('hdnOrganizationID').value);"><%# hshSystemLabels["SysLabel4"] %><%# strContactCount %></a>
<a href="javascript:CmdOpen('_Correspondence.aspx?TypeID=1&amp;OrganizationID=' + document.getElementById('hdnOrganizationID').value);"><%# hshSystemLabels["SysLabel9"] %><%# strCorrespondenceCount %></a>
<a href="javascript:CmdOpen('NewNote.aspx?ParentTypeID=1&amp;ParentID=' + document.getElementById('hdnOrganizationID').value);"><%# hshSystemLabels["SysLabel10"] %><%# strNotesCount %></a>
<a href="javascript:CmdOpen('contracts.aspx?OrganizationID=' + document.getElementById('hdnOrganizationID').value);"><%# hshSystemLabels["SysLabel11"] %><%# strContractCount %></a>
<a href="javascript:CmdOpen('FileProperties.aspx?OrganizationID=' + document.getElementById('hdnOrganizationID').value);">Properties</a>
</p>
<table><tr><td id="ContentTabs" runat="server">
<div id="sidetab1">
<table>
<tr><td>Name</td><td><input type="text" id="txtOrganization" runat="server" /></td><td>Rating</td><td><select id="selRating" runat="server"></select></td></tr>
<tr><td>Name 2</td><td><input type="text" id="txtOrganization1" runat="server" /></td><td>Lead source</td><td><select id="selLeadSource" runat="server"></select></td></tr>
<tr><td>Primary <%# hshSystemLabels["SysLabel3"] %></td><td><input type="text" id="txtPrimaryContact" value="<%# hdnContactName.Value %>" onchange="CmdContact();" /></td><td>Industry</td><td><select id="selIndustry" runat="server"></select></td></tr>
<tr><td>Account manager</td><td><input type="text" id="txtAccountManager" runat="server" /></td><td>Type</td><td><select id="selOrganizationType" runat="server"></select></td></tr>
<tr><td><%# hshSystemLabels["SysLabel14"] %></td><td><select id="selClassification" runat="server"></select></td>
<td><%# hshSystemLabels["SysLabel15"] %> <select id="selCategory1" runat="server" onchange="FillSecondaryCategories(this, document.getElementById('selCategory2'), 1);"></select></td>
<td><%# hshSystemLabels["SysLabel16"] %> <select id="selCategory2" runat="server"></select> <input type="button" value="Set" onclick="CmdSetClassification();" /></td></tr>
<tr><td>Notes</td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Preferred contact</td><td><select id="selPreferred" runat="server"></select></td><td colspan="2">
E-mail <input type="radio" id="radAEmail" name="radEmail" runat="server" />Allow <input type="radio" id="radNEmail" name="radEmail" runat="server" />Do not<br />
Phone <input type="radio" id="radAPhone" name="radPhone" runat="server" />Allow <input type="radio" id="radNPhone" name="radPhone" runat="server" />Do not<br />
Fax <input type="radio" id="radAFax" name="radFax" runat="server" />Allow <input type="radio" id="radNFax" name="radFax" runat="server" />Do not<br />
Mail <input type="radio" id="radAMail" name="radMail" runat="server" />Allow <input type="radio" id="radNMail" name="radMail" runat="server" />Do not</td></tr>
<tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td><td>Instructions</td><td><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" /></td></tr>
</table>
</div>
<div id="sidetab2" style="display: none">
<table>
<tr><td>Mailing address <input type="checkbox" id="chkMailingAddress" runat="server" /></td><td>Private <input type="checkbox" id="chkPrivate" runat="server" /></td></tr>
<tr><td>Street</td><td><input type="text" id="txtStreet1" runat="server" /></td><td><%# hshSystemLabels["SysLabel30"] %></td><td><input type="text" id="txtPhone1" runat="server" /></td></tr>
<tr><td></td><td><input type="text" id="txtStreet2" runat="server" /></td><td></td><td><input type="text" id="txtPhone2" runat="server" /></td></tr>
<tr><td></td><td><input type="text" id="txtStreet3" runat="server" /></td><td></td><td><input type="text" id="txtPhone3" runat="server" /></td></tr>
<tr><td>City</td><td><input type="text" id="txtCity" runat="server" /></td><td><%# hshSystemLabels["SysLabel32"] %></td><td><input type="text" id="txtFax1" runat="server" /></td></tr>
<tr><td>State</td><td><select id="selStates" runat="server"></select> <input type="text" id="txtState" runat="server" /></td><td></td><td><input type="text" id="txtFax2" runat="server" /></td></tr>
<tr><td>Postcode</td><td><input type="text" id="txtPCode" runat="server" /></td><td><%# hshSystemLabels["SysLabel35"] %></td><td><input type="text" id="txtEmail1" runat="server" /></td></tr>
<tr><td>Country</td><td><select id="selCountries" runat="server"></select> <input type="text" id="txtCountry" runat="server" /></td><td></td><td><input type="text" id="txtEmail2" runat="server" /></td></tr>
<tr><td><%# hshSystemLabels["SysLabel33"] %></td><td><input type="text" id="txtWebURL" runat="server" /></td><td><%# hshSystemLabels["SysLabel34"] %></td><td><input type="text" id="txtFTP" runat="server" /></td></tr>
</table>
</div>
<div id="sidetab3" style="display: none">
<table>
<tr><td>Tax code</td><td><select id="selTaxCode" runat="server"></select></td><td>Discount</td><td><select id="selDiscount" runat="server"></select></td></tr>
<tr><td>Credit terms</td><td><select id="selCreditTerms" runat="server"></select></td><td>Credit limit</td><td><input type="text" id="txtCreditLimit" runat="server" value="0" /></td></tr>
<tr><td>ABN</td><td><input type="text" id="txtABN" runat="server" /></td><td>Account status</td><td><select id="selAccountStatus" runat="server"></select></td></tr>
</table>
<input type="button" id="btnReadXML" runat="server" value="Read XML" /> <input type="button" id="btnOPA" runat="server" value="OPA" />
<asp:Label ID="lblOPANotes" runat="server" />
</div>
<div id="sidetab4" runat="server" style="display: none"></div>
</td></tr></table>
<input type="button" id="btnApply" runat="server" value="Apply" onclick="CmdSave(0);" />
<input type="button" value="Save and close" onclick="CmdSave(1);" />
</form>
</body>
</html>
