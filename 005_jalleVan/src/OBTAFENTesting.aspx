<%@ Page Language="C#" Inherits="jalleVan.OBTAFENTesting" %>
<%@ Register TagPrefix="jv" TagName="CustomOrganization1" Src="CustomOrganization1.ascx" %>
<html>
<head><title>Testing</title></head>
<body>
<form id="Form1" runat="server">
<%-- The organization whose details the control shows and saves: an empty GUID until a tester posts another. --%>
<input type="hidden" id="hdnOrganizationID" runat="server" value="00000000-0000-0000-0000-000000000000" />
<input type="hidden" id="hdnContactID" runat="server" />
<div id="divControls" runat="server">
<jv:CustomOrganization1 ID="CustomLicense" runat="server" />
</div>
</form>
</body>
</html>
