<%@ Page Language="C#" Inherits="VelveRex.keysets_main" %>
<html>
<head><title>Category Set</title>
<script type="text/javascript">
function cmdAdd() {
    if (window.opener && window.opener.cmdAddSet) window.opener.cmdAddSet(document.getElementById('lstPrimaryKeys').value, document.getElementById('lstSecondaryKeys').value);
    window.close();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<h3><asp:Label ID="lblCategorySet" runat="server" /></h3>
<asp:Label ID="lblQueueName" runat="server" />
<table>
<tr><td><asp:Label ID="lblCustLabel1" runat="server" Text="Category" /></td><td><asp:DropDownList ID="lstPrimaryKeys" runat="server" /></td></tr>
<tr><td>Sub-Category</td><td><asp:DropDownList ID="lstSecondaryKeys" runat="server" /></td></tr>
</table>
<input type="hidden" name="ParentTypeID" value="<%# ParentTypeID %>" />
<input type="button" id="btnAdd" runat="server" value="Add" onclick="cmdAdd();" />
<input type="button" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
