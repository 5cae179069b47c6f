Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The CRM's functions and correspondence over HTTP (004), logged on as the administrator: venues, functions and
''' their invitations, correspondence with attachments, contract transactions and the date picker, on records each
''' test enters (contacts, organizations and contracts with SQL, the rest through the pages).
''' </summary>
<Collection("CRM site")>
Public Class FunctionCorrespondenceTests
    Private ReadOnly objSite As CRMSite
    ''' <summary>
    ''' Eight hex characters of a new GUID are appended to every name a test enters, so rows from
    ''' earlier runs or other tests never match its searches. xUnit builds a new instance for each
    ''' test, so each test gets its own tag.
    ''' </summary>
    Private ReadOnly strTag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Thirty days from today in invariant MM/dd/yyyy form. SaveFunction posts it with " 7:00:00
    ''' PM", and the function list, picker and search assertions expect exactly this text.
    ''' </summary>
    Private ReadOnly strFutureDate As String = Date.Today.AddDays(30).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)

    ''' <summary>
    ''' Each test gets the shared site through this constructor, and the tests use it for logons and
    ''' for the connection string their SQL runs on.
    ''' </summary>
    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    <Fact>
    Public Sub FunctionAtNewVenue_InvitingTwoContacts_ListsTheirInvitationsAndCorrespondence()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The venue is saved first because the function form posts the new VenueID in hdnVenueID.
        ' Category "3" is the function's category.
        Dim strFunctionID As String = SaveFunction(objBrowser, "Dinner " & strTag, SaveVenue(objBrowser, "Hall " & strTag), "3")
        Dim strOrganizationID As String = NewOrganization("Acme " & strTag)
        Dim strAdaID As String = NewContact("Ada", "Lovelace" & strTag, strOrganizationID)
        Dim strAlanID As String = NewContact("Alan", "Turing" & strTag, "")

        ' Opened for a function, the new-correspondence form preselects the option with value 1,
        ' whose text starts "Invitation".
        Dim objPage As WebPage = objBrowser.Get("NewCorrespondence.aspx?TypeID=3&FunctionID=" & strFunctionID)
        Assert.Contains("<option selected=""selected"" value=""1"">Invitation", objPage.Html)
        ' Each hdnTo recipient is written as "Name[ContactID,OrganizationID];". Alan has no
        ' organization, so only his ContactID is inside the brackets. One save with two recipients
        ' must yield two rows in the function's list.
        objPage = objBrowser.PostBack(objPage, "hdnTo", "Ada Lovelace" & strTag & "[" & strAdaID & "," & strOrganizationID & "];Alan Turing" & strTag & "[" & strAlanID & "];",
                                      "txtSubject", "Invitation " & strTag, "selStatus", "2", "hdnSave", "1")
        Assert.Equal(200, objPage.Status)

        ' The function's correspondence list (TypeID 3 with FunctionID) shows one row per invitee.
        objPage = objBrowser.Get("_Correspondence.aspx?TypeID=3&FunctionID=" & strFunctionID)
        Assert.Equal("2", objPage.Text("lblNumRecords"))
        Assert.Contains(">Ada Lovelace" & strTag & "<", objPage.Html)
        Assert.Contains(">Alan Turing" & strTag & "<", objPage.Html)
        ' Alan's own correspondence list (TypeID 2 with ContactID) shows the single invitation,
        ' under the subject posted above.
        objPage = objBrowser.Get("_Correspondence.aspx?TypeID=2&ContactID=" & strAlanID)
        Assert.Equal("1", objPage.Text("lblNumRecords"))
        Assert.Contains(">Invitation " & strTag & "<", objPage.Html)
        ' Each invitation is sent to its invitee's own organization, and the second invitee has none.
        Dim strInvitationOrganization As String = "SELECT tbl_VCRMInvitation.OrganizationID FROM tbl_VCRMInvitation INNER JOIN tbl_VCRMCorrespondence ON tbl_VCRMCorrespondence.CorrespondenceID = tbl_VCRMInvitation.CorrespondenceID WHERE tbl_VCRMInvitation.FunctionID = @p0 AND ContactID = @p1"
        ' The join selects the invitation of this function whose correspondence belongs to the
        ' given contact. Ada's row holds her organization's GUID, and Alan's holds DBNull.
        Assert.Equal(New Guid(strOrganizationID), StandIn.RunSql(objSite.ConnectionString, strInvitationOrganization, strFunctionID, strAdaID))
        Assert.Equal(DBNull.Value, StandIn.RunSql(objSite.ConnectionString, strInvitationOrganization, strFunctionID, strAlanID))
    End Sub

    <Fact>
    Public Sub Venue_SavedWithAddress_ShowsAgainAndIsArchivedAndRestored()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strVenueID As String = SaveVenue(objBrowser, "Quay Hall " & strTag)
        Dim objPage As WebPage = objBrowser.Get("Venue.aspx?VenueID=" & strVenueID)
        ' The fields are read back to check that the name, street and state 2 which SaveVenue
        ' posted went through the save.
        Dim objFields As Dictionary(Of String, String) = objPage.Fields()
        Assert.Equal("Quay Hall " & strTag, objFields("txtVenueName1"))
        Assert.Equal("1 Quay St", objFields("txtStreet1"))
        Assert.Equal("2", objFields("selStates"))
        ' The venue picker lists each venue as an option whose value is the VenueID and whose text
        ' is the name.
        Assert.Contains("value=""" & strVenueID & """>Quay Hall " & strTag & "<", objBrowser.Get("VenueSelection.aspx?updateField=txtVenue").Html)
        ' Saved and left open, it keeps the state chosen, which the next save stores.
        Assert.Equal("4", objBrowser.PostBack(objPage, "selStates", "4", "hdnSave", "1").Fields()("selStates"))

        ' hdnDelete 1 posted from the manage page archives the venue rather than removing it,
        ' because hdnDelete -1 brings it back below. The answer is a redirect, whose Location is
        ' checked next.
        objPage = objBrowser.PostBack(objBrowser.Get("manageVenues.aspx"), "hdnVenueID", strVenueID, "hdnDelete", "1")
        Assert.Equal("/ManageVenues.aspx", New Uri(objPage.Location).AbsolutePath)
        ' The list is HTML-decoded so its quotes compare as written. After the archive, the
        ' venue's row still appears, with its own colour attributes.
        Assert.Contains("'" & strVenueID & "', true);"" ondblclick=""CmdDoubleClick();"" style=""color: #FFFFFF; background-color: #A9054A""", WebUtility.HtmlDecode(objBrowser.Get("VenueList.aspx").Html))
        ' An archived venue is not offered in the picker.
        Assert.DoesNotContain(strVenueID, objBrowser.Get("VenueSelection.aspx?updateField=txtVenue").Html)
        ' The redirect target is the manage page itself. Posting hdnDelete -1 from it restores the
        ' venue, so the picker lists it again.
        objBrowser.PostBack(objBrowser.Get(objPage.Location), "hdnVenueID", strVenueID, "hdnDelete", "-1")
        Assert.Contains(strVenueID, objBrowser.Get("VenueSelection.aspx?updateField=txtVenue").Html)
    End Sub

    <Fact>
    Public Sub Function_OpenedAgain_ShowsItsCategoryAndIsListedWithItsVenue()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The function is saved with category 2, whose option the reopened form must show as
        ' selected.
        Dim strFunctionID As String = SaveFunction(objBrowser, "Seminar " & strTag, SaveVenue(objBrowser, "Annex " & strTag), "2")
        Dim objPage As WebPage = objBrowser.Get("Function.aspx?FunctionID=" & strFunctionID)
        Assert.Equal("Seminar " & strTag, objPage.Fields()("txtName"))
        Assert.Contains("<option selected=""selected"" value=""2"">Seminar", objPage.Html)
        ' The function picker shows "Name (date)", with only the date part of the function's date
        ' and time.
        Assert.Contains("<option value=""" & strFunctionID & """>Seminar " & strTag & " (" & strFutureDate & ")", objBrowser.Get("FunctionSelection.aspx?updateField=txtFunction").Html)

        ' AFilter narrows the list to names starting with the given text, so only this test's
        ' function is counted.
        objPage = objBrowser.Get("MainFunction.aspx?AFilter=Seminar " & strTag)
        Assert.Equal("1", objPage.Text("lblNumRecords"))
        ' The row holds the name, the venue's name, then the date with the 7 pm time SaveFunction
        ' posted. The span's attributes are skipped with [^>]*.
        Assert.Matches("<td>Seminar " & strTag & "</td><td>Annex " & strTag & "</td><td><span [^>]*>" & strFutureDate & " 7:00:00 PM</span>", objPage.Html)
    End Sub

    <Fact>
    Public Sub Function_SavedWithoutName_IsStoredAndKeepsThePageTitle()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The name is posted empty, and the description carries the tag so the row can still be
        ' found.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("Function.aspx"), "txtName", "", "txtDescription", "No name " & strTag, "hdnSave", "1")
        ' The heading switching to the edit form shows the record was stored, even without a name.
        Assert.Contains("<h2>Edit Existing Function</h2>", objPage.Html)
        ' CStr would throw on DBNull, so this passes only when the name is stored as an empty
        ' string rather than null.
        Assert.Equal("", CStr(StandIn.RunSql(objSite.ConnectionString, "SELECT FunctionName FROM tbl_VCRMFunction WHERE FunctionDescription = @p0", "No name " & strTag)))
    End Sub

    <Fact>
    Public Sub MainFunction_PagesAndSortsTheFunctionsOfALetter()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The functions are entered with SQL, bypassing the form, all at the one saved venue.
        Dim objVenueID As New Guid(SaveVenue(objBrowser, "Arena " & strTag))
        For intFunction As Integer = 1 To 21
            ' The "00" format pads the numbers (01 to 21), so their text order is the same as
            ' their numeric order.
            StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMFunction (FunctionID, VenueID, FunctionName, ToBeDeleted, DateEntered, LastUpdated) VALUES (NEWID(), @p0, @p1, 0, GETDATE(), GETDATE())", objVenueID, "Page" & strTag & " " & intFunction.ToString("00"))
        Next
        Dim objPage As WebPage = objBrowser.Get("MainFunction.aspx?AFilter=Page" & strTag)
        Assert.Equal("21", objPage.Text("lblNumRecords"))
        ' Twenty-one rows fill two pages. The assertions below show the first page ends at 20 and
        ' the second holds only 21, so a page holds 20 rows.
        Assert.Equal("2", objPage.Text("lblNumPages"))
        Assert.Contains(">Page" & strTag & " 20<", objPage.Html)
        ' hdnDir 1 moves one page forward.
        objPage = objBrowser.PostBack(objPage, "hdnDir", "1")
        Assert.Equal("2", objPage.Text("lblPageNum"))
        Assert.Equal({"21"}, FunctionNumbers(objPage))
        ' hdnSortBy -1 reverses the name order, and txtPageNum 1 returns to the first page, so it
        ' starts 21, 20, 19.
        objPage = objBrowser.PostBack(objPage, "hdnSortBy", "-1", "txtPageNum", "1")
        Assert.Equal({"21", "20", "19"}, FunctionNumbers(objPage).Take(3))
    End Sub

    <Fact>
    Public Sub MainFunction_SearchPostedFromTheSearchForm_FindsByKeywordAndByDate()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        SaveFunction(objBrowser, "Gala " & strTag, SaveVenue(objBrowser, "Ballroom " & strTag), "1")
        ' The hidden fields are posted straight to the list, as the search form would send them.
        Dim objPage As WebPage = objBrowser.Post("MainFunction.aspx", New Dictionary(Of String, String) From {{"hdnKeywords", "Gala " & strTag}, {"hdnUsing", "1"}, {"hdnSearchWithin", "0"}})
        Assert.Equal("1", objPage.Text("lblNumRecords"))
        Assert.Contains(">Gala " & strTag & "<", objPage.Html)
        ' The keyword is the venue's name, not the function's, and the date range is just the
        ' function's day. The function is found through its venue under these settings.
        objPage = objBrowser.Post("MainFunction.aspx", New Dictionary(Of String, String) From {{"hdnKeywords", "Ballroom " & strTag}, {"hdnUsing", "0"}, {"hdnSearchWithin", "2"},
                                                                                             {"hdnDateField", "1"}, {"hdnSDate", strFutureDate}, {"hdnEDate", strFutureDate}})
        Assert.Contains(">Gala " & strTag & "<", objPage.Html)
        ' Any word: the second word finds it when the first finds nothing.
        objPage = objBrowser.Post("MainFunction.aspx", New Dictionary(Of String, String) From {{"hdnKeywords", "Nomatch Ballroom"}, {"hdnUsing", "0"}, {"hdnSearchWithin", "2"},
                                                                                             {"hdnDateField", "1"}, {"hdnSDate", strFutureDate}, {"hdnEDate", strFutureDate}})
        Assert.Contains(">Gala " & strTag & "<", objPage.Html)
    End Sub

    <Fact>
    Public Sub MainFunction_ArchiveChecked_LeavesTheFunctionOutOfTheList()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        SaveFunction(objBrowser, "Picnic " & strTag, SaveVenue(objBrowser, "Park " & strTag), "1")
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("MainFunction.aspx?AFilter=Picnic " & strTag), "chkShowArchive", "on")
        ' With archived rows shown, the checkbox of the Picnic row is ticked and hdnDelete is
        ' posted. The row then stays on the page with a colour style.
        objPage = objBrowser.PostBack(objPage, CheckBoxOf(objPage, "dgFunctions", "chkDelete", "<td>Picnic " & strTag & "</td>"), "on", "hdnDelete", "1")
        Assert.Contains("background-color: #A9054A", objPage.Html)
        ' A fresh GET, without the show-archive box, leaves the archived function out of the
        ' count.
        Assert.Equal("0", objBrowser.Get("MainFunction.aspx?AFilter=Picnic " & strTag).Text("lblNumRecords"))
    End Sub

    <Fact>
    Public Sub Correspondence_DeleteChecked_RemovesOnlyThatInvitation()
        Dim strFunctionID As String = Guid.NewGuid().ToString()
        ' The function and its two invitations are entered with SQL. The correspondence rows have
        ' type 1, and their ParentID is the function.
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMFunction (FunctionID, FunctionName, CreatedBy, DateEntered, LastUpdated) VALUES (@p0, @p1, 1, GETDATE(), GETDATE())", strFunctionID, "Ball " & strTag)
        For Each strLastName As String In {"Keep" & strTag, "Drop" & strTag}
            StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMCorrespondence (CorrespondenceID, ContactID, ParentID, CorrespondenceTypeID, Subject, DateEntered, LastUpdated) VALUES (NEWID(), @p0, @p1, 1, 'Invitation', GETDATE(), GETDATE())", New Guid(NewContact("Guest", strLastName, "")), strFunctionID)
        Next
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim objPage As WebPage = objBrowser.Get("_Correspondence.aspx?TypeID=3&FunctionID=" & strFunctionID)
        ' Only the Drop guest's checkbox is posted, and the list that comes back must still hold
        ' the Keep guest.
        objPage = objBrowser.PostBack(objPage, CheckBoxOf(objPage, "dgCorrespondences", "chkDelete", ">Guest Drop" & strTag & "<"), "on", "hdnDelete", "1")
        Assert.Equal("1", objPage.Text("lblNumRecords"))
        Assert.Contains(">Guest Keep" & strTag & "<", objPage.Html)
        Assert.DoesNotContain("Drop" & strTag, objPage.Html)
    End Sub

    <Fact>
    Public Sub Correspondence_EmailWithUploadedAttachment_IsSavedWithCcAndDownloadsTheSameBytes()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim strContactID As String = NewContact("Grace", "Hopper" & strTag, NewOrganization("Navy " & strTag))
        Dim objPage As WebPage = objBrowser.Get("NewCorrespondence.aspx?TypeID=2&ContactID=" & strContactID)
        ' hdnUpdateGuid links attachments uploaded before the correspondence has an ID to the
        ' correspondence that is later saved with the same value.
        Dim strUpdateGuid As String = objPage.Fields()("hdnUpdateGuid")
        ' The To field is prefilled with "Name (Organization)[ContactID," for the contact's linked
        ' organization. Only this prefix is asserted.
        Assert.StartsWith("Grace Hopper" & strTag & " (Navy " & strTag & ")[" & strContactID & ",", objPage.Fields()("hdnTo"))
        ' An upper bound of 4099 gives 4100 bytes. The fixed seed 13 makes the content repeat from
        ' run to run.
        Dim bytFile(4099) As Byte
        Call New Random(13).NextBytes(bytFile)
        Assert.Equal(200, objBrowser.PostFile(objBrowser.Get("attachmentmgr.aspx?UpdateGuid=" & strUpdateGuid), "txtFilename", "Quote " & strTag & ".pdf", "application/octet-stream", bytFile).Status)

        ' Type 4 is saved here. The lookup below also requires SendMail = 1, so saving as type 4
        ' must set that flag.
        objBrowser.PostBack(objPage, "selType", "4", "selStatus", "9", "txtSubject", "Quote " & strTag, "txtHTMLDocument", "Quote attached",
                            "hdnCc", "Alan[" & Guid.Empty.ToString() & "];", "hdnBcc", "Boss;", "hdnSave", "1")
        Dim strCorrespondenceID As String = StandIn.RunSql(objSite.ConnectionString, "SELECT CorrespondenceID FROM tbl_VCRMCorrespondence WHERE Subject = @p0 AND SendMail = 1 AND CorrespondenceTypeID = 4", "Quote " & strTag).ToString()
        objPage = objBrowser.Get("NewCorrespondence.aspx?TypeID=2&ContactID=" & strContactID & "&CorrespondenceID=" & strCorrespondenceID)
        Assert.Equal("Alan[" & Guid.Empty.ToString() & "];", objPage.Fields()("hdnCc"))
        Assert.Equal("Boss;", objPage.Fields()("hdnBcc"))
        ' In the page's HTML the ampersands of the attachments link are encoded as &amp;.
        Assert.Contains("attachments.aspx?CorrespondenceID=" & strCorrespondenceID & "&amp;updateguid=" & strUpdateGuid & "&amp;pagemode=2", objPage.Html)

        ' The download link for the file is taken from the attachment list and HTML-decoded, so
        ' its query string can be compared and requested.
        Dim strLink As String = WebUtility.HtmlDecode(Regex.Match(objBrowser.Get("attachments.aspx?CorrespondenceID=" & strCorrespondenceID & "&UpdateGuid=" & strUpdateGuid).Html, "href=""(getattachment[^""]*)"">Quote " & strTag & ".pdf<").Groups(1).Value)
        Assert.Equal("getattachment.aspx?updateGUID=" & strUpdateGuid & "&SeqNum=1", strLink)
        ' The file is fetched with the browser's cookies and must match the uploaded bytes
        ' exactly.
        Assert.Equal(bytFile, Download(objBrowser, strLink))
        ' Without a logon neither the list nor the file is sent.
        Assert.Equal("/Denied.aspx?ErrorID=1001", objSite.Browser().Get(strLink).Location)
        Assert.Equal("/Denied.aspx?ErrorID=1001", objSite.Browser().Get("attachments.aspx?UpdateGuid=" & strUpdateGuid).Location)
        ' An e-mail is read-only once saved: saving it again changes nothing.
        objBrowser.PostBack(objPage, "selType", "4", "selStatus", "9", "txtSubject", "Changed " & strTag, "hdnSave", "1")
        Assert.Equal("Quote " & strTag, StandIn.RunSql(objSite.ConnectionString, "SELECT Subject FROM tbl_VCRMCorrespondence WHERE CorrespondenceID = @p0", strCorrespondenceID))
    End Sub

    <Fact>
    Public Sub Attachments_DeletedOneAndPurgedPending_LeaveNone()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' A new UpdateGuid belongs to no correspondence, so the attachments exist only as pending
        ' rows.
        Dim strUpdateGuid As String = Guid.NewGuid().ToString()
        ' Ticking chkTrimRef with a name in txtTrimRef adds an entry without uploading a file. The
        ' upload that follows becomes the second entry.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("attachmentmgr.aspx?UpdateGuid=" & strUpdateGuid), "chkTrimRef", "on", "txtTrimRef", "Plan " & strTag & ".doc")
        objBrowser.PostFile(objPage, "txtFilename", "Note " & strTag & ".txt", "application/octet-stream", Encoding.ASCII.GetBytes("note"))
        objPage = objBrowser.Get("attachments.aspx?UpdateGuid=" & strUpdateGuid)
        ' The reference entry is listed before the uploaded note.
        Assert.Matches(">Plan " & strTag & ".doc</a>[\s\S]*>Note " & strTag & ".txt</a>", objPage.Html)
        ' Posting -2 in hdnSeqNum removes the second entry, the note, and leaves the reference.
        objPage = objBrowser.PostBack(objPage, "hdnSeqNum", "-2")
        Assert.DoesNotContain("Note " & strTag, objPage.Html)
        Assert.Contains("Plan " & strTag, objPage.Html)
        ' ClearAll=1 purges every attachment row still held under this UpdateGuid, which the count
        ' then checks.
        objBrowser.Get("attachments.aspx?UpdateGuid=" & strUpdateGuid & "&ClearAll=1")
        Assert.Equal(0, CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT COUNT(*) FROM tbl_VCRMContactCorrespondenceAttachments WHERE UpdateGUID = @p0", New Guid(strUpdateGuid))))
    End Sub

    <Fact>
    Public Sub Transaction_AddedToAContract_IsListedWithItsTotalThenEditedAndDeleted()
        ' Random.Next excludes its upper bound, so the contract ID falls between 13000 and 999998.
        Dim intContractID As Integer = New Random().Next(13000, 999999)
        Dim strOrganizationID As String = NewOrganization("Buyer " & strTag)
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMContracts (ContractID, ContractNum, ContractTitle, OrganizationID, DateEntered, LastUpdated) VALUES (@p0, @p1, 'Supply', @p2, GETDATE(), GETDATE())", intContractID, "C" & strTag, New Guid(strOrganizationID))
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The contract entered with SQL must appear in the organization's contract list with its
        ' edit call.
        Assert.Contains("CmdEditContract('" & intContractID & "');", WebUtility.HtmlDecode(objBrowser.Get("contracts.aspx?OrganizationID=" & strOrganizationID).Html))

        Dim objPage As WebPage = objBrowser.Get("Transaction.aspx?ContractID=" & intContractID)
        ' The credit is posted with a currency sign and a thousands separator, and the page must
        ' parse both.
        objPage = objBrowser.PostBack(objPage, "txtTransName", "Deposit " & strTag, "selAccountCode", "2", "txtCredit", "$1,250.50", "selTaxCode", "1", "txtTransDate", strFutureDate, "txtHours", "2.5", "hdnSave", "1")
        Assert.Equal("1", objPage.Text("lblNumRecords"))
        ' The total column is matched with \D* before 1,250.50, so any currency text before the
        ' number passes.
        Assert.Matches("<td>Deposit " & strTag & "</td><td>Services</td><td><span [^>]*>\D*1,250.50</span>", objPage.Html)
        ' The TransactionID is read from the row's edit call, so the same transaction can be
        ' reopened.
        Dim strTransactionID As String = Regex.Match(objPage.Html, "CmdEditTransaction\((\d+)\);").Groups(1).Value

        objPage = objBrowser.Get("Transaction.aspx?ContractID=" & intContractID & "&TransactionID=" & strTransactionID)
        Assert.Equal("2.5", objPage.Fields()("txtHours"))
        objPage = objBrowser.PostBack(objPage, "txtTransName", "Refund " & strTag, "hdnSave", "1")
        Assert.Contains("<td>Refund " & strTag & "</td>", objPage.Html)
        ' The transaction is reopened before the delete is posted, so hdnDelete acts on that
        ' record.
        objPage = objBrowser.PostBack(objBrowser.Get("Transaction.aspx?ContractID=" & intContractID & "&TransactionID=" & strTransactionID), "hdnDelete", "1")
        Assert.Equal("0", objPage.Text("lblNumRecords"))
    End Sub

    <Fact>
    Public Sub Calendar_DayPicked_GoesBackToTheCallerField()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim objPage As WebPage = objBrowser.Get("modalCal.aspx?cdtime=03/15/2027&dfield=txtDate&dmode=1")
        ' The modal page opens the calendar in an iframe with the same query string. The src is
        ' HTML-decoded before it is compared and requested.
        Dim strCalendar As String = WebUtility.HtmlDecode(Regex.Match(objPage.Html, "<iframe id=""ifmCalendar""[^>]* src=""([^""]*)""").Groups(1).Value)
        Assert.Equal("calendar.aspx?cdtime=03/15/2027&dfield=txtDate&dmode=1", strCalendar)
        objPage = objBrowser.Get(strCalendar)
        Assert.Contains("<option selected=""selected"" value=""March"">", objPage.Html)
        ' An ASP.NET Calendar postback names a day by its count of days since 1 January 2000. For
        ' 20 March 2027 that is 9862 days to 1 January 2027, plus 31 + 28 + 19, which gives 9940.
        Dim intDay As Integer = (New Date(2027, 3, 20) - New Date(2000, 1, 1)).Days
        objPage = objBrowser.PostBack(objPage, "__EVENTTARGET", "Calendar1", "__EVENTARGUMENT", intDay.ToString())
        ' The picked day comes back as a script variable with an empty time, and update() hands it
        ' to the calling field.
        Assert.Contains("var strSelectedDate = '03/20/2027', strSelectedTime = ''", objPage.Html)
        Assert.Contains("<script>update();</script>", objPage.Html)
    End Sub

    <Fact>
    Public Sub ManageFunctionCategory_AddedAndRemoved_ShowsInTheCategoryList()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        objBrowser.PostBack(objBrowser.Get("ManageFunctionCategory.aspx"), "txtFunctionCategory", "Gala " & strTag, "hdnSave", "1")
        ' The new category's ID is read from its click handler in the decoded list. A failed match
        ' gives an empty value, which the next line rejects.
        Dim strCategoryID As String = Regex.Match(WebUtility.HtmlDecode(objBrowser.Get("FunctionCategoryList.aspx").Html), "CmdRecordClick\(this, '(\d+)', 'Gala " & strTag & "'\)").Groups(1).Value
        Assert.NotEqual("", strCategoryID)
        ' The category is deleted by posting its ID with hdnDelete from a fresh manage page.
        objBrowser.PostBack(objBrowser.Get("ManageFunctionCategory.aspx"), "hdnFunctionCategoryID", strCategoryID, "hdnDelete", "1")
        Assert.DoesNotContain("Gala " & strTag, objBrowser.Get("FunctionCategoryList.aspx").Html)
    End Sub

    <Fact>
    Public Sub DocumentList_ListsAContractDocumentViewsAndDeletesIt()
        ' A random RecordID keeps this document apart from the other rows in the attachments
        ' table.
        Dim strRecordID As String = New Random().Next(13000, 999999).ToString()
        ' The 2048 bytes cycle through the values 0 to 250, so the downloaded copy can be compared
        ' byte for byte.
        Dim bytFile As Byte() = Enumerable.Range(0, 2048).Select(Function(i) CByte(i Mod 251)).ToArray()
        ' CreatedBy 1 is the user the list must name as "System Administrator".
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMAttachments (RecordID, SeqNum, FileName, FileSize, FileObject, CreatedBy, DateEntered) VALUES (@p0, 1, @p1, 2048, @p2, 1, GETDATE())", strRecordID, "Signed " & strTag & ".pdf", bytFile)
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim objPage As WebPage = objBrowser.Get("DocumentList.aspx?RecordID=" & strRecordID)
        Assert.Matches(">Signed " & strTag & ".pdf</a></td><td>2048</td><td>System Administrator</td>", objPage.Html)
        Dim strLink As String = WebUtility.HtmlDecode(Regex.Match(objPage.Html, "href=""(DocumentView\.aspx[^""]+)""").Groups(1).Value)
        ' A new WebClient sends no session cookie, so the document view is fetched here without
        ' the logon.
        Assert.Equal(bytFile, New WebClient().DownloadData(objSite.Url & strLink))
        ' Asking for sequence number 2, which was never stored, gives the page's not-found text.
        Assert.Contains("The document was not found.", objBrowser.Get(strLink.Replace("SeqNum=1", "SeqNum=2")).Html)
        ' Posting the document's sequence number in hdnSeqNum removes it from the list.
        Assert.DoesNotContain("Signed " & strTag, objBrowser.PostBack(objPage, "hdnSeqNum", "1").Html)
    End Sub

    ''' <summary>Saves a new venue with an address in New South Wales through Venue.aspx; gives its VenueID.</summary>
    Private Function SaveVenue(ByVal objBrowser As Browser, ByVal strName As String) As String
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("Venue.aspx"), "txtVenueName1", strName, "txtStreet1", "1 Quay St", "txtCity", "Sydney",
                                                     "selCountries", "1", "selStates", "2", "hdnSave", "1")
        ' After the save, the page stays open with the new ID in hdnVenueID.
        Return objPage.Fields()("hdnVenueID")
    End Function

    ''' <summary>Saves a new function at the venue, 30 days ahead at 7 pm, through Function.aspx; gives its FunctionID.</summary>
    Private Function SaveFunction(ByVal objBrowser As Browser, ByVal strName As String, ByVal strVenueID As String, ByVal strCategoryID As String) As String
        ' The date and time string here is what the function picker and list assertions expect
        ' back.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("Function.aspx"), "txtName", strName, "txtDate", strFutureDate & " 7:00:00 PM",
                                                     "hdnVenueID", strVenueID, "selCategory", strCategoryID, "hdnSave", "1")
        ' After the save, the page stays open with the new ID in hdnFunctionID.
        Return objPage.Fields()("hdnFunctionID")
    End Function

    Private Function NewOrganization(ByVal strName As String) As String
        ' The GUID is made here rather than by the database, so the caller gets it without a query
        ' back.
        Dim strOrganizationID As String = Guid.NewGuid().ToString()
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, CreatedBy, DateEntered, LastUpdated) VALUES (@p0, @p1, 1, GETDATE(), GETDATE())", New Guid(strOrganizationID), strName)
        Return strOrganizationID
    End Function

    ''' <summary>A contact (owned by the seeded group) with a business mailing address, and linked to the organization when one is given.</summary>
    Private Function NewContact(ByVal strFirstName As String, ByVal strLastName As String, ByVal strOrganizationID As String) As String
        Dim strContactID As String = Guid.NewGuid().ToString()
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, OwningGroupID, CreatedBy, DateEntered, LastUpdated) VALUES (@p0, @p1, @p2, 1, 1, GETDATE(), GETDATE())", New Guid(strContactID), strFirstName, strLastName)
        ' ParentTypeID 2 makes the contact the address's parent, and AddressNumber 1 is its first
        ' address.
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, AddressName, IsMailingAddress, DateEntered, LastUpdated) VALUES (NEWID(), @p0, 2, 1, 1, 'Business', 1, GETDATE(), GETDATE())", New Guid(strContactID))
        ' An empty organization ID skips the link. Alan's invitation then stores no organization,
        ' while Ada's and Grace's pages show theirs.
        If strOrganizationID <> "" Then
            StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationID, OrganizationNumber, IsPrimaryOrganization, DateEntered, LastUpdated) VALUES (@p0, @p1, 1, 1, GETDATE(), GETDATE())", New Guid(strContactID), New Guid(strOrganizationID))
        End If
        Return strContactID
    End Function

    ''' <summary>The name of the grid's check box in the row whose html holds the text.</summary>
    Private Shared Function CheckBoxOf(ByVal objPage As WebPage, ByVal strGrid As String, ByVal strCheckBox As String, ByVal strRowText As String) As String
        ' The pattern finds the first <tr> from which the text can be reached without crossing a
        ' </tr>, then runs lazily to that row's end.
        Dim objRow As Match = Regex.Match(objPage.Html, "<tr\b(?:(?!</tr>)[\s\S])*" & Regex.Escape(strRowText) & "[\s\S]*?</tr>")
        ' Grid check boxes are named like dgFunctions$ctl03$chkDelete. When no row or box matches,
        ' the name comes back empty.
        Return Regex.Match(objRow.Value, "name=""(" & strGrid & "\$ctl\d+\$" & strCheckBox & ")""").Groups(1).Value
    End Function

    Private Shared Function FunctionNumbers(ByVal objPage As WebPage) As String()
        ' From a cell like "<td>Page1a2b3c4d 21</td>", the pattern takes "21". The numbers are
        ' returned in page order.
        Return Regex.Matches(objPage.Html, "<td>Page\w+ (\d+)</td>").Cast(Of Match)().Select(Function(objMatch) objMatch.Groups(1).Value).ToArray()
    End Function

    ''' <summary>The body of the answer to a GET, as bytes.</summary>
    Private Shared Function Download(ByVal objBrowser As Browser, ByVal strPath As String) As Byte()
        ' The path is resolved against the site's base address. It is requested directly so the
        ' raw body arrives as bytes.
        Dim objRequest As HttpWebRequest = CType(WebRequest.Create(New Uri(New Uri(objBrowser.BaseUrl), strPath)), HttpWebRequest)
        ' Sharing the browser's cookie container sends its logon session with the request.
        objRequest.CookieContainer = objBrowser.Cookies
        ' GetResponse throws on an error status, so a refused download fails the test rather than
        ' returning a body.
        Using objResponse As WebResponse = objRequest.GetResponse(), objBody As New MemoryStream()
            objResponse.GetResponseStream().CopyTo(objBody)
            Return objBody.ToArray()
        End Using
    End Function
End Class
