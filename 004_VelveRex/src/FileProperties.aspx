<%@ Page Language="C#" Inherits="VelveRex.FileProperties" %>
<html>
<head><title>Properties</title></head>
<body>
<form id="Form1" runat="server">
<p><asp:Image ID="imgIcon" runat="server" /> <asp:Label ID="lblFileName" runat="server" /></p>
<table>
<tr><td>Created by</td><td><asp:Label ID="lblCreatedBy" runat="server" /></td></tr>
<tr><td>Created</td><td><asp:Label ID="lblDateEntered" runat="server" /></td></tr>
<tr><td>Modified by</td><td><asp:Label ID="lblModifiedBy" runat="server" /></td></tr>
<tr><td>Modified</td><td><asp:Label ID="lblLastUpdated" runat="server" /></td></tr>
</table>
<input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
</form>
</body>
</html>
