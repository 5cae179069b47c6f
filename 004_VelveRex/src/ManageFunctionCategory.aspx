<%@ Page Language="C#" Inherits="VelveRex.ManageFunctionCategory" %>
<html>
<head><title>Function Categories</title>
<script type="text/javascript">
function CmdAdd() { document.getElementById('hdnSave').value = '1'; document.forms[0].submit(); }
function CmdRemove() { if (document.getElementById('hdnFunctionCategoryID').value == '') return; document.getElementById('hdnDelete').value = '1'; document.forms[0].submit(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnFunctionCategoryID" runat="server" />
<input type="hidden" id="hdnFunctionCategory" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<input type="hidden" id="hdnSave" runat="server" />
<h3>Function Categories <asp:Label ID="lblTabTitle" runat="server" /></h3>
<iframe src="FunctionCategoryList.aspx" width="100%" height="300" frameborder="0"></iframe>
<p><input type="text" id="txtFunctionCategory" runat="server" />
<input type="button" id="btnAdd" runat="server" value="Add" onclick="CmdAdd();" />
<input type="button" id="btnRemove" runat="server" value="Remove" onclick="CmdRemove();" />
<input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" /></p>
</form>
</body>
</html>
