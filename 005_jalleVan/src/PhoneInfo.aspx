<%@ Page Language="C#" Inherits="jalleVan.PhoneInfo" %>
<html>
<head><title>Phone Account</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnDelete" runat="server" />
<table>
<tr><td>Phone No</td><td><input type="text" id="txtPhoneNo" runat="server" /></td></tr>
<tr><td>Customer No</td><td><input type="text" id="txtCustomerNo" runat="server" /></td></tr>
<tr><td>Notes</td><td><textarea id="txtPhoneNotes" runat="server"></textarea></td></tr>
</table>
<input type="button" id="btnOK" runat="server" value="OK" onclick="document.getElementById('hdnDelete').value = ''; this.form.submit();" />
<input type="button" id="btnDelete" runat="server" value="Delete" onclick="document.getElementById('hdnDelete').value = '1'; this.form.submit();" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
