<%@ Page Language="C#" Inherits="VelveRex.ModalCal" %>
<html>
<head><title>Calendar</title></head>
<body>
<form id="Form1" runat="server">
<iframe id="ifmCalendar" runat="server" width="100%" height="400" frameborder="0"></iframe>
</form>
</body>
</html>
