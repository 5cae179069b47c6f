<%@ Page Language="C#" Inherits="VelveRex.Contact" %>
<html>
<head><title><%# strPageTitle %></title>
<script type="text/javascript" src="categories.js"></script>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>;
var intMaxTopTabs = <%# intMaxTopTabs %>;
var intMaxClassificationLevel = <%# intMaxClassificationLevel %>;
<asp:Literal ID="ltrLevelArray" runat="server" />
function CmdSetCategory() {
    var f = document.forms[0];
    aryClassificationLevels[f.selClassification.value - 1] = f.selCategory1.value + ',' + f.selCategory2.value;
    f.hdnCategoryList.value = aryClassificationLevels.filter(function (s) { return s; }).join(';');
}
function CmdSave(intClose) {
    if (intReadonly == 1) return;
    document.forms[0].hdnClose.value = intClose;
    document.forms[0].submit();
}
function CmdOpen(strPage) { window.open(strPage + document.forms[0].hdnContactID.value); }
</script>
</head>
<body>
<form id="Form1" runat="server" enctype="multipart/form-data">
<input type="hidden" id="hdnContactMode" runat="server" />
<input type="hidden" id="hdnClose" runat="server" />
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnOrganizationID" runat="server" />
<input type="hidden" id="hdnOrganization" runat="server" />
<input type="hidden" id="hdnAddressID" runat="server" />
<input type="hidden" id="hdnGroupOwnerID" runat="server" />
<input type="hidden" id="hdnCategoryList" runat="server" />
<input type="hidden" id="hdnDPhoto" runat="server" />
<input type="hidden" id="hdnTabID" runat="server" />
<input type="hidden" id="hdnEmployeeID" runat="server" />
<input type="hidden" id="hdnOrgLevel1" runat="server" />
<input type="hidden" id="hdnOrgLevel2" runat="server" />
<input type="hidden" id="hdnOrgLevel3" runat="server" />
<input type="hidden" id="hdnOrgLevel4" runat="server" />
<input type="hidden" id="hdnAssistantName" runat="server" />
<input type="hidden" id="hdnAssistantPhone" runat="server" />
<input type="hidden" id="hdnManagerName" runat="server" />
<input type="hidden" id="hdnManagerPhone" runat="server" />
<input type="hidden" id="hdnBelroLorURL" runat="server" />
<input type="hidden" id="hdnVSRSEnabled" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<h2 id="pageTitle"><%# strPageTitle %></h2>
<p id="readonlyNote" style="<%# intReadonly == 1 ? "" : "display: none" %>">Read only</p>
<table id="tblTopTabs" runat="server"><tr>
<td id="tabs1_1" runat="server"><a href="#details">Details</a></td>
<td id="tabs1_2" runat="server"><a href="#addresses">Addresses</a></td>
<td id="tabs1_3" runat="server"><a href="#personal">Personal</a></td>
<td id="tabs1_4" runat="server"><a href="#custom">Custom</a></td>
</tr><tr><td id="ContentTabs" runat="server" colspan="4">
<a href="javascript:CmdOpen('MoreAddresses.aspx?ParentTypeID=2&ParentID=');"><%# hshSystemLabels["SysLabel13"] %></a><%# strAddressCount %>
<a href="javascript:CmdOpen('NewOrganization.aspx?ContactID=');"><%# hshSystemLabels["SysLabel2"] %></a><%# strOrganizationCount %>
<a href="javascript:CmdOpen('_Correspondence.aspx?TypeID=2&ContactID=');"><%# hshSystemLabels["SysLabel9"] %></a><%# strCorrespondenceCount %>
<a href="javascript:CmdOpen('NewNote.aspx?ParentTypeID=2&ParentID=');"><%# hshSystemLabels["SysLabel10"] %></a><%# strNotesCount %>
<a href="javascript:CmdOpen('contracts.aspx?ContactID=');"><%# hshSystemLabels["SysLabel11"] %></a><%# strContractCount %>
</td></tr></table>

