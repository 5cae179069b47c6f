<%@ Page Language="C#" Inherits="VelveRex.calendar" %>
<%@ Register TagPrefix="uc" TagName="TimeBoxes" Src="TimeBoxes.ascx" %>
<html>
<head><title>Calendar</title>
<script type="text/javascript">
var strSelectedDate = '<%# strSelectedDate %>', strSelectedTime = '<%# strSelectedTime %>';
function update() {
  var objWindow = window.opener ? window : window.parent;
  var strField = document.getElementById('hdnUpdateField').value;
  if (objWindow.opener && objWindow.opener.document.getElementById(strField)) objWindow.opener.document.getElementById(strField).value = (strSelectedDate + ' ' + strSelectedTime).replace(/\s+$/, '');
  objWindow.close();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnUpdateField" runat="server" />
<input type="hidden" id="hdnDateMode" runat="server" />
<input type="hidden" id="hdnApply" value="1" runat="server" />
<p><asp:DropDownList ID="selMonth" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="selYear" runat="server" AutoPostBack="true" OnSelectedIndexChanged="MonthYearChange" /></p>
<asp:Calendar ID="Calendar1" runat="server" />
<table>
<tr id="trTime" runat="server"><td>Time</td><td><uc:TimeBoxes ID="TimeBox1" runat="server" /></td></tr>
<tr><td>Today</td><td><asp:Label ID="lblToday" runat="server" /></td></tr>
</table>
<p>Selected: <%# strSelectedDate %> <%# strSelectedTime %></p>
<p><input type="submit" value="Apply" /></p>
</form>
</body>
</html>
