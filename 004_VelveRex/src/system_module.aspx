<%@ Page Language="C#" Inherits="VelveRex.system_module" %>
<html>
<head><title>System</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnEnableSRS" runat="server" value="0" />
<h3>System <asp:Label ID="lblConnectionState" runat="server" /></h3>
<ul>
<li><a href="usermain.aspx">Users</a></li>
<li><a href="secprofilemain.aspx">Security Profiles</a></li>
<li><a href="categorysets.aspx">Category Sets</a></li>
<li><a href="systemlabels.aspx">System Labels</a></li>
<li><a href="TableEditMain.aspx">Lookup Tables</a></li>
<li><a href="ScheduledMaintenance.aspx">Scheduled Maintenance</a></li>
<li><a href="reportsmain.aspx">Reports</a></li>
<li><a href="sysinfo.aspx">System Information</a></li>
</ul>
</form>
</body>
</html>
