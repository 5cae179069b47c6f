<%@ Page Language="C#" Inherits="VelveRex.OrganizationList" %>
<html>
<head><title>Organizations</title></head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="dgOrganizations" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkColumn HeaderText="Organization" DataTextField="Name1" DataNavigateUrlField="OrganizationID" DataNavigateUrlFormatString="Organization.aspx?OrganizationID={0}" />
</Columns>
</asp:DataGrid>
<asp:Label ID="lblSysMsg" runat="server" Text="No organizations found." />
</form>
</body>
</html>
