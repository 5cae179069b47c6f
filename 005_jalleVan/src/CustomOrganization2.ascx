<%@ Control Language="C#" Inherits="jalleVan.CustomOrganization2" %>
<script type="text/javascript">
function CmdShowPhoneInfo(strPhoneNo) {
    window.open('<%# ResolveUrl("PhoneInfo.aspx") %>?OrganizationID=<%# OrganizationID %>&PhoneNo=' + encodeURIComponent(strPhoneNo), 'PhoneInfo', 'width=450,height=350');
}
function CmdShowFuelCard(strRegoNo, strAccountNo, strCardNo) {
    window.open('<%# ResolveUrl("CRMFuelcard.aspx") %>?OrganizationID=<%# OrganizationID %>&RegoNo=' + encodeURIComponent(strRegoNo || '') + '&AccountNo=' + encodeURIComponent(strAccountNo || '') + '&CardNo=' + encodeURIComponent(strCardNo || ''), 'FuelCard', 'width=450,height=400');
}
</script>
<h4>Phone Deals</h4>
<asp:DataGrid ID="dgPhones" runat="server" AutoGenerateColumns="false" OnItemDataBound="BindContactPhones">
<Columns>
<asp:TemplateColumn />
<asp:BoundColumn DataField="PhoneNo" HeaderText="Phone No" />
<asp:BoundColumn DataField="CustomerNo" HeaderText="Customer No" />
</Columns>
</asp:DataGrid>
<h4>Fuel Cards</h4>
<asp:DataGrid ID="dgFuelCard" runat="server" AutoGenerateColumns="false" OnItemDataBound="BindFuelCards">
<Columns>
<asp:TemplateColumn />
<asp:BoundColumn DataField="CarRegoNo" HeaderText="Car Rego No" />
<asp:BoundColumn DataField="Supplier" HeaderText="Supplier" />
<asp:BoundColumn DataField="ServiceType" HeaderText="Service Type" />
<asp:BoundColumn DataField="AccountNo" HeaderText="Account No" />
<asp:BoundColumn DataField="FuelCardNo" HeaderText="Fuel Card No" />
</Columns>
</asp:DataGrid>
<%-- Declared by the code, which does not use them. --%>
<div hidden>
<input type="text" id="txtEcoLicense" runat="server" /><input type="text" id="txtMembershipID" runat="server" />
<input type="text" id="txtFuelCardNo" runat="server" /><input type="text" id="txtAccountNo" runat="server" />
<input type="text" id="txtRegoNo" runat="server" /><input type="text" id="txtSupplier" runat="server" />
<input type="text" id="txtServiceType" runat="server" /><input type="text" id="txtPhoneNo" runat="server" />
<input type="text" id="txtCustomerNo" runat="server" /><textarea id="txtFuelNotes" runat="server"></textarea>
</div>
