<%@ Page Language="C#" Inherits="VelveRex.reportsmain" %>
<html>
<head><title>Reports</title>
<script type="text/javascript">
var strReportID = '', strReportName = '';
function cmdFrame(strQuery) { document.getElementById('SysReportFrame').src = 'report_list.aspx?dmode=' + document.getElementById('txtDMode').value + strQuery; }
function cmdEdit(strID) { if (strID != '') window.open('manage_report.aspx?reportid=' + strID, 'report', 'width=640,height=600'); }
function cmdRemove() { if (strReportID != '' && confirm('Remove ' + strReportName + '?')) cmdFrame('&del=1&reportid=' + strReportID); }
function cmdRun() { if (strReportID != '') window.open('dashboard.aspx?reportid=' + strReportID); }
function cmdApply() { window.returnValue = strReportID + '|' + strReportName; window.close(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="txtDMode" runat="server" />
<table width="100%"><tr>
<td id="cellIFRAME" runat="server"><iframe id="SysReportFrame" runat="server" width="100%" height="500" frameborder="0"></iframe></td>
<td id="cellButtons" runat="server" valign="top">
<input type="button" id="btnAdd" runat="server" value="Add" onclick="cmdEdit('0');" /><br />
<input type="button" id="btnEdit" runat="server" value="Edit" onclick="cmdEdit(strReportID);" /><br />
<input type="button" id="btnRemove" runat="server" value="Remove" onclick="cmdRemove();" /><br />
<input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="cmdFrame('');" /><br />
<input type="button" value="Run" onclick="cmdRun();" />
</td></tr>
<tr><td colspan="2"><input type="button" id="btnApply" runat="server" value="Apply" onclick="cmdApply();" /></td></tr>
</table>
</form>
</body>
</html>
