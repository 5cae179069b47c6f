Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The CRM's administration pages over HTTP (004): users, security profiles, categories and category sets, system
''' labels and the lookup-table editor, as the administrator uses them, and the administrator pages refusing an
''' ordinary user.
''' </summary>
<Collection("CRM site")>
Public Class AdministrationTests
    ''' <summary>
    ''' xUnit hands every class in the "CRM site" collection the same CRMSite, so rows written here
    ''' are seen by other tests.
    ''' </summary>
    Private ReadOnly objSite As CRMSite
    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own eight hex characters; added
    ''' to names, they keep tests on the shared database from meeting each other's rows or those of
    ''' earlier runs.
    ''' </summary>
    Private ReadOnly strTag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    <Fact>
    Public Sub Users_AdministratorAddsEditsAndDeletesUser_AndStaysAdministrator()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' Without a userid the page is an empty add form; PostBack sends its fields and view state
        ' back with these values set.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("manage_user_details.aspx"), "txtUsername", "u" & strTag, "txtPassword", "pw",
            "lstUserType", "3", "txtFirstName", "Ann", "txtLastName", "Admin" & strTag, "cbLog", "on")
        ' Browser does not follow redirects, so a successful save shows as Location /close.htm.
        Assert.Equal("/close.htm", objPage.Location)
        ' The redirect carries no ID, so it is looked up by the unique user name.
        Dim intUserID As Integer = CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT UserID FROM tbl_Users WHERE Username = @p0", "u" & strTag))
        Assert.Contains("cmdSelect(this, &#39;" & intUserID & "&#39;, &#39;Admin" & strTag & ", Ann&#39;);", objBrowser.Get("user_list.aspx").Html)

        ' Editing another user leaves the administrator's own session user alone.
        objPage = objBrowser.Get("manage_user_details.aspx?userid=" & intUserID)
        Assert.Equal("Admin" & strTag, objPage.Fields()("txtLastName"))
        objPage = objBrowser.PostBack(objPage, "txtLastName", "Renamed" & strTag)
        Assert.Equal("Renamed" & strTag, CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT LastName FROM tbl_Users WHERE UserID = @p0", intUserID)))
        ' The post changed only txtLastName, yet also sent back whatever the edit page put in
        ' txtPassword; the stored password must still be pw.
        Assert.Equal("pw", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT Password FROM tbl_Users WHERE UserID = @p0", intUserID)))
        ' A 200 from this administration page shows the session still holds the administrator.
        Assert.Equal(200, objBrowser.Get("secprofile_list.aspx").Status)

        ' Deleting is a GET on the list with del=1; the list it returns must already lack the
        ' user.
        Assert.DoesNotContain("Renamed" & strTag, objBrowser.Get("user_list.aspx?del=1&userid=" & intUserID).Html)
        Assert.Null(StandIn.RunSql(objSite.ConnectionString, "SELECT UserID FROM tbl_Users WHERE UserID = @p0", intUserID))
    End Sub

    <Fact>
    Public Sub SecurityProfile_EditRightsTurnedOff_ContactGoesReadOnlyForItsUser()
        Dim objAdmin As Browser = objSite.Browser("admin", "admin")
        objAdmin.PostBack(objAdmin.Get("manage_user_details.aspx"), "txtUsername", "r" & strTag, "txtPassword", "pw", "lstUserType", "3", "cbLog", "on")
        Dim strUserID As String = CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT UserID FROM tbl_Users WHERE Username = @p0", "r" & strTag))
        ' Choosing 0 in lstSecProfiles makes the post add a profile; choosing an existing ID
        ' renames that profile instead.
        objAdmin.PostBack(objAdmin.Get("secprofile.aspx"), "lstSecProfiles", "0", "txtProfileName", "R" & strTag, "txtProfileDesc", "", "btnUpdate", "Update")
        Dim strProfileID As String = CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT SecProfileID FROM tbl_VCRMSecurityProfiles WHERE ProfileName = @p0", "R" & strTag))
        objAdmin.PostBack(objAdmin.Get("apply_security_profile.aspx?UserID=" & strUserID), "memlist", strProfileID)
        ' The option is sought only inside the lstCurrent select, so the same option in another
        ' list on the page cannot pass.
        Assert.Contains("<option value=""" & strProfileID & """>R" & strTag & "</option>", Regex.Match(objAdmin.Get("apply_security_profile.aspx?UserID=" & strUserID).Html, "<select name=""lstCurrent"".*?</select>", RegexOptions.Singleline).Value)
        objAdmin.PostBack(objAdmin.Get("Contact.aspx"), "hdnGroupOwnerID", strProfileID, "txtFirstName", "Rita", "txtLastName", "C" & strTag)
        Dim strContact As String = "Contact.aspx?ContactID=" & StandIn.RunSql(objSite.ConnectionString, "SELECT ContactID FROM tbl_VCRMContact WHERE LastName = @p0", "C" & strTag).ToString()
        ' One logged-on browser for the user serves both checks, so both opens come from the same
        ' session.
        Dim objUser As Browser = objSite.Browser("r" & strTag, "pw")

        ' With radio0 at 1 the profile may edit, so the contact opens writable.
        SetEditRecords(objAdmin, strProfileID, "1")
        Dim objPage As WebPage = objUser.Get(strContact)
        Assert.Contains("var intReadonly = 0;", objPage.Html)
        objUser.PostBack(objPage, "hdnClose", "1")  ' closing releases the lock that opening took

        SetEditRecords(objAdmin, strProfileID, "0")
        Assert.Contains("name=radio0 checked value=""0""", objAdmin.Get("secprofile_settings.aspx?spid=" & strProfileID).Html)
        ' As the lock was released first, this read-only flag follows from the turned-off right
        ' alone.
        Assert.Contains("var intReadonly = 1;", objUser.Get(strContact).Html)
    End Sub

    ''' <summary>
    ''' radio1 to radio4 are posted as 1 on every call, so the two states under test differ only in
    ''' radio0.
    ''' </summary>
    Private Shared Sub SetEditRecords(ByVal objAdmin As Browser, ByVal strProfileID As String, ByVal strValue As String)
        objAdmin.PostBack(objAdmin.Get("secprofile_settings.aspx?spid=" & strProfileID), "radio0", strValue, "radio1", "1", "radio2", "1", "radio3", "1", "radio4", "1")
    End Sub

    <Fact>
    Public Sub SecurityProfile_AddRenameAndDelete()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        objBrowser.PostBack(objBrowser.Get("secprofile.aspx"), "lstSecProfiles", "0", "txtProfileName", "P" & strTag, "txtProfileDesc", "first", "btnUpdate", "Update")
        Dim strID As String = CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT SecProfileID FROM tbl_VCRMSecurityProfiles WHERE ProfileName = @p0", "P" & strTag))
        Assert.Contains("cmdHighlight(this, '" & strID & "');", objBrowser.Get("secprofile_list.aspx").Html)

        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("secprofile.aspx"), "lstSecProfiles", strID, "txtProfileName", "Q" & strTag, "txtProfileDesc", "second", "btnUpdate", "Update")
        Assert.Equal("/close.htm", objPage.Location)
        Assert.Contains("<option value=""" & strID & """>Q" & strTag & "</option>", objBrowser.Get("secprofile.aspx").Html)

        ' Deletion goes through hidden fields on secprofilemain.aspx; the answer asks the page to
        ' refresh, and the profile's row leaves the list.
        objPage = objBrowser.PostBack(objBrowser.Get("secprofilemain.aspx"), "hdnDelete", "1", "hdnSPID", strID)
        Assert.Contains("<script>cmdRefresh();</script>", objPage.Html)
        Assert.DoesNotContain("cmdHighlight(this, '" & strID & "');", objBrowser.Get("secprofile_list.aspx").Html)
    End Sub

    <Fact>
    Public Sub Categories_AddPrimarySecondaryAndSet_SetIsOffered()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        objBrowser.PostBack(objBrowser.Get("ManagePrimaryCategory.aspx?ParentTypeID=1"), "hdnSave", "1", "txtPrimaryCategory", "Pri" & strTag)
        objBrowser.PostBack(objBrowser.Get("ManageSecondaryCategory.aspx?ParentTypeID=1"), "hdnSave", "1", "txtSecondaryCategory", "Sec" & strTag)
        ' The save pages give back no IDs, so each is taken from its list's click handler; a
        ' missing row yields an empty ID and the checks below fail.
        Dim strPrimaryID As String = Regex.Match(objBrowser.Get("PrimaryCategoriesList.aspx?ParentTypeID=1").Html, "CmdRecordClick\(this, &#39;(\d+)&#39;, &#39;Pri" & strTag).Groups(1).Value
        Dim strSecondaryID As String = Regex.Match(objBrowser.Get("secondarylist.aspx?ParentTypeID=1").Html, "CmdRecordClick\(this, &#39;(\d+)&#39;, &#39;Sec" & strTag).Groups(1).Value
        Assert.Contains("<option value=""" & strPrimaryID & """>Pri" & strTag & "</option>", objBrowser.Get("keysets_main.aspx?ParentTypeID=1").Html)

        ' Posting the pair as Category1 and Category2 stores the set and redirects back to the set
        ' list for the same parent type.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("categorysets.aspx?ParentTypeID=1"), "Category1", strPrimaryID, "Category2", strSecondaryID)
        Assert.Equal("/categorysets.aspx?ParentTypeID=1", objPage.Location)
        Assert.Contains("<td>Pri" & strTag & "</td><td>Sec" & strTag & "</td>", objBrowser.Get(objPage.Location).Html)
        ' With both IDs in the query string the page must preselect both options.
        objPage = objBrowser.Get("keysets_main.aspx?ParentTypeID=1&Category1=" & strPrimaryID & "&Category2=" & strSecondaryID)
        Assert.Contains("<option selected=""selected"" value=""" & strPrimaryID & """>Pri" & strTag & "</option>", objPage.Html)
        Assert.Contains("<option selected=""selected"" value=""" & strSecondaryID & """>Sec" & strTag & "</option>", objPage.Html)
    End Sub

    <Fact>
    Public Sub SystemLabels_RenameInGrid_ShowsNewText()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' Finally restores the default text, so even a failed assertion leaves SysLabel34 as other
        ' tests expect.
        Try
            Dim objPage As WebPage = objBrowser.Get("list.aspx")
            ' A grid button is clicked by posting its name with its caption as value; RowButton
            ' finds it in the SysLabel34 row.
            objPage = objBrowser.PostBack(objPage, RowButton(objPage, "SysLabel34", "Edit"), "Edit")
            ' The grid generates the textbox's name, so only its ending txtCustomLabel is matched.
            Dim strTextBox As String = Regex.Match(objPage.Html, "name=""([^""]*txtCustomLabel)""").Groups(1).Value
            objPage = objBrowser.PostBack(objPage, strTextBox, "Files " & strTag, RowButton(objPage, "SysLabel34", "Update"), "Update")
            Assert.Contains("<td>SysLabel34</td><td>FTP Site</td><td>Files " & strTag & "</td>", objBrowser.Get("list.aspx").Html)
        Finally
            StandIn.RunSql(objSite.ConnectionString, "UPDATE tbl_VCRMSystemLabels SET CustomLabel = DefaultLabel WHERE SystemLabel = 'SysLabel34'")
        End Try
    End Sub

    <Fact>
    Public Sub LookupTable_AddRenameAndDeleteValue()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strTableID As String = Regex.Match(objBrowser.Get("TableEditMain.aspx").Html, "<option value=""(\d+)"">Industries</option>").Groups(1).Value
        Dim objPage As WebPage = objBrowser.Get("TableEditRecordList.aspx?systableid=" & strTableID)
        objPage = objBrowser.PostBack(objPage, "txtNewListItem", "Mining " & strTag, "btnAdd", "Add")
        ' The new value's ID comes from the grid row that shows it; the Edit, Update and Delete
        ' buttons are later found by that ID cell.
        Dim strRecordID As String = Regex.Match(objPage.Html, "<td>(\d+)</td><td>Mining " & strTag & "</td>").Groups(1).Value
        objPage = objBrowser.PostBack(objPage, RowButton(objPage, strRecordID, "Edit"), "Edit")
        Dim strTextBox As String = Regex.Match(objPage.Html, "name=""([^""]*txtListItem)""").Groups(1).Value
        objPage = objBrowser.PostBack(objPage, strTextBox, "Quarrying " & strTag, RowButton(objPage, strRecordID, "Update"), "Update")
        Assert.Contains("<td>" & strRecordID & "</td><td>Quarrying " & strTag & "</td>", objPage.Html)
        Assert.Equal("Quarrying " & strTag, CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT Industry FROM tbl_VCRMIndustry WHERE IndustryID = @p0", CInt(strRecordID))))
        objPage = objBrowser.PostBack(objPage, RowButton(objPage, strRecordID, "Delete"), "Delete")
        ' Both names carry the tag, so its absence means the row left the grid.
        Assert.DoesNotContain(strTag, objPage.Html)
        Assert.Null(StandIn.RunSql(objSite.ConnectionString, "SELECT Industry FROM tbl_VCRMIndustry WHERE IndustryID = @p0", CInt(strRecordID)))
    End Sub

    <Fact>
    Public Sub AdministratorPages_OrdinaryUser_IsSentToDenied()
        Dim objBrowser As Browser = objSite.Browser("user", "user")
        For Each strPath As String In {"manage_user_details.aspx?userid=1", "secprofile_settings.aspx?spid=1", "ManagePrimaryCategory.aspx?ParentTypeID=1", "TableEditMain.aspx", "TableEditRecordList.aspx?systableid=1"}
            Dim objPage As WebPage = objBrowser.Get(strPath)
            ' Without redirect following, the refusal is a 302 to /denied.aspx rather than the
            ' denied page.
            Assert.Equal(302, objPage.Status)
            Assert.Equal("/denied.aspx", objPage.Location)
        Next
    End Sub

    ''' <summary>The name of the button (Edit, Update, Delete ...) in the grid row that has a cell with this text.</summary>
    Private Shared Function RowButton(ByVal objPage As WebPage, ByVal strCell As String, ByVal strButton As String) As String
        ' (?:(?!</tr>).)* cannot cross a row end, so cell and button come from one row; the cell
        ' must be a bare td with exactly the escaped text, and the first such row wins. No match
        ' gives an empty row and so an empty name.
        Dim strRow As String = Regex.Match(objPage.Html, "<tr>(?:(?!</tr>).)*<td>" & Regex.Escape(strCell) & "</td>(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' The name attribute must come directly before a value equal to the caption.
        Return Regex.Match(strRow, "name=""([^""]+)"" value=""" & strButton & """").Groups(1).Value
    End Function
End Class
