<%@ Page Language="C#" Inherits="VelveRex.Custom_Button_Bar" %>
<html>
<head><title>Buttons</title>
<script type="text/javascript">
var intListView = <%# intDefaultView %>;
function cmdToggle() { var objBar = document.getElementById('tblButtons'); objBar.style.display = objBar.style.display == 'none' ? '' : 'none'; }
function cmdLoad(intView) { intListView = intView; }
</script>
</head>
<body id="pgBody" runat="server">
<form id="Form1" runat="server">
<table id="tblButtons"><tr>
<td onclick="<asp:Literal ID="ltCBCommand1" runat="server" />"><asp:Image ID="imgCB1" runat="server" /> <asp:Literal ID="ltCB1" runat="server" /></td>
<td onclick="<asp:Literal ID="ltCBCommand2" runat="server" />"><asp:Image ID="imgCB2" runat="server" /> <asp:Literal ID="ltCB2" runat="server" /></td>
<td onclick="<asp:Literal ID="ltCBCommand3" runat="server" />"><asp:Image ID="imgCB3" runat="server" /> <asp:Literal ID="ltCB3" runat="server" /></td>
<td onclick="<asp:Literal ID="ltCBCommand4" runat="server" />"><asp:Image ID="imgCB4" runat="server" /> <asp:Literal ID="ltCB4" runat="server" /></td>
<td onclick="<asp:Literal ID="ltCBCommand5" runat="server" />"><asp:Image ID="imgCB5" runat="server" /> <asp:Literal ID="ltCB5" runat="server" /></td>
<td onclick="<asp:Literal ID="ltCBCommand6" runat="server" />"><asp:Image ID="imgCB6" runat="server" /> <asp:Literal ID="ltCB6" runat="server" /></td>
<td onclick="<asp:Literal ID="ltCBCommand7" runat="server" />"><asp:Image ID="imgCB7" runat="server" /> <asp:Literal ID="ltCB7" runat="server" /></td>
</tr></table>
</form>
</body>
</html>
