<%@ Page Language="C#" Inherits="VelveRex.ManagePrimaryCategory" %>
<html>
<head><title>Manage Categories</title>
<script type="text/javascript">
function CmdSelectCategory(strID, strName) { document.getElementById('hdnPrimaryCategoryID').value = strID; document.getElementById('hdnPrimaryCategory').value = strName; }
function CmdAdd() { document.getElementById('hdnSave').value = '1'; document.forms[0].submit(); }
function CmdRemove() { if (document.getElementById('hdnPrimaryCategoryID').value != '') { document.getElementById('hdnDelete').value = '1'; document.forms[0].submit(); } }
function CmdRefresh() { document.getElementById('ifrList').src = 'PrimaryCategoriesList.aspx?ParentTypeID=<%# hdnParentTypeID.Value %>'; }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnParentTypeID" runat="server" />
<input type="hidden" id="hdnPrimaryCategoryID" runat="server" />
<input type="hidden" id="hdnPrimaryCategory" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnSave" runat="server" />
<h3><asp:Label ID="lblTabTitle" runat="server" /> Categories</h3>
<iframe id="ifrList" src="PrimaryCategoriesList.aspx?ParentTypeID=<%# hdnParentTypeID.Value %>" width="300" height="250"></iframe>
<p><input type="text" id="txtPrimaryCategory" runat="server" />
<input type="button" id="btnAdd" runat="server" value="Add" onclick="CmdAdd();" />
<input type="button" id="btnRemove" runat="server" value="Remove" onclick="CmdRemove();" />
<input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="CmdRefresh();" />
<input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" /></p>
</form>
</body>
</html>
