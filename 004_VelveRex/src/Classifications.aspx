<%@ Page Language="C#" Inherits="VelveRex.Classifications" %>
<html>
<head><title>Classifications</title></head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="dgClassifications" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="LevelID" HeaderText="Level" />
<asp:BoundColumn DataField="PrimaryCategory" HeaderText="Category" />
<asp:BoundColumn DataField="SecondaryCategory" HeaderText="Sub-Category" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
