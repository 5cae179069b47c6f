<%@ Page Language="C#" Inherits="VelveRex.versaedit" ValidateRequest="false" %>
<html>
<head><title>Editor</title>
<script type="text/javascript">
function CmdSave() { if (window.opener) window.opener.document.getElementById('<%# strDataField %>').value = document.getElementById('edittxt').value; window.close(); }
</script>
</head>
<body>
<asp:PlaceHolder ID="plc1" runat="server" />
<form method="post" action="versaedit.aspx">
<input type="hidden" name="dfield" value="<%# HttpUtility.HtmlAttributeEncode(strDataField) %>" />
<textarea id="edittxt" name="edittxt" rows="20" cols="80"><%# HttpUtility.HtmlEncode(strDataValue) %></textarea>
</form>
</body>
</html>
