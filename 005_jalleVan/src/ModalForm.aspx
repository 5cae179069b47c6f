<%@ Page Language="C#" Inherits="jalleVan.ModalForm" %>
<html>
<head><title><%# strPageTitle %></title></head>
<body>
<iframe src="<%# strFormURL %>" width="<%# strWindowWidth %>" height="<%# strWindowHeight %>"></iframe>
</body>
</html>
