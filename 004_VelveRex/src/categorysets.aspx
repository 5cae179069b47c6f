<%@ Page Language="C#" Inherits="VelveRex.categorysets" %>
<html>
<head><title>Category Sets</title>
<script type="text/javascript">
var strCategorySetID = '';
function cmdParentType() { return document.getElementById('ParentTypeID').value; }
function cmdChangeType() { location.href = 'categorysets.aspx?ParentTypeID=' + cmdParentType(); }
function cmdRecordClick(objRow, strParentTypeID, strCategorySetID1, strPrimaryID, strSecondaryID) { strCategorySetID = strCategorySetID1; }
function cmdRecordDblClick(objRow, strParentTypeID, strCategorySetID1, strPrimaryID, strSecondaryID) {
    window.open('keysets_main.aspx?ParentTypeID=' + strParentTypeID + '&Category1=' + strPrimaryID + '&Category2=' + strSecondaryID);
}
function cmdAddSet(strPrimaryID, strSecondaryID) {
    var objForm = document.forms[0];
    objForm.Category1.value = strPrimaryID; objForm.Category2.value = strSecondaryID; objForm.delmode.value = '0';
    objForm.submit();
}
function cmdDelete() {
    if (strCategorySetID == '') return;
    var objForm = document.forms[0];
    objForm.categorysetid.value = strCategorySetID; objForm.Category1.value = '0'; objForm.Category2.value = '0'; objForm.delmode.value = '1';
    objForm.submit();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" name="Category1" value="0" />
<input type="hidden" name="Category2" value="0" />
<input type="hidden" name="delmode" value="0" />
<input type="hidden" name="categorysetid" value="0" />
<h3>Category Sets</h3>
<select id="ParentTypeID" name="ParentTypeID" onchange="cmdChangeType();">
<option value="1" <%# Request.QueryString["ParentTypeID"] == "1" ? "selected" : "" %>>Organizations</option>
<option value="2" <%# Request.QueryString["ParentTypeID"] == "1" ? "" : "selected" %>>Contacts</option>
</select>
<asp:DataGrid ID="dgCategorySets" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckTemplate">
<Columns>
<asp:BoundColumn DataField="PrimaryCategory" HeaderText="Category" />
<asp:BoundColumn DataField="SecondaryCategory" HeaderText="Sub-Category" />
</Columns>
</asp:DataGrid>
<asp:DataGrid ID="dgKeySets" runat="server" Visible="false" />
<p><input type="button" value="Add Set" onclick="window.open('keysets_main.aspx?ParentTypeID=' + cmdParentType());" />
<input type="button" value="Remove Set" onclick="cmdDelete();" />
<input type="button" value="Categories" onclick="window.open('ManagePrimaryCategory.aspx?ParentTypeID=' + cmdParentType());" />
<input type="button" value="Sub-Categories" onclick="window.open('ManageSecondaryCategory.aspx?ParentTypeID=' + cmdParentType());" /></p>
</form>
</body>
</html>
