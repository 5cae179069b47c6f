<%@ Page Language="C#" Inherits="VelveRex.splash" %>
<html>
<head><title><%# objAssemblyInfo.Title %></title></head>
<body onload="if (window.opener) setTimeout(function () { window.close(); }, <%# intSplashDuration %>);">
<form id="Form1" runat="server">
<h2><%# objAssemblyInfo.Product %></h2>
<p><%# objAssemblyInfo.Description %><br />Version <%# objAssemblyInfo.Version %><br /><%# objAssemblyInfo.Copyright %></p>
</form>
</body>
</html>
