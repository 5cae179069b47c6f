<%@ Page Language="C#" Inherits="VelveRex.ManageSecondaryCategory" %>
<html>
<head><title>Manage Categories</title>
<script type="text/javascript">
function CmdSelectCategory(strID, strName) { document.getElementById('hdnSecondaryCategoryID').value = strID; document.getElementById('hdnSecondaryCategory').value = strName; }
function CmdAdd() { document.getElementById('hdnSave').value = '1'; document.forms[0].submit(); }
function CmdRemove() { if (document.getElementById('hdnSecondaryCategoryID').value != '') { document.getElementById('hdnDelete').value = '1'; document.forms[0].submit(); } }
function CmdRefresh() { document.getElementById('ifrList').src = 'secondarylist.aspx?ParentTypeID=<%# hdnParentTypeID.Value %>'; }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnParentTypeID" runat="server" />
<input type="hidden" id="hdnSecondaryCategoryID" runat="server" />
<input type="hidden" id="hdnSecondaryCategory" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnSave" runat="server" />
<h3><asp:Label ID="lblTabTitle" runat="server" /> Sub-Categories</h3>
<iframe id="ifrList" src="secondarylist.aspx?ParentTypeID=<%# hdnParentTypeID.Value %>" width="300" height="250"></iframe>
<p><input type="text" id="txtSecondaryCategory" runat="server" />
<input type="button" id="btnAdd" runat="server" value="Add" onclick="CmdAdd();" />
<input type="button" id="btnRemove" runat="server" value="Remove" onclick="CmdRemove();" />
<input type="button" value="Refresh" onclick="CmdRefresh();" />
<input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" /></p>
</form>
</body>
</html>
