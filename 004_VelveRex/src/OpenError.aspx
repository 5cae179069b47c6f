<%@ Page Language="C#" %>
<html>
<head><title>Error</title><meta http-equiv="refresh" content="0;url=ApplicationError.aspx?ErrorID=<%= Server.UrlEncode(Request.QueryString["ErrorID"]) %>" /></head>
<body><a href="ApplicationError.aspx?ErrorID=<%= Server.UrlEncode(Request.QueryString["ErrorID"]) %>">Show the error</a></body>
</html>
