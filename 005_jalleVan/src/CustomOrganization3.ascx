<%@ Control Language="C#" Inherits="jalleVan.CustomOrganization3" %>
<%-- The control's code loads and saves nothing yet: its declared fields only. --%>
<div hidden>
<input type="text" id="txtEcoLicense" runat="server" /><input type="text" id="txtFuelCardNo" runat="server" />
<input type="text" id="txtAccountNo" runat="server" /><input type="text" id="txtRegoNo" runat="server" />
<input type="text" id="txtSupplier" runat="server" /><input type="text" id="txtServiceType" runat="server" />
<input type="text" id="txtPhoneNo" runat="server" /><input type="text" id="txtCustomerNo" runat="server" />
<input type="text" id="txtMembershipID" runat="server" /><textarea id="txtFuelNotes" runat="server"></textarea>
<asp:DataGrid ID="dgPhones" runat="server" /><asp:DataGrid ID="dgFuelCard" runat="server" />
</div>