<table id="details">
<tr><td colspan="4"><img id="imgContactPhoto" runat="server" src="images/photo.gif" alt="Photo" /> <input type="file" name="filPhoto" /></td></tr>
<tr><td><%# hshSystemLabels["SysLabel23"] %></td><td><input type="text" id="txtSalutation" runat="server" /></td>
<td>Rating</td><td><select id="selRating" runat="server"></select></td></tr>
<tr><td><%# hshSystemLabels["SysLabel24"] %></td><td><input type="text" id="txtFirstName" runat="server" /></td>
<td>Type</td><td><select id="selContactType" runat="server"></select></td></tr>
<tr><td><%# hshSystemLabels["SysLabel25"] %></td><td><input type="text" id="txtMiddleName" runat="server" /></td>
<td><%# hshSystemLabels["SysLabel14"] %></td><td><select id="selClassification" runat="server"></select></td></tr>
<tr><td><%# hshSystemLabels["SysLabel26"] %></td><td><input type="text" id="txtLastName" runat="server" /></td>
<td><%# hshSystemLabels["SysLabel15"] %></td><td><select id="selCategory1" runat="server" onchange="FillSecondaryCategories(this, document.forms[0].selCategory2, 2, CmdSetCategory);"></select></td></tr>
<tr><td><%# hshSystemLabels["SysLabel27"] %></td><td><input type="text" id="txtKnownAs" runat="server" /></td>
<td><%# hshSystemLabels["SysLabel16"] %></td><td><select id="selCategory2" runat="server" onchange="CmdSetCategory();"></select></td></tr>
<tr><td><%# hshSystemLabels["SysLabel28"] %></td><td><input type="text" id="txtPostnominals" runat="server" /></td>
<td>Owner</td><td id="groupOwner"><%# strGroupOwner %></td></tr>
<tr><td><%# hshSystemLabels["SysLabel1"] %></td><td><input type="text" id="txtOrganizationName" value="<%# hdnOrganization.Value %>"
 onchange="document.forms[0].hdnOrganization.value = this.value; document.forms[0].hdnOrganizationID.value = '';" />
<a href="javascript:window.open('DisplayOrgsSelection.aspx?updateField=txtOrganizationName&hiddenField=hdnOrganizationID');">...</a></td>
<td><%# hshSystemLabels["SysLabel17"] %></td><td><input type="text" id="txtJobTitle" runat="server" />
<a href="javascript:CmdOpen('businfo.aspx?ContactID=');">...</a></td></tr>
<tr><td colspan="4"><input type="checkbox" id="chkTrackName" runat="server" /> Track name
<input type="checkbox" id="chkTrackJob" runat="server" /> Track job</td></tr>
</table>

<table id="addresses">
<tr><th colspan="2">Business <input type="checkbox" id="chkBMailingAddress" runat="server" /> Mailing
<input type="checkbox" id="chkBPrivate" runat="server" /> Private
<input type="checkbox" id="chkLinkOrganization" runat="server" /> Link to organization</th>
<th colspan="2">Home <input type="checkbox" id="chkHMailingAddress" runat="server" /> Mailing
<input type="checkbox" id="chkHPrivate" runat="server" /> Private</th></tr>
<tr><td>Street</td><td><input type="text" id="txtBStreet1" runat="server" /><br /><input type="text" id="txtBStreet2" runat="server" /><br /><input type="text" id="txtBStreet3" runat="server" /></td>
<td>Street</td><td><input type="text" id="txtHStreet1" runat="server" /><br /><input type="text" id="txtHStreet2" runat="server" /><br /><input type="text" id="txtHStreet3" runat="server" /></td></tr>
<tr><td>City</td><td><input type="text" id="txtBCity" runat="server" /></td><td>City</td><td><input type="text" id="txtHCity" runat="server" /></td></tr>
<tr><td>State</td><td><select id="selBStates" runat="server"></select></td><td>State</td><td><select id="selHStates" runat="server"></select></td></tr>
<tr><td>Post code</td><td><input type="text" id="txtBPCode" runat="server" /></td><td>Post code</td><td><input type="text" id="txtHPCode" runat="server" /></td></tr>
<tr><td>Country</td><td><select id="selBCountries" runat="server"></select></td><td>Country</td><td><select id="selHCountries" runat="server"></select></td></tr>
<tr><td><%# hshSystemLabels["SysLabel30"] %></td><td><input type="text" id="txtBPhone1" runat="server" /><br /><input type="text" id="txtBPhone2" runat="server" /><br /><input type="text" id="txtBPhone3" runat="server" /></td>
<td><%# hshSystemLabels["SysLabel30"] %></td><td><input type="text" id="txtHPhone1" runat="server" /><br /><input type="text" id="txtHPhone2" runat="server" /><br /><input type="text" id="txtHPhone3" runat="server" /></td></tr>
<tr><td><%# hshSystemLabels["SysLabel32"] %></td><td><input type="text" id="txtBFax1" runat="server" /><br /><input type="text" id="txtBFax2" runat="server" /><input type="text" id="txBFax1" runat="server" visible="false" /></td>
<td><%# hshSystemLabels["SysLabel32"] %></td><td><input type="text" id="txtHFax1" runat="server" /><br /><input type="text" id="txtHFax2" runat="server" /></td></tr>
<tr><td><%# hshSystemLabels["SysLabel35"] %></td><td><input type="text" id="txtBEmail1" runat="server" /><br /><input type="text" id="txtBEmail2" runat="server" /></td>
<td><%# hshSystemLabels["SysLabel35"] %></td><td><input type="text" id="txtHEmail1" runat="server" /><br /><input type="text" id="txtHEmail2" runat="server" /></td></tr>
<tr><td><%# hshSystemLabels["SysLabel33"] %></td><td><input type="text" id="txtBWebURL" runat="server" /></td><td><%# hshSystemLabels["SysLabel33"] %></td><td><input type="text" id="txtHWebURL" runat="server" /></td></tr>
<tr><td><%# hshSystemLabels["SysLabel34"] %></td><td><input type="text" id="txtBFTP" runat="server" /></td><td><%# hshSystemLabels["SysLabel34"] %></td><td><input type="text" id="txtHFTP" runat="server" /></td></tr>
</table>

