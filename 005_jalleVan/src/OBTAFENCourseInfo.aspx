<%@ Page Language="C#" Inherits="jalleVan.CourseInfo" %>
<html>
<head><title>Course</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnCourseID" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<table>
<tr><td>Course Name</td><td><input type="text" id="txtCourseName" runat="server" /></td></tr>
<tr><td>Organization</td><td><select id="selOrganization" runat="server"></select></td></tr>
<tr><td>Cost</td><td><input type="text" id="txtCost" runat="server" /></td></tr>
<tr><td>Start Date</td><td><input type="text" id="txtStartDate" runat="server" /></td></tr>
<tr><td>End Date</td><td><input type="text" id="txtEndDate" runat="server" /></td></tr>
<tr><td>Notes</td><td><textarea id="txtCourseNotes" runat="server"></textarea></td></tr>
</table>
<input type="button" id="btnOK" runat="server" value="OK" onclick="document.getElementById('hdnDelete').value = ''; this.form.submit();" />
<input type="button" id="btnDelete" runat="server" value="Delete" onclick="document.getElementById('hdnDelete').value = '1'; this.form.submit();" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
