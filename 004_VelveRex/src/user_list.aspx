<%@ Page Language="C#" Inherits="VelveRex.user_list" %>
<html>
<head><title>Users</title>
<script type="text/javascript">
function cmdSelect(objRow, strID, strName) { if (parent.cmdSelectUser) parent.cmdSelectUser(strID, strName); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="dgUsers" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckUser">
<Columns>
<asp:TemplateColumn HeaderText="Name"><ItemTemplate><asp:Label ID="lblUserFullName" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="Username" HeaderText="Username" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
