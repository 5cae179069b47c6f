<%@ Page Language="C#" Inherits="VelveRex.GetContactPhoto" %>
<html>
<body>
<form id="Form1" runat="server">
</form>
</body>
</html>
