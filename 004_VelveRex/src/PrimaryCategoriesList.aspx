<%@ Page Language="C#" Inherits="VelveRex.PrimaryCategoryList" %>
<html>
<head><title>Categories</title>
<script type="text/javascript">
function CmdRecordClick(objRow, strID, strName) { if (parent.CmdSelectCategory) parent.CmdSelectCategory(strID, strName); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="dgPrimaryCategory" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_PrimaryCategories">
<Columns><asp:BoundColumn DataField="PrimaryCategory" HeaderText="Category" /></Columns>
</asp:DataGrid>
</form>
</body>
</html>
