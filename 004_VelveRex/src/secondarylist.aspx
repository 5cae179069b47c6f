<%@ Page Language="C#" Inherits="VelveRex.SecondaryCategoryList" %>
<html>
<head><title>Sub-Categories</title>
<script type="text/javascript">
function CmdRecordClick(objRow, strID, strName) { if (parent.CmdSelectCategory) parent.CmdSelectCategory(strID, strName); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="dgSecondaryCategory" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bound_SecondaryCategories">
<Columns><asp:BoundColumn DataField="SecondaryCategory" HeaderText="Sub-Category" /></Columns>
</asp:DataGrid>
</form>
</body>
</html>
