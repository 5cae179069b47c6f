Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The contact pages over HTTP (004), on contacts entered through Contact.aspx: the contact and its summary, the
''' lock, the contact list (search, letter, pages, sorting, archive, removal from an organization, invitations),
''' notes, a second organization, the photo, the contact picker and the classifications.
''' </summary>
<Collection("CRM site")>
Public Class ContactTests
    ''' <summary>
    ''' Shared site fixture that xUnit hands in through the constructor; every test reaches the
    ''' site's pages, its URL and its connection string through it.
    ''' </summary>
    Private ReadOnly objSite As CRMSite
    ''' <summary>A last name no other test uses, so that the letter filter (AFilter) shows this test's contacts only.</summary>
    Private ReadOnly strTag As String = "Zq" & Regex.Replace(Guid.NewGuid().ToString("N").Substring(0, 8), "\d", Function(m) ChrW(AscW("g"c) + CInt(m.Value)).ToString())

    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    <Fact>
    Public Sub Contact_AddWithAddressAndOrganization_ReadsBackOnContactAndSummary()
        ' Each test signs in with its own browser as admin, so the lock test's second user
        ' ("user") is really a different session.
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The organization is inserted straight into the database, and the contact is then linked
        ' to it by posting its ID in hdnOrganizationID.
        Dim strOrganizationID As String = AddOrganization(strTag & " Freight")
        ' Fields go in as name/value pairs. The birthday is written month first and is read back
        ' as the same text. hdnCategoryList "1,1" gives the contact primary category 1, which the
        ' Classifications check below finds as "Customer".
        Dim strContactID As String = AddContact(objBrowser, "txtFirstName", "Ada", "txtLastName", strTag, "txtBStreet1", "12 Wharf Road",
            "txtBCity", "Balmain", "txtBPhone1", "02 9555 0101", "hdnOrganizationID", strOrganizationID, "txtJobTitle", "Logistics Manager",
            "txtBirthday", "03/25/1970", "hdnCategoryList", "1,1")

        ' The edit page shows the linked organization by name in hdnOrganization, while the form
        ' posted only its ID in hdnOrganizationID.
        Dim objFields As Dictionary(Of String, String) = objBrowser.Get("Contact.aspx?ContactID=" & strContactID).Fields()
        ' The seven expected values are compared as one array, so a failure shows every field at
        ' once rather than stopping at the first mismatch.
        Assert.Equal({"Ada", strTag, "12 Wharf Road", "Balmain", "Logistics Manager", strTag & " Freight", "03/25/1970"},
            {objFields("txtFirstName"), objFields("txtLastName"), objFields("txtBStreet1"), objFields("txtBCity"), objFields("txtJobTitle"), objFields("hdnOrganization"), objFields("txtBirthday")})

        Dim objSummary As WebPage = objBrowser.Get("contactsummary.aspx?ContactID=" & strContactID)
        ' The summary's markup breaks lines between parts of the name, so runs of whitespace are
        ' collapsed to one space before comparing "first last".
        Assert.Equal("Ada " & strTag, Regex.Replace(objSummary.Text("fullName"), "\s+", " "))
        Assert.Equal(strTag & " Freight", objSummary.Text("organization"))
        ' Street and city come from separate elements inside businessAddress; collapsing
        ' whitespace turns them into "12 Wharf Road Balmain".
        Assert.Equal("12 Wharf Road Balmain", Regex.Replace(objSummary.Text("businessAddress"), "\s+", " "))
        Assert.Contains("Customer", objBrowser.Get("Classifications.aspx?ContactID=" & strContactID).Text("dgClassifications"))
    End Sub

    <Fact>
    Public Sub Contact_SecondaryCategoryFilledFromTheService_ShownOnClassifications()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim objPage As WebPage = objBrowser.Get("Contact.aspx")
        ' As the page's script does when primary category 1 (Customer) is picked: categories.js asks the service for the
        ' parent type that selCategory1's change names, and the answer fills selCategory2.
        Dim strParentTypeID As String = Regex.Match(objPage.Html, "onchange=""FillSecondaryCategories\(this, [^,]+, (\d+),").Groups(1).Value
        ' The service URL is not written out here. It is taken from the open('GET', …) call in
        ' categories.js, whose two quoted pieces wrap the primary category and the parent type ID.
        Dim objRequest As Match = Regex.Match(objBrowser.Get("categories.js").Html, "open\('GET', '([^']+)' \+ selCategory1\.value \+ '([^']+)' \+ intParentTypeID\)")
        ' The URL is built as piece 1 + "1" (Customer) + piece 2 + the parent type. A plain
        ' WebClient sends no login cookie, and the answer is parsed as XML.
        Dim objAnswer As XDocument = XDocument.Parse(New WebClient().DownloadString(objSite.Url & objRequest.Groups(1).Value & "1" & objRequest.Groups(2).Value & strParentTypeID))
        ' Single throws unless exactly one Table row names "Former", so a missing or doubled
        ' secondary category fails the test here.
        Dim strSecondaryID As String = objAnswer.Descendants("Table").Single(Function(t) t.Element("SecondaryCategory").Value = "Former").Element("SecondaryCategoryID").Value

        ' Posting the blank form saves a new contact. hdnCategoryList carries the same
        ' "primary,secondary" pair as the selects, and the returned page holds the new
        ' hdnContactID.
        objPage = objBrowser.PostBack(objPage, "txtFirstName", "Ivy", "txtLastName", strTag, "selCategory1", "1", "selCategory2", strSecondaryID, "hdnCategoryList", "1," & strSecondaryID)
        ' After whitespace is collapsed, the grid's text must end in the header's last column
        ' followed by "1 Customer Former".
        Assert.EndsWith("Sub-Category 1 Customer Former", Regex.Replace(objBrowser.Get("Classifications.aspx?ContactID=" & objPage.Fields()("hdnContactID")).Text("dgClassifications"), "\s+", " "))
    End Sub

    <Fact>
    Public Sub Contact_EditAndClose_SavesAndReleasesLockThatMadeItReadOnlyForOthers()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' A unique last name (strTag) keeps this contact apart from the contacts of other tests.
        Dim strContactID As String = AddContact(objBrowser, "txtFirstName", "Bo", "txtLastName", strTag, "txtBCity", "Leichhardt")
        ' Opening the contact takes its lock for admin. objPage is kept so that the later
        ' postbacks post this form.
        Dim objPage As WebPage = objBrowser.Get("Contact.aspx?ContactID=" & strContactID)
        ' While admin holds the lock, the same contact opens read-only for a second user.
        Assert.Contains("var intReadonly = 1;", objSite.Browser("user", "user").Get("Contact.aspx?ContactID=" & strContactID).Html)
        ' Its holder opens it again to edit.
        Assert.Contains("var intReadonly = 0;", objBrowser.Get("Contact.aspx?ContactID=" & strContactID).Html)

        ' The business fields (txtB…) are saved as address number 1 of the contact, which is why
        ' the query filters on AddressNumber = 1.
        objPage = objBrowser.PostBack(objPage, "txtBCity", "Glebe")
        Assert.Equal("Glebe", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT City FROM tbl_VCRMAddresses WHERE ParentID = @p0 AND AddressNumber = 1", strContactID)))
        ' hdnClose "1" makes the page save and leave, and it answers with a redirect whose
        ' Location is checked next.
        objPage = objBrowser.PostBack(objPage, "hdnClose", "1")
        ' Only the last path segment is compared, so the check holds whether Location is absolute
        ' or relative.
        Assert.Equal("close.htm", objPage.Location.Substring(objPage.Location.LastIndexOf("/") + 1))
        ' The page it lands on closes the window: served whole (its script cut short, it left the window open).
        Assert.Contains("window.close();</script>", objBrowser.Get("close.htm").Html)
        ' After the close, the second user gets an editable page, which shows the lock was
        ' released.
        Assert.Contains("var intReadonly = 0;", objSite.Browser("user", "user").Get("Contact.aspx?ContactID=" & strContactID).Html)
    End Sub

    <Fact>
    Public Sub ContactList_SearchAndLetter_FindTheContact()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The city is also made unique (tag + "ville"), so the keyword search below can match this
        ' contact only.
        AddContact(objBrowser, "txtFirstName", "Cy", "txtLastName", strTag, "txtBCity", strTag & "ville")

        ' The letter filter given the whole tag lists exactly this one contact, shown as "Last,
        ' First".
        Assert.Equal({strTag & ", Cy"}, Names(objBrowser.Get("ContactList.aspx?AFilter=" & strTag)))
        ' The search page's form posts to ContactList.aspx, which is why the test can post the
        ' search fields straight to the list.
        Assert.Contains("action=""ContactList.aspx""", objBrowser.Get("Search.aspx?ParentTypeID=2").Html)
        ' These are the hidden fields the search form sends. The keyword is the unique city, and
        ' the dates and categories stay empty so that only the keyword narrows the list.
        Dim objSearch As New Dictionary(Of String, String) From {{"hdnKeywords", strTag & "ville"}, {"hdnUsing", "0"}, {"hdnSearchWithin", "0"},
            {"hdnDateField", "0"}, {"hdnSDate", ""}, {"hdnEDate", ""}, {"hdnCategory1", ""}, {"hdnCategory2", ""}}
        Assert.Equal({strTag & ", Cy"}, Names(objBrowser.Post("ContactList.aspx", objSearch)))
    End Sub

    <Fact>
    Public Sub ContactList_TwentyOneContacts_TwoPagesAndSortedBothWays()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The same blank form page is posted again and again. It carries no hdnContactID, so each
        ' postback saves a new contact.
        Dim objForm As WebPage = objBrowser.Get("Contact.aspx")
        For intContact As Integer = 0 To 20
            ' Suffix letters run from 'a' (0) to 'u' (20), so the 21 last names sort in the order
            ' they were added.
            objBrowser.PostBack(objForm, "txtFirstName", "Pat", "txtLastName", strTag & ChrW(AscW("a"c) + intContact))
        Next

        Dim objPage As WebPage = objBrowser.Get("ContactList.aspx?AFilter=" & strTag)
        ' 21 records on 2 pages. The next check finds a single contact on page 2, which puts 20 on
        ' page 1.
        Assert.Equal({"21", "2"}, {objPage.Text("lblNumRecords"), objPage.Text("lblNumPages")})
        Assert.Equal(strTag & "a, Pat", Names(objPage).First())
        ' hdnDir "1" moves on to the next page, which holds only the 21st contact, tag + "u".
        objPage = objBrowser.PostBack(objPage, "hdnDir", "1")
        Assert.Equal({strTag & "u, Pat"}, Names(objPage))
        ' hdnSortBy "-1" together with page 1 reverses the order, so tag + "u" comes first.
        objPage = objBrowser.PostBack(objPage, "hdnSortBy", "-1", "txtPageNum", "1")
        Assert.Equal(strTag & "u, Pat", Names(objPage).First())
    End Sub

    <Fact>
    Public Sub ContactList_ArchiveAndRemoveFromOrganization_MarkAndUnlinkTheContact()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strOrganizationID As String = AddOrganization(strTag & " Club")
        Dim strContactID As String = AddContact(objBrowser, "txtFirstName", "Di", "txtLastName", strTag, "hdnOrganizationID", strOrganizationID)

        ' Show-archive is switched on before the archive action is posted.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("ContactList.aspx?AFilter=" & strTag), "chkShowArchive", "on")
        ' With a single contact listed, the row checkbox dgContacts$ctl01$chkDelete belongs to it.
        ' hdnDelete "1" submits the action.
        objBrowser.PostBack(objPage, "dgContacts$ctl01$chkDelete", "on", "hdnDelete", "1")
        ' In the main list, this action does not delete the row; it sets ToBeDeleted on the
        ' contact.
        Assert.True(CBool(StandIn.RunSql(objSite.ConnectionString, "SELECT ToBeDeleted FROM tbl_VCRMContact WHERE ContactID = @p0", strContactID)))
        ' The default list, without show-archive, no longer lists the archived contact.
        Assert.Empty(Names(objBrowser.Get("ContactList.aspx?AFilter=" & strTag)))

        ' The list filtered by organization still shows the archived contact, because it is still
        ' linked there.
        objPage = objBrowser.Get("ContactList.aspx?OrganizationID=" & strOrganizationID)
        Assert.Equal({strTag & ", Di"}, Names(objPage))
        ' In the organization's list, the same checkbox and hdnDelete remove the contact from the
        ' organization; the link rows drop to zero.
        objBrowser.PostBack(objPage, "dgContacts$ctl01$chkDelete", "on", "hdnDelete", "1")
        Assert.Equal(0, CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT COUNT(*) FROM tbl_VCRMContactOrganization WHERE ContactID = @p0", strContactID)))
    End Sub

    <Fact>
    Public Sub ContactList_InviteToFunction_AddsCorrespondenceAndInvitation()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The function is inserted directly with a new GUID, so the test knows its ID without
        ' reading it back.
        Dim strFunctionID As String = Guid.NewGuid().ToString()
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMFunction (FunctionID, FunctionName, ToBeDeleted, OwningGroupID, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated) VALUES (@p0, @p1, 0, 1, 1, 1, GETDATE(), GETDATE())", strFunctionID, strTag & " Gala")
        Dim strContactID As String = AddContact(objBrowser, "txtFirstName", "Ed", "txtLastName", strTag)

        ' Ticking the invite box of the only row, with hdnFunctionID set, invites the contact to
        ' this function.
        objBrowser.PostBack(objBrowser.Get("ContactList.aspx?AFilter=" & strTag), "dgContacts$ctl01$chkInvite", "on", "hdnFunctionID", strFunctionID)
        ' The correspondence is found by function (as ParentID), contact and subject "Invitation -
        ' <function name>". If no row matches, ToString on Nothing throws and the test fails.
        Dim strCorrespondenceID As String = StandIn.RunSql(objSite.ConnectionString, "SELECT CorrespondenceID FROM tbl_VCRMCorrespondence WHERE ParentID = @p0 AND ContactID = @p1 AND Subject = @p2", strFunctionID, strContactID, "Invitation - " & strTag & " Gala").ToString()
        ' The invitation row must point to that same correspondence.
        Assert.Equal(strCorrespondenceID, StandIn.RunSql(objSite.ConnectionString, "SELECT CorrespondenceID FROM tbl_VCRMInvitation WHERE FunctionID = @p0", strFunctionID).ToString())
    End Sub

    <Fact>
    Public Sub NewNote_AddThenEdit_OneNoteOfTheContact()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strContactID As String = AddContact(objBrowser, "txtFirstName", "Flo", "txtLastName", strTag)
        Dim strUrl As String = "NewNote.aspx?ParentTypeID=2&ParentID=" & strContactID
        ' hdnSave "1" saves the new note, and the returned page carries its hdnNoteID.
        Dim strNoteID As String = objBrowser.PostBack(objBrowser.Get(strUrl), "txtSubject", "Called", "txtMessage", "Wants a quote", "hdnSave", "1").Fields()("hdnNoteID")

        Dim objPage As WebPage = objBrowser.Get(strUrl & "&NoteID=" & strNoteID)
        ' Opening with NoteID switches the title to edit mode. The message is trimmed because the
        ' textarea's text can come back with surrounding whitespace.
        Assert.Equal({"Edit Contact Note", "Called", "Wants a quote"}, {objPage.Text("pageTitle"), objPage.Fields()("txtSubject"), objPage.Fields()("txtMessage").Trim()})
        ' hdnSave "2" saves the edit and answers with a redirect (302) rather than a page.
        Assert.Equal(302, objBrowser.PostBack(objPage, "txtSubject", "Quote sent", "hdnSave", "2").Status)
        ' The edit changes the existing note rather than adding one, so the contact's note now
        ' reads "Quote sent".
        Assert.Equal("Quote sent", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT Subject FROM tbl_VCRMNotes WHERE ParentID = @p0 AND ParentTypeID = 2", strContactID)))
    End Sub

    <Fact>
    Public Sub NewOrganization_SecondOrganization_LinkedWithItsAddressAndEditable()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The first organization is linked through Contact.aspx itself; the second is added
        ' through NewOrganization.aspx below.
        Dim strContactID As String = AddContact(objBrowser, "txtFirstName", "Gus", "txtLastName", strTag, "hdnOrganizationID", AddOrganization(strTag & " One"))
        Dim strSecondID As String = AddOrganization(strTag & " Two")

        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("NewOrganization.aspx?ContactID=" & strContactID), "hdnOrganizationID", strSecondID,
            "hdnOrganization", strTag & " Two", "txtJobTitle", "Treasurer", "txtStreet1", "1 Bay Street", "hdnSave", "1")
        ' The page numbers the new link 2, after the organization linked on Contact.aspx.
        Assert.Equal("2", objPage.Fields()("hdnOrganizationNumber"))
        ' The second organization's address is stored in tbl_VCRMAddresses and reached through the
        ' AddressID on its link row.
        Assert.Equal("1 Bay Street", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT Address1 FROM tbl_VCRMAddresses INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.AddressID = tbl_VCRMAddresses.AddressID WHERE ContactID = @p0 AND OrganizationID = @p1", strContactID, strSecondID)))

        ' OrganizationNumber=2 reopens that link in edit mode with its job title and organization
        ' ID.
        objPage = objBrowser.Get("NewOrganization.aspx?ContactID=" & strContactID & "&OrganizationNumber=2")
        Assert.Equal({"Edit Organization", "Treasurer", strSecondID}, {objPage.Text("pageTitle"), objPage.Fields()("txtJobTitle"), objPage.Fields()("hdnOrganizationID")})
        ' The contact picker's option shows the first organization in brackets after the name.
        Dim strOptions As String = objBrowser.Get("ContactSelection.aspx?TypeID=2&ContactID=" & strContactID & "&updateField=txtTo").Text("selContacts")
        Assert.Equal(strTag & ", Gus (" & strTag & " One)", Regex.Replace(strOptions, "\s+", " "))
    End Sub

    <Fact>
    Public Sub ContactPhoto_Uploaded_StreamedShrunkToTheWidthAsked()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strContactID As String = AddContact(objBrowser, "txtFirstName", "Hal", "txtLastName", strTag)
        ' a 200 x 100 PNG
        Dim bytPhoto As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAMgAAABkCAIAAABM5OhcAAAAzElEQVR42u3SMQ0AAAgEsZeCVKQhDRMMDE2q4HKpHjgXCTAWxsJYYCyMhbHAWBgLY4GxMBbGAmNhLIwFxsJYGAuMhbEwFhgLY2EsMBbGwlhgLIyFscBYGAtjgbEwFsYCY2EsjAXGwlgYC4yFsTAWGAtjYSwwFsbCWGAsjIWxwFgYC2OBsTAWxgJjYSyMBcbCWBgLjIWxMBYYC2NhLDAWxsJYYCyMhbHAWBgLY4GxMBbGAmNhLIyFsVTAWBgLY4GxMBbGAmNhLIwFxuK3BW12ckZl9hCqAAAAAElFTkSuQmCC")

        ' The file is posted through the photo field of the contact's own form, with a full
        ' client-side path as its file name.
        objBrowser.PostFile(objBrowser.Get("Contact.aspx?ContactID=" & strContactID), "filPhoto", "C:\photos\hal.png", "image/png", bytPhoto)

        ' Only "hal.png" is stored; the directory part of the posted path is dropped.
        Assert.Equal("hal.png", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT ImageFileName1 FROM tbl_VCRMContactPhoto WHERE ContactID = @p0", strContactID)))
        ' Without iWidth, the photo is served byte for byte as uploaded.
        Assert.Equal(bytPhoto, New WebClient().DownloadData(objSite.Url & "GetContactPhoto.aspx?ContactID=" & strContactID))
        ' The summary page asks for the photo at width 170.
        Assert.Contains("src=""GetContactPhoto.aspx?ContactID=" & strContactID & "&iWidth=170""", objBrowser.Get("contactsummary.aspx?ContactID=" & strContactID).Html)
        ' At iWidth 50, the 200 x 100 image keeps its aspect ratio: 100 × 50 / 200 gives a height
        ' of 25, checked in the PNG header below.
        Dim bytShrunk As Byte() = New WebClient().DownloadData(objSite.Url & "GetContactPhoto.aspx?ContactID=" & strContactID & "&iWidth=50")
        ' a PNG's header gives its width and height (big-endian) at bytes 16 and 20
        Assert.Equal({50, 25}, {bytShrunk(18) * 256 + bytShrunk(19), bytShrunk(22) * 256 + bytShrunk(23)})
    End Sub

    ''' <summary>An organization as Organization.aspx stores it; gives back its OrganizationID.</summary>
    Private Function AddOrganization(ByVal strName As String) As String
        ' The ID is made here, so the caller gets it without a lookup after the insert.
        Dim strOrganizationID As String = Guid.NewGuid().ToString()
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, Name2, ToBeDeleted, OwningGroupID, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated) VALUES (@p0, @p1, '', 0, 1, 1, 1, GETDATE(), GETDATE())", strOrganizationID, strName)
        Return strOrganizationID
    End Function

    ''' <summary>Enters a new contact on Contact.aspx with these fields (name/value pairs); gives back its ContactID.</summary>
    Private Function AddContact(ByVal objBrowser As Browser, ByVal ParamArray strPairs() As String) As String
        ' Posting the blank Contact.aspx form saves a new contact, and the answer page carries its
        ' ID in hdnContactID.
        Return objBrowser.PostBack(objBrowser.Get("Contact.aspx"), strPairs).Fields()("hdnContactID")
    End Function

    ''' <summary>The full names in the contact list's rows, top to bottom (the list ends a name without a middle name in a space).</summary>
    Private Shared Function Names(ByVal objPage As WebPage) As String()
        ' Rows are found by their label ids ending in _lblFullName_<n>. Names are HTML-decoded,
        ' trailing spaces are trimmed, and Distinct drops a name that appears twice.
        Return Regex.Matches(objPage.Html, "_lblFullName_\d+"">([^<]*)<").Cast(Of Match)().Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value).Trim()).Distinct().ToArray()
    End Function
End Class
