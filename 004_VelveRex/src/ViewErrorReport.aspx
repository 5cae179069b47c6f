<%@ Page Language="C#" Inherits="VelveRex.ViewErrorReport" %>
<html>
<head><title><%# objAssemblyInfo.Product %> - Error Report</title>
<style type="text/css">.bold1 { font-weight: bold } .heading3 { font-size: 10pt; font-weight: bold }</style>
</head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="lblReport" runat="server" />
</form>
</body>
</html>
