<%@ Page Language="C#" Inherits="VelveRex.versaeditcolourpalette" %>
<html>
<head><title>Colour</title>
<script type="text/javascript">
// Mode 1 colours the editor's text, any other mode its background.
function cmdColour(strColour) {
    var objText = window.opener.document.getElementById('edittxt');
    var strStyle = document.getElementById('hdnMode').value == '1' ? 'color' : 'background-color';
    objText.value = '<span style="' + strStyle + ':' + strColour + '">' + objText.value + '</span>';
    window.close();
}
</script>
</head>
<body>
<form id="colour1" runat="server">
<input type="hidden" id="hdnMode" runat="server" />
<table border="1"><tr>
<td bgcolor="#000000" width="20" onclick="cmdColour('#000000');">&nbsp;</td>
<td bgcolor="#ffffff" width="20" onclick="cmdColour('#ffffff');">&nbsp;</td>
<td bgcolor="#ff0000" width="20" onclick="cmdColour('#ff0000');">&nbsp;</td>
<td bgcolor="#00ff00" width="20" onclick="cmdColour('#00ff00');">&nbsp;</td>
<td bgcolor="#0000ff" width="20" onclick="cmdColour('#0000ff');">&nbsp;</td>
<td bgcolor="#ffff00" width="20" onclick="cmdColour('#ffff00');">&nbsp;</td>
<td bgcolor="#808080" width="20" onclick="cmdColour('#808080');">&nbsp;</td>
</tr></table>
</form>
</body>
</html>
