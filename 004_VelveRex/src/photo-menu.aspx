<%@ Page Language="C#" Inherits="VelveRex.photo_menu" %>
<html>
<head><title>Photo</title>
<script type="text/javascript">
// The contact page that opened this menu holds the photo and its file field.
function CmdView() { window.open(window.opener.document.getElementById('imgContactPhoto').src.replace(/&iWidth=\d+/, '')); window.close(); }
function CmdChange() { window.opener.document.forms[0].filPhoto.click(); window.close(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<a href="javascript:CmdView();">View photo</a><br />
<a href="javascript:CmdChange();">Change photo</a>
</form>
</body>
</html>
