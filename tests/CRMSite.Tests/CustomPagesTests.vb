Imports System.Globalization
Imports System.Linq
Imports Xunit

''' <summary>
''' 005's custom controls inside Contact.aspx and Organization.aspx (EnableCustomControls is on in the test site)
''' and its pop-up pages in modules/jalleVan, over HTTP as a user would use them.
''' </summary>
<Collection("CRM site")>
Public Class CustomPagesTests
    ''' <summary>
    ''' Shared site fixture handed in by xUnit through the constructor; it provides the URL, the
    ''' connection string and browsers.
    ''' </summary>
    Private ReadOnly objSite As CRMSite

    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    ''' <summary>A new contact saved through Contact.aspx, with fields of its custom controls given as id, value, ...</summary>
    Private Function NewContact(ByVal objBrowser As Browser, ByVal strLastName As String, ByVal ParamArray strCustomFields() As String) As Guid
        ' The blank page is fetched first, because FieldName needs its field names to find the
        ' prefixed names of the custom controls.
        Dim objPage As WebPage = objBrowser.Get("Contact.aspx")
        Dim strPairs As New List(Of String) From {"txtFirstName", "Ann", "txtLastName", strLastName}
        ' Pairs are read two at a time. For
        ' {"txtCITBNo","CITB-4471","txtDateStarted","02/03/2024"}, intPair takes 0 and 2, and a
        ' trailing id without a value is skipped.
        For intPair As Integer = 0 To strCustomFields.Length - 2 Step 2
            ' Each short control id is turned into the full posted name before it is added next to
            ' its value.
            strPairs.AddRange({FieldName(objPage, strCustomFields(intPair)), strCustomFields(intPair + 1)})
        Next
        ' New Guid throws if hdnContactID is empty or not a GUID, so a failed save stops the test
        ' here.
        Return New Guid(objBrowser.PostBack(objPage, strPairs.ToArray()).Fields()("hdnContactID"))
    End Function

    Private Function NewOrganization(ByVal strName As String) As Guid
        Dim guidOrganizationID As Guid = Guid.NewGuid()
        ' Fewer columns are filled here than in ContactTests.AddOrganization; the passed Guid goes
        ' in as OrganizationID.
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, ToBeDeleted, DateEntered, LastUpdated) VALUES (@p0, @p1, 0, GETDATE(), GETDATE())", guidOrganizationID, strName)
        Return guidOrganizationID
    End Function

    ''' <summary>The posted name of a field of a control that the host page loaded (its name ends with $strID).</summary>
    Private Shared Function FieldName(ByVal objPage As WebPage, ByVal strID As String) As String
        ' Requiring "$" before the id stops a longer id that ends the same way from matching.
        ' First throws when no loaded control has the field.
        Return objPage.Fields().Keys.First(Function(strName) strName.EndsWith("$" & strID))
    End Function

    <Fact>
    Public Sub CustomContact1_SavedWithContactPage_StoresCITBNumber()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' A GUID in the last name keeps this contact unique across tests.
        Dim guidContactID As Guid = NewContact(objBrowser, "Citb-" & Guid.NewGuid().ToString("N"), "txtCITBNo", "CITB-4471", "txtDateStarted", "02/03/2024")
        Assert.Equal("CITB-4471", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT CITBNo FROM tbl_OBTAFENContactExtend WHERE ContactID = @p0", guidContactID)))
        ' "02/03/2024" is stored as 3 February, so the control reads dates month first.
        Assert.Equal(New Date(2024, 2, 3), CDate(StandIn.RunSql(objSite.ConnectionString, "SELECT DateStarted FROM tbl_OBTAFENContactExtend WHERE ContactID = @p0", guidContactID)))
        Dim objPage As WebPage = objBrowser.Get("Contact.aspx?ContactID=" & guidContactID.ToString())
        ' Reopening the contact shows the stored values back in the custom control's fields.
        Assert.Equal("CITB-4471", objPage.Fields()(FieldName(objPage, "txtCITBNo")))
        Assert.Equal("02/03/2024", objPage.Fields()(FieldName(objPage, "txtDateStarted")))
    End Sub

    <Fact>
    Public Sub PhoneInfo_AddEditDelete_ShowsInContactPhoneGrid()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim guidContactID As Guid = NewContact(objBrowser, "Phone-" & Guid.NewGuid().ToString("N"))
        Dim strPopup As String = "modules/jalleVan/PhoneInfo.aspx?ContactID=" & guidContactID.ToString() & "&PhoneNo="
        ' An empty PhoneNo opens the pop-up for a new phone. Saving answers with a script that
        ' closes the window.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get(strPopup), "txtPhoneNo", "0412 555 123", "txtCustomerNo", "CUST-77", "txtPhoneNotes", "Business plan")
        Assert.Contains("<script>window.close();</script>", objPage.Html)
        Dim strGrid As String = objBrowser.Get("Contact.aspx?ContactID=" & guidContactID.ToString()).Html
        Assert.Contains("<td>0412 555 123</td><td>CUST-77</td>", strGrid)
        ' The row's link passes the phone number to CmdShowPhoneInfo with its quotes HTML-encoded
        ' as &#39;.
        Assert.Contains("CmdShowPhoneInfo(&#39;0412 555 123&#39;);", strGrid)

        ' The phone number, URL-encoded, reopens that row. The page then marks a field readonly.
        objPage = objBrowser.Get(strPopup & "0412%20555%20123")
        Assert.Contains("readonly", objPage.Html)
        ' Posting the reopened page with a new customer number updates the row in place.
        objBrowser.PostBack(objPage, "txtCustomerNo", "CUST-88")
        Assert.Equal("CUST-88", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT CustomerNo FROM tbl_OBTAFENPhoneDeals WHERE ParentID = @p0 AND ParentTypeID = 2", guidContactID)))
        ' hdnDelete "1" removes the phone row, and none is left for the contact.
        objBrowser.PostBack(objBrowser.Get(strPopup & "0412%20555%20123"), "hdnDelete", "1")
        Assert.Equal(0, CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT COUNT(*) FROM tbl_OBTAFENPhoneDeals WHERE ParentID = @p0", guidContactID)))
    End Sub

    <Fact>
    Public Sub CourseAndTraining_Added_ShowInCustomContact2()
        Dim strCourse As String = "Course " & Guid.NewGuid().ToString("N")
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim guidContactID As Guid = NewContact(objBrowser, "Training-" & Guid.NewGuid().ToString("N"))
        ' The cost is typed with a currency sign and thousands separator and is stored as 1250.
        objBrowser.PostBack(objBrowser.Get("modules/jalleVan/OBTAFENCourseInfo.aspx"), "txtCourseName", strCourse, "txtCost", "$1,250.00", "txtStartDate", "03/01/2025", "txtEndDate", "03/05/2025")
        ' The course is found by its unique name, because its ID is assigned by the database.
        Dim intCourseID As Integer = CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT CourseID FROM tbl_OBTAFENCourses WHERE CourseName = @p0", strCourse))
        Assert.Equal(1250D, CDec(StandIn.RunSql(objSite.ConnectionString, "SELECT Cost FROM tbl_OBTAFENCourses WHERE CourseID = @p0", intCourseID)))

        objBrowser.PostBack(objBrowser.Get("modules/jalleVan/TrainingInfo.aspx?ContactID=" & guidContactID.ToString()), "selCourses", CStr(intCourseID), "txtDateAttended", "03/01/2025", "txtExpiryDate", "03/01/2027", "txtCertificate", "CERT-42", "txtTrainingPts", "12")
        Dim objPage As WebPage = objBrowser.Get("Contact.aspx?ContactID=" & guidContactID.ToString())
        ' strCourse holds only letters, digits and a space, so it is safe inside this regular
        ' expression. The empty span is the column between attended and expiry that the post left
        ' blank.
        Assert.Matches("<td>" & strCourse & "</td><td><span [^>]*>03/01/2025</span></td><td><span [^>]*></span></td><td><span [^>]*>03/01/2027</span></td><td>CERT-42</td><td>12</td>", objPage.Html)
        ' The row's edit links carry the course ID, both for the training entry and for the
        ' course.
        Assert.Contains("CmdEditTraining(" & intCourseID & ");", objPage.Html)
        Assert.Contains("CmdEditCourse(" & intCourseID & ");", objPage.Html)
    End Sub

    <Fact>
    Public Sub FuelCard_AddedToOrganization_ShowsInCustomOrganization2()
        Dim guidOrganizationID As Guid = NewOrganization("Fuel " & Guid.NewGuid().ToString("N"))
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strPopup As String = "modules/jalleVan/CRMFuelcard.aspx?OrganizationID=" & guidOrganizationID.ToString()
        ' The fuel card is added through the pop-up for an organization inserted directly
        ' beforehand.
        objBrowser.PostBack(objBrowser.Get(strPopup), "txtRegoNo", "ABC123", "txtAccountNo", "ACC9", "txtFuelCardNo", "FC5551", "txtSupplier", "Shell", "txtServiceType", "Diesel")
        Dim objPage As WebPage = objBrowser.Get("Organization.aspx?OrganizationID=" & guidOrganizationID.ToString())
        Assert.Contains("<td>ABC123</td><td>Shell</td><td>Diesel</td><td>ACC9</td><td>FC5551</td>", objPage.Html)

        ' The card is reopened by its three keys: registration, account and card number.
        objPage = objBrowser.Get(strPopup & "&RegoNo=ABC123&AccountNo=ACC9&CardNo=FC5551")
        Assert.Equal("Shell", objPage.Fields()("txtSupplier"))
        ' Changing the supplier updates the existing card row.
        objBrowser.PostBack(objPage, "txtSupplier", "BP")
        Assert.Equal("BP", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT Supplier FROM tbl_OBTAFENFuelCard WHERE OrganizationID = @p0", guidOrganizationID)))
    End Sub

    <Fact>
    Public Sub CustomOrganization1_SavedWithOrganizationPage_StoresMembershipAndWorkTypes()
        Dim guidOrganizationID As Guid = NewOrganization("Member " & Guid.NewGuid().ToString("N"))
        ' COALESCE makes the expected number 1 on an empty table, and max + 1 otherwise; "Auto"
        ' below should be given this number.
        Dim intNextMember As Integer = CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT COALESCE(MAX(MembershipID), 0) + 1 FROM tbl_OBTAFENOrganizationExtend"))
        Dim intPlumbing As Integer = CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT TypeOfWorkID FROM tbl_OBTAFENTypeOfWork WHERE TypeOfWork = 'Plumbing'"))
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim objPage As WebPage = objBrowser.Get("Organization.aspx?OrganizationID=" & guidOrganizationID.ToString())
        ' The checkbox's posted name reuses the control prefix of txtMemberID, e.g.
        ' "…$txtMemberID" becomes "…$chkWorkType_<id>".
        Dim strWorkType As String = FieldName(objPage, "txtMemberID").Replace("txtMemberID", "chkWorkType_" & intPlumbing)
        objPage = objBrowser.PostBack(objPage, FieldName(objPage, "txtMemberID"), "Auto", FieldName(objPage, "txtCITBNo"), "CITB-ORG-1", strWorkType, "on")
        Assert.Equal(intNextMember, CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT MembershipID FROM tbl_OBTAFENOrganizationExtend WHERE OrganizationID = @p0", guidOrganizationID)))
        Assert.Equal("CITB-ORG-1", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT CITBNo FROM tbl_OBTAFENOrganizationExtend WHERE OrganizationID = @p0", guidOrganizationID)))
        Assert.Equal(intPlumbing, CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT WorkTypeID FROM tbl_OBTAFENOrganizationWorkType WHERE OrganizationID = @p0", guidOrganizationID)))
        ' The returned page still holds the ticked work-type box.
        Assert.True(objPage.Fields().ContainsKey(strWorkType))
        Assert.Matches("<button [^>]*disabled", objPage.Html)
    End Sub

    <Fact>
    Public Sub LicenseNotification_ListsExpiredAndDueLicences_NotLaterOnes()
        Dim strName As String = "Licence" & Guid.NewGuid().ToString("N").Substring(0, 8)
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_OBTAFENCourses (CourseName) VALUES (@p0)", strName & " course")
        Dim intCourseID As Integer = CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT CourseID FROM tbl_OBTAFENCourses WHERE CourseName = @p0", strName & " course"))
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The three expiry dates are three months ago, one month ahead and six months ahead; the
        ' page must list the first two only.
        For Each objCase As Tuple(Of String, Date) In {Tuple.Create("Expired", Today.AddMonths(-3)), Tuple.Create("Due", Today.AddMonths(1)), Tuple.Create("Later", Today.AddMonths(6))}
            Dim guidContactID As Guid = NewContact(objBrowser, strName & objCase.Item1)
            ' The format is MM/dd/yyyy with an escaped slash and the invariant culture, so the
            ' slash stays literal whatever the server's culture.
            objBrowser.PostBack(objBrowser.Get("modules/jalleVan/TrainingInfo.aspx?ContactID=" & guidContactID.ToString()), "selCourses", CStr(intCourseID), "txtExpiryDate", objCase.Item2.ToString("MM\/dd\/yyyy", CultureInfo.InvariantCulture))
        Next
        Dim strHtml As String = objBrowser.Get("modules/jalleVan/LicenseNotification.aspx").Html
        ' NewContact always uses first name "Ann", so the listed name is "Ann " plus the last
        ' name.
        Assert.Contains("<td>Ann " & strName & "Expired</td><td>" & strName & " course</td>", strHtml)
        Assert.Contains("<td>Ann " & strName & "Due</td>", strHtml)
        Assert.DoesNotContain(strName & "Later", strHtml)
    End Sub

    <Fact>
    Public Sub EndorsementInfo_AddsCatalogueEntryAndContactEndorsement_WithoutContactGoesToDenied()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim objPage As WebPage = objBrowser.Get("modules/jalleVan/EndorsementInfo.aspx")
        ' Without a ContactID, the pop-up redirects (302) instead of showing.
        Assert.Equal(302, objPage.Status)
        ' Location is resolved against the site URL, so a relative or absolute redirect both give
        ' the path /denied.aspx.
        Assert.Equal("/denied.aspx", New Uri(New Uri(objSite.Url), objPage.Location).AbsolutePath)
        Assert.Contains("Permission Denied", objBrowser.Get(objPage.Location).Html)

        Dim strEndorsement As String = "Endorsement " & Guid.NewGuid().ToString("N")
        Dim guidContactID As Guid = NewContact(objBrowser, "Endorsed-" & Guid.NewGuid().ToString("N"))
        Dim strPopup As String = "modules/jalleVan/EndorsementInfo.aspx?ContactID=" & guidContactID.ToString()
        ' hdnAdd "1" only adds the endorsement to the catalogue. The page stays open and now
        ' offers it as an option.
        objPage = objBrowser.PostBack(objBrowser.Get(strPopup), "hdnAdd", "1", "txtEndorsementName", strEndorsement, "txtDescription", "Entry permit")
        Dim intEndorsementID As Integer = CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT EndorsementID FROM tbl_OBTAFENEndorsements WHERE Endorsement = @p0", strEndorsement))
        Assert.Contains("<option value=""" & intEndorsementID & """>" & strEndorsement & "</option>", objPage.Html)
        Assert.DoesNotContain("<script>window.close();</script>", objPage.Html)

        ' Choosing the new endorsement with licence details saves it for the contact and closes
        ' the window.
        objPage = objBrowser.PostBack(objBrowser.Get(strPopup), "selEndorsements", CStr(intEndorsementID), "txtLicenseNo", "LIC-1", "txtNotes", "Current")
        Assert.Contains("<script>window.close();</script>", objPage.Html)
        Assert.Contains("<td>" & strEndorsement & "</td><td>LIC-1</td><td>Current</td>", objBrowser.Get("Contact.aspx?ContactID=" & guidContactID.ToString()).Html)
    End Sub

    <Fact>
    Public Sub ModalForm_ShowsTheFormInAFrameWithItsTitleAndSize()
        ' The browser is opened without a user name. The query string gives the framed page, the
        ' title ("+" becomes a space) and the width.
        Dim strHtml As String = objSite.Browser().Get("modules/jalleVan/ModalForm.aspx?FormURL=PhoneInfo.aspx&PageTitle=Phone+Account&Width=400").Html
        Assert.Contains("<title>Phone Account</title>", strHtml)
        Assert.Contains("<iframe src=""PhoneInfo.aspx"" width=""400"" height=""100%"">", strHtml)
    End Sub
End Class
