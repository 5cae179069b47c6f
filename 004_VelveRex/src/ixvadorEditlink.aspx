<%@ Page Language="C#" Inherits="VelveRex.ixvadorEditlink" %>
<html>
<head><title>Link</title>
<script type="text/javascript">
function cmdLink() {
    var strUrl = document.getElementById('txtUrl').value;
    window.opener.document.getElementById('edittxt').value += '<a href="' + strUrl + '">' + (document.getElementById('txtText').value || strUrl) + '</a>';
    window.close();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
Address <input type="text" id="txtUrl" value="http://" /><br />
Text <input type="text" id="txtText" /><br />
<input type="button" value="OK" onclick="cmdLink();" /> <input type="button" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
