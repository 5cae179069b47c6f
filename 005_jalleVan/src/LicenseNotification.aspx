<%@ Page Language="C#" Inherits="jalleVan.LicenseNotification" %>
<html>
<head><title>Licence Notification</title></head>
<body>
<form id="Form1" runat="server">
<h3>Licences expired or due within two months</h3>
<asp:DataGrid ID="dgLicenses" runat="server" OnItemDataBound="Bind_CourseTraining" />
</form>
</body>
</html>
