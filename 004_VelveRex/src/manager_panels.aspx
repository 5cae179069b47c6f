<%@ Page Language="C#" Inherits="VelveRex.manager_panels" %>
<html>
<head><title></title></head>
<body>
<iframe id="rightFrame1" runat="server" src="alphafilter.aspx" width="100%" height="40" frameborder="0"></iframe>
<iframe id="rightFrame2" runat="server" src='<%# "Search.aspx?ParentTypeID=" + intDefaultView %>' width="100%" height="540" frameborder="0"></iframe>
</body>
</html>
