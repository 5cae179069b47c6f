<%@ Page Language="C#" Inherits="VelveRex.alphafilter" %>
<html>
<head><title>Filter</title>
<script type="text/javascript">
// The list beside this bar (a frame or window named "list") shows the contacts whose last name starts with the letter.
function CmdFilter(strLetter) { window.open('ContactList.aspx?AFilter=' + strLetter, 'list'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<table id="tblAlpha" runat="server" height="100%"></table>
</form>
</body>
</html>
