<%@ Control Language="C#" Inherits="jalleVan.OBTAFENCustomerLicences" %>
<input type="hidden" id="hdnFound" runat="server" />
<table>
<tr><td>Building</td><td><input type="text" id="txtBuilding" runat="server" /></td></tr>
<tr><td>Plumbing</td><td><input type="text" id="txtPlumbing" runat="server" /></td></tr>
<tr><td>Gas</td><td><input type="text" id="txtGas" runat="server" /></td></tr>
<tr><td>Electrical</td><td><input type="text" id="txtElectrical" runat="server" /></td></tr>
<tr><td>EcoSmart</td><td><input type="text" id="txtEcoSmart" runat="server" /></td></tr>
</table>
<%-- Declared by the code, which does not use them. --%>
<div hidden>
<input type="text" id="txtEcoLicense" runat="server" /><input type="text" id="txtMembershipID" runat="server" />
<input type="text" id="txtFuelCardNo" runat="server" /><input type="text" id="txtAccountNo" runat="server" />
<input type="text" id="txtRegoNo" runat="server" /><input type="text" id="txtSupplier" runat="server" />
<input type="text" id="txtServiceType" runat="server" /><input type="text" id="txtPhoneNo" runat="server" />
<input type="text" id="txtCustomerNo" runat="server" /><textarea id="txtFuelNotes" runat="server"></textarea>
<asp:DataGrid ID="dgPhones" runat="server" /><asp:DataGrid ID="dgFuelCard" runat="server" />
</div>
