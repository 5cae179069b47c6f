<%@ Page Language="C#" Inherits="VelveRex.report_list" %>
<html>
<head><title>Reports</title>
<script type="text/javascript">
function cmdSelect(objRow, strID, strName) { parent.strReportID = strID; parent.strReportName = strName; }
function cmdAlpha(intAlpha) { location.search = '?dmode=' + (/dmode=1/.test(location.search) ? '1' : '0') + '&alpha=' + intAlpha; }
window.onload = function () { var objAlpha = /alpha=(\d+)/.exec(location.search); document.getElementById('selAlpha').value = objAlpha ? objAlpha[1] : '1'; };
</script>
</head>
<body>
<form id="Form1" runat="server">
<select id="selAlpha" onchange="cmdAlpha(this.value);"><option value="1">A</option><option value="2">B</option><option value="3">C</option><option value="4">D</option><option value="5">E</option><option value="6">F</option><option value="7">G</option><option value="8">H</option><option value="9">I</option><option value="10">J</option><option value="11">K</option><option value="12">L</option><option value="13">M</option><option value="14">N</option><option value="15">O</option><option value="16">P</option><option value="17">Q</option><option value="18">R</option><option value="19">S</option><option value="20">T</option><option value="21">U</option><option value="22">V</option><option value="23">W</option><option value="24">X</option><option value="25">Y</option><option value="26">Z</option><option value="27">All</option></select>
<asp:DataGrid ID="dgReports" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckReport">
<Columns>
<asp:BoundColumn DataField="ReportName" HeaderText="Report" />
<asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:Label ID="lblType" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