<table id="personal">
<tr><td>Gender</td><td><asp:DropDownList ID="selGender" runat="server" /></td>
<td>Birthday</td><td><input type="text" id="txtBirthday" runat="server" /></td></tr>
<tr><td>Marital status</td><td><asp:DropDownList ID="selMaritalStatus" runat="server" /><asp:DropDownList ID="selMartialStatus" runat="server" Visible="false" /></td>
<td>Anniversary</td><td><input type="text" id="txtAnniversary" runat="server" /></td></tr>
<tr><td><%# hshSystemLabels["SysLabel29"] %></td><td><input type="text" id="txtSpousesName" runat="server" /></td>
<td>Preferred contact</td><td><select id="selPreferred" runat="server"></select></td></tr>
<tr><td>E-mail</td><td><input type="radio" id="radAEmail" name="radEmail" runat="server" /> Allow <input type="radio" id="radNEmail" name="radEmail" runat="server" /> Do not</td>
<td>Phone</td><td><input type="radio" id="radAPhone" name="radPhone" runat="server" /> Allow <input type="radio" id="radNPhone" name="radPhone" runat="server" /> Do not</td></tr>
<tr><td>Fax</td><td><input type="radio" id="radAFax" name="radFax" runat="server" /> Allow <input type="radio" id="radNFax" name="radFax" runat="server" /> Do not</td>
<td>Mail</td><td><input type="radio" id="radAMail" name="radMail" runat="server" /> Allow <input type="radio" id="radNMail" name="radMail" runat="server" /> Do not</td></tr>
<tr><td>Notes</td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td>
<td>Instructions</td><td><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Username</td><td><input type="text" id="txtUsername" runat="server" /></td>
<td colspan="2"><input type="checkbox" id="chkLogon" runat="server" /> Can log on
<input type="checkbox" id="txtManageProfile" runat="server" /> Manage profile</td></tr>
<tr><td>Password</td><td><input type="password" id="txtPassword" runat="server" /></td>
<td>Confirm</td><td><input type="password" id="txtPassConfirm" runat="server" /></td></tr>
</table>

<div id="sidetab4" runat="server"><a name="custom"></a></div>
<p><input type="button" value="Save" onclick="CmdSave(0);" <%# intReadonly == 1 ? "disabled" : "" %> />
<input type="button" value="Save and Close" onclick="CmdSave(1);" <%# intReadonly == 1 ? "disabled" : "" %> />
<input type="button" value="Close" onclick="window.close();" /></p>
</form>
</body>
</html>
