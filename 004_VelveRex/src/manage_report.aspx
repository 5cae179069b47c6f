<%@ Page Language="C#" Inherits="VelveRex.manage_report" ValidateRequest="false" %>
<html>
<head><title><asp:Literal ID="LiteralTitle" runat="server" /></title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="txtReportID" runat="server" />
<table>
<tr><td>Name</td><td><asp:TextBox ID="txtReportName" runat="server" Columns="50" /></td></tr>
<tr><td>Type</td><td><select id="lstType" runat="server"></select> <input type="checkbox" id="cboxStatus" runat="server" /> Active</td></tr>
<tr><td>Entered</td><td><asp:TextBox ID="txtDateEntered" runat="server" /> Last updated <asp:TextBox ID="txtLastUpdated" runat="server" /></td></tr>
<tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
<tr><td>Report (XML)</td><td><asp:TextBox ID="txtReport" runat="server" TextMode="MultiLine" Rows="20" Columns="80" /></td></tr>
</table>
<input type="submit" id="btnOK" runat="server" value="OK" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
