<%@ Page Language="C#" Inherits="jalleVan.TrainingInfo" %>
<html>
<head><title>Training</title></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnContactID" runat="server" />
<input type="hidden" id="hdnCourseID" runat="server" />
<input type="hidden" id="hdnDelete" runat="server" />
<table>
<tr><td>Course</td><td><select id="selCourses" runat="server"></select></td></tr>
<tr><td>Date Attended</td><td><input type="text" id="txtDateAttended" runat="server" /></td></tr>
<tr><td>Date Completed</td><td><input type="text" id="txtDateCompleted" runat="server" /></td></tr>
<tr><td>License Expiry</td><td><input type="text" id="txtExpiryDate" runat="server" /></td></tr>
<tr><td>Certificate No</td><td><input type="text" id="txtCertificate" runat="server" /></td></tr>
<tr><td>Training Points</td><td><input type="text" id="txtTrainingPts" runat="server" /></td></tr>
<tr><td>Notes</td><td><textarea id="txtTrainingNotes" runat="server"></textarea></td></tr>
</table>
<input type="button" id="btnOK" runat="server" value="OK" onclick="document.getElementById('hdnDelete').value = ''; this.form.submit();" />
<input type="button" id="btnDelete" runat="server" value="Delete" onclick="document.getElementById('hdnDelete').value = '1'; this.form.submit();" />
<input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
</form>
</body>
</html>
