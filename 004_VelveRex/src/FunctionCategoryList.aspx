<%@ Page Language="C#" Inherits="VelveRex.FunctionCategoryList" %>
<html>
<head><title>Function Categories</title>
<script type="text/javascript">
function CmdRecordClick(objRow, strID, strName) {
  var objParent = window.parent.document;
  if (objParent.getElementById('hdnFunctionCategoryID')) objParent.getElementById('hdnFunctionCategoryID').value = strID;
  if (objParent.getElementById('hdnFunctionCategory')) objParent.getElementById('hdnFunctionCategory').value = strName;
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="dgFunctionCategory" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_FunctionCategories">
<Columns><asp:BoundColumn DataField="FunctionCategory" HeaderText="Function Category" /></Columns>
</asp:DataGrid>
</form>
</body>
</html>
