<%@ Page Language="C#" Inherits="VelveRex.getattachment" %>
<html>
<head><title>Attachment</title></head>
<body>
<form id="Form1" runat="server">
<p>The attachment was not found.</p>
</form>
</body>
</html>
