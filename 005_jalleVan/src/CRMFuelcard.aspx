<%@ Page Language="C#" Inherits="jalleVan.FuelCard" %>
<html>
<head><title>Fuel Card</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnDelete" runat="server" />
<table>
<tr><td>Car Rego No</td><td><input type="text" id="txtRegoNo" runat="server" /></td></tr>
<tr><td>Account No</td><td><input type="text" id="txtAccountNo" runat="server" /></td></tr>
<tr><td>Fuel Card No</td><td><input type="text" id="txtFuelCardNo" runat="server" /></td></tr>
<tr><td>Supplier</td><td><input type="text" id="txtSupplier" runat="server" /></td></tr>
<tr><td>Service Type</td><td><input type="text" id="txtServiceType" runat="server" /></td></tr>
<tr><td>Notes</td><td><textarea id="txtFuelNotes" runat="server"></textarea></td></tr>
</table>
<input type="button" id="btnOK" runat="server" value="OK" onclick="document.getElementById('hdnDelete').value = ''; this.form.submit();" />
<input type="button" id="btnDelete" runat="server" value="Delete" onclick="document.getElementById('hdnDelete').value = '1'; this.form.submit();" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
