<%@ Control Language="C#" Inherits="jalleVan.CustomOrganization1" %>
<%@ Register TagPrefix="vr" TagName="TimeBoxes" Src="~/TimeBoxes.ascx" %>
<script type="text/javascript">
function CmdCreateMember() {
    document.getElementById('<%# txtMemberID.ClientID %>').value = 'Auto';
}
</script>
<table>
<tr><td>Member No</td><td><input type="text" id="txtMemberID" runat="server" />
<button id="btnCreateMember" runat="server" type="button" onclick="CmdCreateMember();">Create Member</button></td></tr>
<tr><td>Date Joined</td><td><input type="text" id="txtDateJoined" runat="server" /></td></tr>
<tr><td>Date Suspended</td><td><input type="text" id="txtDateSuspended" runat="server" /></td></tr>
<tr><td>CITB No</td><td><input type="text" id="txtCITBNo" runat="server" /></td></tr>
<tr><td>Operational Postcodes</td><td><textarea id="txtPostcodes" runat="server"></textarea></td></tr>
<tr><td>Peak Hours</td><td><vr:TimeBoxes ID="tboxPeakStart" runat="server" /> to <vr:TimeBoxes ID="tboxPeakEnd" runat="server" /></td></tr>
<tr><td>Off-Peak Hours</td><td><vr:TimeBoxes ID="tboxOffPeakStart" runat="server" /> to <vr:TimeBoxes ID="tboxOffPeakEnd" runat="server" /></td></tr>
</table>
<h4>Types of Work</h4>
<table id="tblWorkType" runat="server"></table>
<%-- Declared by the code, which does not use them. --%>
<div hidden>
<input type="text" id="txtEcoLicense" runat="server" /><input type="text" id="txtMembershipID" runat="server" />
<input type="text" id="txtFuelCardNo" runat="server" /><input type="text" id="txtAccountNo" runat="server" />
<input type="text" id="txtRegoNo" runat="server" /><input type="text" id="txtSupplier" runat="server" />
<input type="text" id="txtServiceType" runat="server" /><input type="text" id="txtPhoneNo" runat="server" />
<input type="text" id="txtCustomerNo" runat="server" /><textarea id="txtFuelNotes" runat="server"></textarea>
<asp:DataGrid ID="dgPhones" runat="server" /><asp:DataGrid ID="dgFuelCard" runat="server" />
</div>
