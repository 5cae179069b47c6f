<%@ Page Language="C#" Inherits="VelveRex.NewNote" %>
<html>
<head><title><%# strPageTitle %></title>
<script type="text/javascript">
var intReadonly = <%# intReadonly %>;
function CmdSave(intSave) { document.forms[0].hdnSave.value = intSave; document.forms[0].submit(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnSave" runat="server" />
<input type="hidden" id="hdnNoteID" runat="server" />
<input type="hidden" id="hdnParentID" runat="server" />
<input type="hidden" id="hdnParentTypeID" runat="server" />
<input type="hidden" id="hdnAddressNumber" runat="server" />
<asp:PlaceHolder ID="plc1" runat="server" />
<h2 id="pageTitle"><%# strPageTitle %></h2>
<table>
<tr><td>Subject</td><td><input type="text" id="txtSubject" runat="server" /></td></tr>
<tr><td>Note</td><td><asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" Rows="10" /></td></tr>
</table>
<input type="button" value="Save" onclick="CmdSave(1);" <%# intReadonly == 1 ? "disabled" : "" %> />
<input type="button" value="Save and Close" onclick="CmdSave(2);" <%# intReadonly == 1 ? "disabled" : "" %> />
<input type="button" value="Close" onclick="window.close();" />
</form>
</body>
</html>
