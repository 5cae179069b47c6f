<%@ Page Language="C#" Inherits="VelveRex.DocumentView" %>
<html>
<head><title>Document</title></head>
<body>
<form id="Form1" runat="server">
<p>The document was not found.</p>
</form>
</body>
</html>
