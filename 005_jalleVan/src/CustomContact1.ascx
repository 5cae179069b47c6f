<%@ Control Language="C#" Inherits="jalleVan.CustomContact1" %>
<script type="text/javascript">
function CmdShowPhoneInfo(strPhoneNo) {
    window.open('<%# ResolveUrl("PhoneInfo.aspx") %>?ContactID=<%# ContactID %>&PhoneNo=' + encodeURIComponent(strPhoneNo), 'PhoneInfo', 'width=450,height=350');
}
</script>
<table>
<tr><td>Date Started</td><td><input type="text" id="txtDateStarted" runat="server" /></td></tr>
<tr><td>Date Resigned</td><td><input type="text" id="txtDateResigned" runat="server" /></td></tr>
<tr><td>CITB No</td><td><input type="text" id="txtCITBNo" runat="server" /></td></tr>
</table>
<h4>Phone Deals</h4>
<asp:DataGrid ID="dgPhones" runat="server" AutoGenerateColumns="false" OnItemDataBound="BindContactPhones">
<Columns>
<asp:TemplateColumn />
<asp:BoundColumn DataField="PhoneNo" HeaderText="Phone No" />
<asp:BoundColumn DataField="CustomerNo" HeaderText="Customer No" />
</Columns>
</asp:DataGrid>
<%-- Declared by the code, which does not use them. --%>
<div hidden>
<input type="text" id="txtRegoNo" runat="server" /><input type="text" id="txtCustomerNo" runat="server" />
<input type="text" id="txtAccountNo" runat="server" /><input type="text" id="txtServiceType" runat="server" />
<input type="text" id="txtFuelCardNo" runat="server" /><textarea id="txtFuelNotes" runat="server"></textarea>
<input type="text" id="txtEcoLicense" runat="server" /><input type="text" id="txtPhoneNo" runat="server" />
<input type="text" id="txtLicenseNo" runat="server" /><input type="text" id="txtSupplier" runat="server" />
<button id="btnCreateMember" runat="server" type="button"></button><img id="IMG1" runat="server" alt="" />
<asp:DataGrid ID="dgFuelCard" runat="server" />
</div>
