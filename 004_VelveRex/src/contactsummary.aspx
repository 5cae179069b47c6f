<%@ Page Language="C#" Inherits="VelveRex.ContactSummary" %>
<html>
<head><title><%# hshSystemLabels["SysLabel3"] %></title></head>
<body>
<form id="Form1" runat="server">
<table id="summary">
<tr><td rowspan="8"><img id="imgContactPhoto" runat="server" alt="Photo" /></td>
<td id="fullName"><%# oContactDetails.Salutation %> <%# oContactDetails.FirstName %> <%# oContactDetails.MiddleName %> <%# oContactDetails.LastName %> <%# oContactDetails.Postnominals %></td></tr>
<tr><td id="jobTitle"><%# oBusinessDetails.JobTitle %></td></tr>
<tr><td id="organization"><%# String.IsNullOrEmpty(oContactDetails.OrganizationName) ? oBusinessDetails.Name1 : oContactDetails.OrganizationName %></td></tr>
<tr><td id="businessAddress"><%# oAddressDetails1.Address1 %> <%# oAddressDetails1.Address2 %> <%# oAddressDetails1.Address3 %> <%# oAddressDetails1.City %> <%# oAddressDetails1.Zip %></td></tr>
<tr><td id="businessPhone"><%# hshSystemLabels["SysLabel30"] %>: <%# oAddressDetails1.Telephone1 %> <%# hshSystemLabels["SysLabel32"] %>: <%# oAddressDetails1.Fax1 %></td></tr>
<tr><td id="businessEmail"><%# hshSystemLabels["SysLabel35"] %>: <a href="mailto:<%# oAddressDetails1.EmailAddress1 %>"><%# oAddressDetails1.EmailAddress1 %></a></td></tr>
<tr><td id="homeAddress"><%# oAddressDetails2.Address1 %> <%# oAddressDetails2.City %> <%# oAddressDetails2.Zip %> <%# oAddressDetails2.Telephone1 %></td></tr>
<tr><td id="birthday"><%# oContactDetails.Birthday.Year > 1 ? oDateFormat.DisplayShortFormat(oContactDetails.Birthday) : "" %></td></tr>
</table>
</form>
</body>
</html>
