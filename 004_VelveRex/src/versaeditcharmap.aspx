<%@ Page Language="C#" Inherits="VelveRex.versaeditcharmap" %>
<html>
<head><title>Character Map</title>
<script type="text/javascript">
function cmdSelectCell(objCell, intChar) { if (window.opener) window.opener.document.getElementById('edittxt').value += String.fromCharCode(intChar + 33); window.close(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<asp:Literal ID="ltCharacterMap" runat="server" />
</form>
</body>
</html>
