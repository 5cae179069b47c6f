<%@ Page Language="C#" Inherits="VelveRex.reporting_dashboard" ValidateRequest="false" %>
<html>
<head><title>Reporting Dashboard</title>
<script type="text/javascript">
// The report is typed or pasted into the report box; Run sends it with the dates (year-month-day) and the lists.
function initReportService() {} function cmdSetDefaultTab(strTab) {} function disableControls(intMode) {} function loadXMLFromForm() {} function cmdUpdateScreen() {} function cmdSelect(objRow) {}
function cmdDate(strDay, strMonth, strYear) { return document.getElementById(strYear).value + '-' + document.getElementById(strMonth).value + '-' + document.getElementById(strDay).value; }
function cmdRun(intPrint) {
    document.getElementById('startDate').value = cmdDate('field2', 'field3', 'field4');
    document.getElementById('endDate').value = cmdDate('field5', 'field6', 'field7');
    document.getElementById('txtPrint').value = intPrint;
    document.forms[0].target = intPrint == 1 ? '_blank' : '';
    document.forms[0].submit();
}
</script>
</head>
<body id="pgBody" runat="server">
<form id="Form1" runat="server">
<asp:Panel ID="pnlSection1" runat="server">
<input type="hidden" id="txtPrint" runat="server" value="0" />
<input type="hidden" id="startDate" runat="server" />
<input type="hidden" id="endDate" runat="server" />
<table>
<tr><td>Free text [FREETEXT]</td><td><input type="text" id="txtFreeText" runat="server" /></td></tr>
<tr><td>From [STARTDATE1]</td><td><select id="field2" runat="server"></select><select id="field3" runat="server"></select><select id="field4" runat="server"></select></td></tr>
<tr><td>To [ENDDATE1]</td><td><select id="field5" runat="server"></select><select id="field6" runat="server"></select><select id="field7" runat="server"></select></td></tr>
<tr><td>Primary category [PARAM1]</td><td><asp:DropDownList ID="lstParam1" runat="server" /></td></tr>
<tr><td>Secondary category [PARAM2]</td><td><asp:DropDownList ID="lstParam2" runat="server" /></td></tr>
<tr><td>Organization [PARAM3]</td><td><asp:DropDownList ID="lstParam3" runat="server" /></td></tr>
<tr><td>Account manager [PARAM4]</td><td><asp:DropDownList ID="lstParam4" runat="server" /></td></tr>
<tr><td>Organization type [PARAM5]</td><td><asp:DropDownList ID="lstParam5" runat="server" /></td></tr>
<tr><td>Lead source [PARAM6]</td><td><asp:DropDownList ID="lstParam6" runat="server" /></td></tr>
<tr><td>Contact type [PARAM7]</td><td><asp:DropDownList ID="lstParam7" runat="server" /></td></tr>
<tr><td>Industry [PARAM8]</td><td><asp:DropDownList ID="lstParam8" runat="server" /></td></tr>
<tr><td>Rating [PARAM9]</td><td><asp:DropDownList ID="lstParam9" runat="server" /></td></tr>
<tr><td>Function</td><td><asp:DropDownList ID="lstParam10" runat="server" /></td></tr>
<tr><td>Venue</td><td><asp:DropDownList ID="lstParam11" runat="server" /></td></tr>
</table>
<textarea id="txtReport" runat="server" rows="15" cols="100"></textarea><br />
<input type="radio" id="rbExport1" name="rbExport" runat="server" checked /> Print
<input type="radio" id="rbExport2" name="rbExport" runat="server" /> Word
<input type="radio" id="rbExport3" name="rbExport" runat="server" /> Excel
<input type="button" value="Run" onclick="cmdRun(0);" />
<input type="button" value="Print / Export" onclick="cmdRun(1);" />
</asp:Panel>
<asp:Literal ID="ltSysMsg" runat="server" />
<asp:PlaceHolder ID="plcReport1" runat="server" />
<asp:PlaceHolder ID="plcReport2" runat="server" />
</form>
</body>
</html>
