<%@ Page Language="C#" Inherits="VelveRex.ApplicationError" %>
<html>
<head><title><%# strApplicationName %> - Application Error</title>
<script type="text/javascript">
function init() { }
function CmdCancel() { }
function CmdSend() { document.getElementById('hdnSend').value = '1'; document.forms[0].submit(); }
function CmdReportSent() { document.getElementById('divSent').style.display = ''; }
function CmdClose() { if (document.getElementById('chkRestart').checked) top.location.href = 'default.aspx'; else window.close(); }
</script>
</head>
<body id="pgeBody" runat="server">
<form id="Form1" runat="server">
<input type="hidden" id="hdnReportID" runat="server" />
<input type="hidden" id="hdnSend" runat="server" />
<h2><%# strApplicationName %> has met an error</h2>
<p>The error has been recorded. <a href="ViewErrorReport.aspx?ReportID=<%# strKeyID %>" target="_blank">View the error report</a></p>
<p><input type="button" value="Send Error Report" onclick="CmdSend();" /></p>
<div id="divSent" style="display: none">The error report has been sent.</div>
<p><input type="checkbox" id="chkRestart" runat="server" /> Restart the application
<input type="button" value="Close" onclick="CmdClose();" /></p>
</form>
</body>
</html>
