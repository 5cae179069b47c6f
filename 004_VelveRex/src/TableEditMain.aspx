<%@ Page Language="C#" Inherits="VelveRex.TableEditMain" %>
<html>
<head><title>Lookup Tables</title>
<script type="text/javascript">
function cmdChangeTable() { document.getElementById('ifrRecords').src = 'TableEditRecordList.aspx?systableid=' + document.getElementById('lstAvailableTables').value; }
</script>
</head>
<body>
<form id="Form1" runat="server">
<h3>Lookup Tables</h3>
<asp:DropDownList ID="lstAvailableTables" runat="server" />
<br /><iframe id="ifrRecords" src="blank.aspx" width="500" height="400"></iframe>
</form>
</body>
</html>
