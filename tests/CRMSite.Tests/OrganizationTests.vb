Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The organization pages over HTTP (004), logged on: Organization.aspx (add, read back, edit, lock), its summary,
''' extra addresses (NewAddress, MoreAddresses), scheduled maintenance, unlock_record, the picker and the properties.
''' </summary>
<Collection("CRM site")>
Public Class OrganizationTests
    ''' <summary>
    ''' The tests use the shared site for their logons and for the connection string their checking
    ''' SQL runs on.
    ''' </summary>
    Private ReadOnly objSite As CRMSite

    ''' <summary>
    ''' Each test gets the shared site through this constructor.
    ''' </summary>
    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    ''' <summary>Saves a new organization through Organization.aspx as the browser's user; gives its OrganizationID.</summary>
    Private Function AddOrganization(ByVal objBrowser As Browser, ByVal strName As String, ByVal ParamArray strPairs() As String) As String
        ' The GET comes first so the postback carries the blank form's own state and defaults.
        Dim objPage As WebPage = objBrowser.Get("Organization.aspx")
        ' hdnClose 0 keeps the page open after the save, so hdnOrganizationID can be read from it.
        ' The extra arguments must come in name/value pairs.
        Dim strFields As New List(Of String) From {"hdnClose", "0", "txtOrganization", strName, "txtStreet1", "12 Quay Street", "txtCity", "Sydney", "txtPCode", "2000"}
        strFields.AddRange(strPairs)
        objPage = objBrowser.PostBack(objPage, strFields.ToArray())
        Assert.Equal(200, objPage.Status)
        Return objPage.Fields()("hdnOrganizationID")
    End Function

    ''' <summary>
    ''' The tests expect 1 once the administrator opens the record, 2 once "user" does, and 0 after
    ''' it is released.
    ''' </summary>
    Private Function LockedBy(ByVal strOrganizationID As String) As Integer
        Return CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT RecordLockedBy FROM tbl_VCRMOrganization WHERE OrganizationID = @p0", strOrganizationID))
    End Function

    <Fact>
    Public Sub Organization_AddWithAddressAndContact_ReadsBackOnPageAndSummary()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strName As String = "Harbour Freight " & Guid.NewGuid().ToString("N")
        ' The contact name is posted in full, but the form later reads it back as first and last
        ' name only, while the summary shows all three words.
        Dim strID As String = AddOrganization(objBrowser, strName, "txtPhone1", "02 9000 1234", "hdnContactName", "Mary Jane Citizen", "txtCreditLimit", "5000")

        Dim objFields As Dictionary(Of String, String) = objBrowser.Get("Organization.aspx?OrganizationID=" & strID).Fields()
        Assert.Equal(strName, objFields("txtOrganization"))
        Assert.Equal("12 Quay Street", objFields("txtStreet1"))
        ' No state is posted, so state 2 is the value the new form already held when it was saved.
        Assert.Equal("2", objFields("selStates"))
        Assert.Equal("Mary Citizen", objFields("hdnContactName"))
        ' The credit limit is stored in the organization's account table, not on the organization
        ' row.
        Assert.Equal(5000, CDbl(StandIn.RunSql(objSite.ConnectionString, "SELECT CreditLimit FROM tbl_VCRMOrganizationAccount WHERE OrganizationID = @p0", strID)))

        Dim objSummary As WebPage = objBrowser.Get("OrganizationSummary.aspx?OrganizationID=" & strID)
        Assert.Equal(strName, objSummary.Text("lblName1"))
        ' Runs of whitespace are collapsed to single spaces, so the label's line breaks and
        ' spacing don't affect the comparison.
        Assert.Equal("12 Quay Street , Sydney New South Wales 2000 Australia", Regex.Replace(objSummary.Text("lblOrganizationAddress"), "\s+", " "))
        Assert.Equal("02 9000 1234", objSummary.Text("lblPhone"))
        Assert.Equal("Mary Jane Citizen", objSummary.Text("lblContact"))
    End Sub

    <Fact>
    Public Sub Organization_EditAndClose_SavesChangesAndReleasesLock()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strID As String = AddOrganization(objBrowser, "Edit me " & Guid.NewGuid().ToString("N"))
        Dim objPage As WebPage = objBrowser.Get("Organization.aspx?OrganizationID=" & strID)
        ' Opening the record for edit locks it to the administrator, user 1.
        Assert.Equal(1, LockedBy(strID))
        ' A second GET by the user holding the lock still gives an editable page.
        Assert.Contains("var intReadonly = 0;", objBrowser.Get("Organization.aspx?OrganizationID=" & strID).Html)

        Dim strName As String = "Edited " & Guid.NewGuid().ToString("N")
        ' radPhone posted as radNPhone sets DoNotPhone, and txtDate sets ScheduledMaintenance.
        ' hdnClose 1 answers with a redirect instead of the page.
        objPage = objBrowser.PostBack(objPage, "txtOrganization", strName, "txtCity", "Botany", "txtDate", "01/15/2031", "radPhone", "radNPhone", "hdnClose", "1")
        Assert.Equal(302, objPage.Status)
        Assert.EndsWith("/close.htm", objPage.Location)
        ' The name comes back only if all three conditions hold. A missing row would fail the
        ' comparison.
        Assert.Equal(strName, CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT Name1 FROM tbl_VCRMOrganization WHERE OrganizationID = @p0 AND DoNotPhone = 1 AND ScheduledMaintenance = @p1", strID, New Date(2031, 1, 15))))
        ' AddressNumber 1 is the organization's main address, which the form's street and city
        ' fields edit.
        Assert.Equal("Botany", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT City FROM tbl_VCRMAddresses WHERE ParentID = @p0 AND AddressNumber = 1", strID)))
        Assert.Equal(0, LockedBy(strID))
    End Sub

    <Fact>
    Public Sub Organization_LockedByAnotherUser_ReadOnlyUntilAdministratorUnlocks()
        Dim objAdmin As Browser = objSite.Browser("admin", "admin")
        Dim strID As String = AddOrganization(objAdmin, "Locked " & Guid.NewGuid().ToString("N"))
        ' Opening the record as "user" locks it to user 2.
        objSite.Browser("user", "user").Get("Organization.aspx?OrganizationID=" & strID)
        Assert.Equal(2, LockedBy(strID))
        Assert.Contains("var intReadonly = 1;", objAdmin.Get("Organization.aspx?OrganizationID=" & strID).Html)

        ' ParentTypeID 1 names an organization. The administrator's unlock clears the lock and
        ' answers with a redirect.
        Dim objPage As WebPage = objAdmin.Get("unlock_record.aspx?ParentTypeID=1&ParentID=" & strID)
        Assert.Equal(302, objPage.Status)
        Assert.Equal(0, LockedBy(strID))
        Assert.Contains("var intReadonly = 0;", objAdmin.Get("Organization.aspx?OrganizationID=" & strID).Html)
    End Sub

    <Fact>
    Public Sub NewAddress_TwoExtraAddresses_ListedOnMoreAddresses()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strID As String = AddOrganization(objBrowser, "Depots " & Guid.NewGuid().ToString("N"))
        For Each strAddressName As String In {"Botany Warehouse", "Melbourne Depot"}
            Dim objPage As WebPage = objBrowser.Get("NewAddress.aspx?ParentTypeID=1&ParentID=" & strID)
            ' hdnSave 2 saves the address and redirects to close.htm.
            objPage = objBrowser.PostBack(objPage, "hdnSave", "2", "txtAddressName", strAddressName, "selAddressType", "1", "txtStreet1", "4 Dock Road")
            Assert.EndsWith("/close.htm", objPage.Location)
        Next

        Dim objList As WebPage = objBrowser.Get("MoreAddresses.aspx?ParentTypeID=1&ParentID=" & strID)
        Assert.Equal("2", objList.Text("lblNumRecords"))
        Assert.Contains("Botany Warehouse", objList.Html)
        Assert.Contains("Melbourne Depot", objList.Html)
        ' The main address is number 1, so the two extra addresses get 2 and 3. CmdEditAddress(3,
        ' 1) is the second extra address, of type 1.
        Assert.Contains("CmdEditAddress(3, 1);", objList.Html)
        ' Opening address number 3 directly shows the second address saved.
        Assert.Equal("Melbourne Depot", objBrowser.Get("NewAddress.aspx?ParentTypeID=1&ParentID=" & strID & "&AddressNumber=3&AddressTypeID=1").Fields()("txtAddressName"))
    End Sub

    <Fact>
    Public Sub ScheduledMaintenance_OrganizationWithDate_Listed()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strName As String = "Maintained " & Guid.NewGuid().ToString("N")
        Dim strID As String = AddOrganization(objBrowser, strName, "txtDate", "12/31/2099")
        ' Latest date first: a date this far ahead is on the first page.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("ScheduledMaintenance.aspx"), "hdnSortBy", "-2")
        ' The row's click handler carries the ID between &#39; entities. The date shows a 00:00:00
        ' time, followed by the true1 image.
        Assert.Matches("CmdViewDetails\(1, &#39;" & strID & "&#39;\);"" [^>]*>\s*<td>" & strName & "</td><td>12/31/2099 00:00:00</td><td><img [^>]*src=""images/true1.gif""", objPage.Html)
    End Sub

    <Fact>
    Public Sub DisplayOrgsSelection_ListsOrganizationForFieldAndForItsContact()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strName As String = "Pick me " & Guid.NewGuid().ToString("N")
        Dim strID As String = AddOrganization(objBrowser, strName, "hdnContactName", "Pat Picker")
        Dim strOption As String = "<option value=""" & strID & """>" & strName & "</option>"
        ' The hiddenField parameter is echoed into a script variable, which tells the picker which
        ' field receives the chosen ID.
        Dim objPage As WebPage = objBrowser.Get("DisplayOrgsSelection.aspx?updateField=txtOrganization&hiddenField=hdnOrganizationID")
        Assert.Contains(strOption, objPage.Html)
        Assert.Contains("var strHiddenField = 'hdnOrganizationID';", objPage.Html)

        ' Saving with hdnContactName gives the organization a primary contact, whose ID is read
        ' here.
        Dim strContactID As String = StandIn.RunSql(objSite.ConnectionString, "SELECT PrimaryContactID FROM tbl_VCRMOrganization WHERE OrganizationID = @p0", strID).ToString()
        Assert.Contains(strOption, objBrowser.Get("DisplayOrgsSelection.aspx?updateField=txtOrganization&ContactID=" & strContactID).Html)
        ' Without updateField the picker redirects to the denied page.
        Assert.Equal("/Denied.aspx", objBrowser.Get("DisplayOrgsSelection.aspx").Location)
    End Sub

    <Fact>
    Public Sub OrganizationList_KeywordCategoryAndDateSearch_ListJustTheMatch()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strTag As String = Guid.NewGuid().ToString("N")
        ' SCOPE_IDENTITY returns the identity value just inserted, which becomes the new
        ' category's ID.
        Dim strCategoryID As String = StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMOrganizationPrimaryCategory (PrimaryCategory) VALUES (@p0); SELECT SCOPE_IDENTITY()", "Pri" & strTag).ToString()
        ' hdnCategoryList "ID,0" gives Kestrel the new category. Brolga shares the tag but has no
        ' category and a different name, so no case should find it.
        Dim strFoundID As String = AddOrganization(objBrowser, "Kestrel" & strTag, "hdnCategoryList", strCategoryID & ",0")
        AddOrganization(objBrowser, "Brolga" & strTag)
        ' The search form posts to the organization list, and the loop below posts the same hidden
        ' fields directly.
        Assert.Contains("action=""OrganizationList.aspx""", objBrowser.Get("Search.aspx?ParentTypeID=1").Html)

        ' Date Entered (hdnDateField 1) from today to today lists today's organization, from tomorrow on it does not.
        Dim strToday As String = Date.Today.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        Dim strTomorrow As String = Date.Today.AddDays(1).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        ' The four cases are: a lower-case keyword, the category alone, the keyword with a
        ' today-to-today range, and the keyword from tomorrow on.
        For Each strPairs As String() In {New String() {"hdnKeywords", "kestrel" & strTag}, New String() {"hdnCategory1", strCategoryID},
                                          New String() {"hdnKeywords", "kestrel" & strTag, "hdnDateField", "1", "hdnSDate", strToday, "hdnEDate", strToday},
                                          New String() {"hdnKeywords", "kestrel" & strTag, "hdnDateField", "1", "hdnSDate", strTomorrow}}
            ' Every field is reset to its default on each pass, so values from an earlier case
            ' don't carry into the next.
            Dim objSearch As New Dictionary(Of String, String) From {{"hdnKeywords", ""}, {"hdnUsing", "0"}, {"hdnSearchWithin", "0"},
                {"hdnDateField", "0"}, {"hdnSDate", ""}, {"hdnEDate", ""}, {"hdnCategory1", ""}, {"hdnCategory2", ""}}
            For intPair As Integer = 0 To strPairs.Length - 1 Step 2
                ' Each name/value pair from the case overwrites that field's default.
                objSearch(strPairs(intPair)) = strPairs(intPair + 1)
            Next
            Dim objFound As MatchCollection = Regex.Matches(objBrowser.Post("OrganizationList.aspx", objSearch).Html, "<a href=""Organization.aspx\?OrganizationID=([^""]+)"">")
            ' Only the case containing tomorrow's date expects no rows. The others must list
            ' Kestrel's ID and nothing else.
            Assert.Equal(If(strPairs.Contains(strTomorrow), New String() {}, {strFoundID}), objFound.Cast(Of Match)().Select(Function(objMatch) objMatch.Groups(1).Value))
        Next
    End Sub

    <Fact>
    Public Sub FileProperties_Organization_ShowsNameAndCreator()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strName As String = "Properties " & Guid.NewGuid().ToString("N")
        ' The properties label prefixes the organization's name with "Organization - ". The
        ' creator is the administrator's display name.
        Dim objPage As WebPage = objBrowser.Get("FileProperties.aspx?OrganizationID=" & AddOrganization(objBrowser, strName))
        Assert.Equal("Organization - " & strName, objPage.Text("lblFileName"))
        Assert.Equal("System Administrator", objPage.Text("lblCreatedBy"))
    End Sub
End Class
