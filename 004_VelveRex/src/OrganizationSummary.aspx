<%@ Page Language="C#" Inherits="VelveRex.OrganizationSummary" %>
<html>
<head><title><%# hshSystemLabels["SysLabel1"] %> summary</title></head>
<body>
<form id="Form1" runat="server">
<img id="imgOrganization" runat="server" alt="" />
<h2 id="lblName1"><%# oOrganizationDetails.Name1 %></h2>
<p id="lblName2"><%# oOrganizationDetails.Name2 %></p>
<p id="lblOrganizationAddress"><%# oOrganizationAddress.Address1 %> <%# oOrganizationAddress.Address2 %> <%# oOrganizationAddress.Address3 %>,
<%# oOrganizationAddress.City %> <%# oOrganizationAddress.StateName %> <%# oOrganizationAddress.Zip %> <%# oOrganizationAddress.CountryName %></p>
<table>
<tr><td><%# hshSystemLabels["SysLabel30"] %></td><td id="lblPhone"><%# oOrganizationAddress.Telephone1 %></td></tr>
<tr><td><%# hshSystemLabels["SysLabel32"] %></td><td id="lblFax"><%# oOrganizationAddress.Fax1 %></td></tr>
<tr><td><%# hshSystemLabels["SysLabel35"] %></td><td id="lblEmail"><%# oOrganizationAddress.EmailAddress1 %></td></tr>
<tr><td><%# hshSystemLabels["SysLabel33"] %></td><td id="lblWebSite"><%# oOrganizationAddress.WebSiteURL %></td></tr>
<tr><td>Account manager</td><td id="lblAccountManager"><%# oOrganizationDetails.AccountManager %></td></tr>
<tr><td>Scheduled maintenance</td><td id="lblScheduledMaintenance"><%# oOrganizationDetails.ScheduledMaintenance.Year > 1 ? oDateFormat.DisplayFormat(oOrganizationDetails.ScheduledMaintenance) : "" %></td></tr>
</table>
<p id="lblDescription"><%# oOrganizationDetails.Description %></p>
<h3>Primary <%# hshSystemLabels["SysLabel3"] %></h3>
<img id="imgContactPhoto" runat="server" alt="" />
<p id="lblContact"><%# oContactDetails.FirstName %> <%# oContactDetails.MiddleName %> <%# oContactDetails.LastName %></p>
<p id="lblContactAddress"><%# oContactAddress.Address1 %> <%# oContactAddress.City %> <%# oContactAddress.StateName %> <%# oContactAddress.Zip %>
<%# oContactAddress.Telephone1 %> <%# oContactAddress.EmailAddress1 %></p>
</form>
</body>
</html>
