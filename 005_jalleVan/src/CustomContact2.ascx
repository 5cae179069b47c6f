<%@ Control Language="C#" Inherits="jalleVan.CustomContact2" %>
<script type="text/javascript">
function CmdEditCourse(strCourseID) {
    window.open('<%# ResolveUrl("OBTAFENCourseInfo.aspx") %>?CourseID=' + strCourseID, 'CourseInfo', 'width=450,height=400');
}
function CmdEditTraining(strCourseID) {
    window.open('<%# ResolveUrl("TrainingInfo.aspx") %>?ContactID=<%# ContactID %>&CourseID=' + strCourseID, 'TrainingInfo', 'width=450,height=400');
}
function CmdEditEndorsement(strEndorsementID) {
    window.open('<%# ResolveUrl("EndorsementInfo.aspx") %>?ContactID=<%# ContactID %>&EndorsementID=' + strEndorsementID, 'EndorsementInfo', 'width=450,height=450');
}
</script>
<p>CITB No: <asp:Label ID="lblCITBNo" runat="server" /></p>
<h4>Training</h4>
<asp:DataGrid ID="dgTraining" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bind_CourseTraining">
<Columns>
<asp:TemplateColumn />
<asp:BoundColumn DataField="CourseName" HeaderText="Course" />
<asp:TemplateColumn HeaderText="Date Attended"><ItemTemplate><asp:Label ID="lblDateAttended" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Date Completed"><ItemTemplate><asp:Label ID="lblDateCompleted" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="License Expiry"><ItemTemplate><asp:Label ID="lblLicenseExpiry" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="CertificateNo" HeaderText="Certificate No" />
<asp:BoundColumn DataField="TrainingPoints" HeaderText="Training Points" />
</Columns>
</asp:DataGrid>
<h4>Endorsements</h4>
<asp:DataGrid ID="dgEndorsements" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bind_Endorsements">
<Columns>
<asp:TemplateColumn />
<asp:BoundColumn DataField="Endorsement" HeaderText="Endorsement" />
<asp:BoundColumn DataField="LicenseNo" HeaderText="License No" />
<asp:BoundColumn DataField="Notes" HeaderText="Notes" />
</Columns>
</asp:DataGrid>
<h4>Courses</h4>
<asp:DataGrid ID="dgCourses" runat="server" AutoGenerateColumns="false" OnItemDataBound="Bind_Courses">
<Columns>
<asp:TemplateColumn />
<asp:BoundColumn DataField="CourseName" HeaderText="Course" />
<asp:BoundColumn DataField="Organization" HeaderText="Organization" />
<asp:BoundColumn DataField="Cost" HeaderText="Cost" DataFormatString="{0:N2}" />
<asp:BoundColumn DataField="StartDate" HeaderText="Start Date" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="EndDate" HeaderText="End Date" DataFormatString="{0:d}" />
</Columns>
</asp:DataGrid>
<%-- Declared by the code, which does not use them. --%>
<div hidden>
<select id="selCourses" runat="server"></select><select id="selOrganization" runat="server"></select>
<input type="text" id="txtCourseName" runat="server" /><input type="text" id="txtCost" runat="server" />
<input type="text" id="txtStartDate" runat="server" /><input type="text" id="txtEndDate" runat="server" />
<textarea id="txtCourseNotes" runat="server"></textarea>
<input type="hidden" id="hdnTrainingAct" runat="server" /><input type="hidden" id="hdnTrainingCourseID" runat="server" />
<input type="button" id="btnSaveCourse" runat="server" /><input type="button" id="btnAddTraining" runat="server" />
<input type="button" id="btnAddEndorsement" runat="server" />
</div>
