Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports Xunit

''' <summary>
''' The CRM site's reports and tools over HTTP (004): a report stored through manage_report, listed, run on the
''' dashboard and exported, the pie chart, system information, the button bar and the text editor pages.
''' </summary>
<Collection("CRM site")>
Public Class ReportToolTests
    ''' <summary>
    ''' The running site, handed in by xUnit for the "CRM site" collection.
    ''' </summary>
    Private ReadOnly objSite As CRMSite

    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    <Fact>
    Public Sub Report_StoredListedRunOnDashboardExportedToExcelAndDeleted()
        ' Eight hex digits of a new GUID make the last name unique, so the report's WHERE clause
        ' sees only the two contacts inserted below.
        Dim strLastName As String = "Rep" & Guid.NewGuid().ToString("N").Substring(0, 8)
        For Each strFirstName As String In {"Ada", "Bob"}
            StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, DateEntered, LastUpdated) VALUES (NEWID(), @p0, @p1, GETDATE(), GETDATE())", strFirstName, strLastName)
        Next
        ' [FREETEXT] in the title is filled from the posted free text, and ORDER BY FirstName puts
        ' Ada's row before Bob's.
        Dim strReport As String = "<SystemReport><ReportTitle>Contacts " & strLastName & "</ReportTitle><Report><Title>Named [FREETEXT]</Title>" _
            & "<Query>SELECT FirstName, LastName FROM tbl_VCRMContact WHERE LastName = '" & strLastName & "' ORDER BY FirstName</Query></Report></SystemReport>"
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")

        ' lstType 2 and the ticked status box are stored as Security = 2 and Status = 1, which the
        ' query below looks for; the page answers with a redirect to /close.htm.
        Dim objPage As WebPage = objBrowser.PostBack(objBrowser.Get("manage_report.aspx?reportid=0"), "txtReportName", "Quarterly " & strLastName, "txtDescription", "", "txtReport", strReport, "lstType", "2", "cboxStatus", "on")
        Assert.Equal("/close.htm", objPage.Location)
        Dim intReportID As Integer = CInt(StandIn.RunSql(objSite.ConnectionString, "SELECT ReportID FROM tbl_Reports WHERE ReportName = @p0 AND Security = 2 AND Status = 1", "Quarterly " & strLastName))
        ' The list writes each report's select call with its apostrophes encoded as &#39;, so the
        ' expected text carries them encoded too.
        Assert.Contains("cmdSelect(this, &#39;" & intReportID & "&#39;, &#39;Quarterly " & strLastName & "&#39;);", objBrowser.Get("report_list.aspx?alpha=17").Html)

        ' Stored: the report runs at once for printing.
        objPage = objBrowser.Get("dashboard.aspx?reportid=" & intReportID)
        ' Ada's cells must be followed by Bob's in the next row, so a lost order or a row with
        ' another last name fails the match.
        Assert.Matches("<td[^>]*>Ada</td><td[^>]*>" & strLastName & "</td>\s*</tr><tr[^>]*><td[^>]*>Bob</td>", objPage.Html)
        ' The date lists run to this year, which the end date shows.
        Assert.Equal(CStr(Now.Year), objBrowser.Get("dashboard.aspx").Fields()("field7"))
        ' Posted, with its free text, to Excel: the report table alone.
        objPage = objBrowser.PostBack(objBrowser.Get("dashboard.aspx"), "txtReport", strReport, "txtFreeText", "the test", "startDate", "2026-01-01", "endDate", "2026-02-01", "txtPrint", "1", "rbExport", "rbExport3")
        ' Choosing rbExport3 turns the same postback into an Excel download instead of the
        ' dashboard page.
        Assert.Equal("application/vnd.ms-excel", objPage.ContentType)
        ' Starting at the heading and holding no form, the download carries the report alone
        ' without the page shell.
        Assert.StartsWith("<span class=""heading2"">Contacts " & strLastName, objPage.Html)
        Assert.Contains("Named the test", objPage.Html)
        Assert.Contains(">Bob</td>", objPage.Html)
        Assert.DoesNotContain("<form", objPage.Html)

        objBrowser.Get("report_list.aspx?del=1&reportid=" & intReportID)
        ' RunSql is expected to give Nothing when no row matches, so this proves the GET with
        ' del=1 removed the report.
        Assert.Null(StandIn.RunSql(objSite.ConnectionString, "SELECT ReportID FROM tbl_Reports WHERE ReportID = @p0", intReportID))
    End Sub

    <Fact>
    Public Sub Report_WritingQueryIsInvalidAndUserCannotSaveReports()
        Dim strLastName As String = "Del" & Guid.NewGuid().ToString("N").Substring(0, 8)
        StandIn.RunSql(objSite.ConnectionString, "INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, DateEntered, LastUpdated) VALUES (NEWID(), 'Kept', @p0, GETDATE(), GETDATE())", strLastName)
        Dim objAdmin As Browser = objSite.Browser("admin", "admin")
        ' Even an administrator's report is refused when its query writes, and the contact it
        ' targets stays in the table.
        Dim objPage As WebPage = objAdmin.PostBack(objAdmin.Get("dashboard.aspx"), "txtReport", "<SystemReport><Report><Query>DELETE FROM tbl_VCRMContact WHERE LastName = '" & strLastName & "'</Query></Report></SystemReport>", "startDate", "2026-01-01", "endDate", "2026-02-01")
        Assert.Contains("Invalid Report", objPage.Html)
        Assert.Equal("Kept", StandIn.RunSql(objSite.ConnectionString, "SELECT FirstName FROM tbl_VCRMContact WHERE LastName = @p0", strLastName))
        ' A user's report box is read-only, so a report that he posts does not run.
        Dim objBrowser As Browser = objSite.Browser("user", "user")
        ' This query only reads; it is refused because the poster is a plain user.
        objPage = objBrowser.PostBack(objBrowser.Get("dashboard.aspx"), "txtReport", "<SystemReport><Report><Query>SELECT FirstName FROM tbl_VCRMContact WHERE LastName = '" & strLastName & "'</Query></Report></SystemReport>", "startDate", "2026-01-01", "endDate", "2026-02-01")
        Assert.Contains("Invalid Report", objPage.Html)
        Assert.DoesNotContain(">Kept<", objPage.Html)

        objPage = objBrowser.Get("manage_report.aspx?reportid=0")
        Assert.Contains("disabled=""disabled""", objPage.Html)
        ' The save still ends at /close.htm, so only the table shows that nothing was stored.
        Assert.Equal("/close.htm", objBrowser.PostBack(objPage, "txtReportName", "Not saved by a user", "lstType", "2").Location)
        Assert.Null(StandIn.RunSql(objSite.ConnectionString, "SELECT ReportID FROM tbl_Reports WHERE ReportName = 'Not saved by a user'"))
    End Sub

    <Fact>
    Public Sub DrawGraph_ThreeValues_GifWithThreeSlices()
        ' A bare WebClient has no logon cookie, so the chart is fetched anonymously.
        Using objClient As New WebClient()
            Dim bytGif As Byte() = objClient.DownloadData(objSite.Url & "drawgraph.aspx?Values=North-360,South-240,West-120")
            Assert.Equal("image/gif", objClient.ResponseHeaders("Content-Type"))
            Using objImage As New Bitmap(New MemoryStream(bytGif))
                Assert.Equal(ImageFormat.Gif.Guid, objImage.RawFormat.Guid)
                ' The pie is centred at (110,110) in the left half of the image.
                Assert.Equal(New Size(440, 220), objImage.Size)
                ' The slices around the centre (110,110): North from 0 to 120 degrees, West to 240, South to 360.
                Dim intNorth As Integer = objImage.GetPixel(140, 162).ToArgb()
                Dim intWest As Integer = objImage.GetPixel(50, 110).ToArgb()
                Dim intSouth As Integer = objImage.GetPixel(140, 58).ToArgb()
                Dim intBackground As Integer = objImage.GetPixel(430, 210).ToArgb()
                ' Four distinct colours, with the far bottom-right corner as background, mean each
                ' slice differs from the others and from the background.
                Assert.Equal(4, {intNorth, intWest, intSouth, intBackground}.Distinct().Count())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Sysinfo_EmptyLicenceUsersAndMailOutHeartbeat()
        StandIn.RunSql(objSite.ConnectionString, "UPDATE tbl_ServiceState SET VelveRexMailOut = '2026-03-04 05:06:07' WHERE RecID = 1")
        Dim objPage As WebPage = objSite.Browser().Get("sysinfo.aspx")
        ' Clearing the heartbeat before any assertion can fail leaves the row NULL for other
        ' tests.
        StandIn.RunSql(objSite.ConnectionString, "UPDATE tbl_ServiceState SET VelveRexMailOut = NULL WHERE RecID = 1")
        Assert.Equal(200, objPage.Status)
        ' The seeded database holds no licence key, so the key label is empty and the user count
        ' is 0.
        Assert.Equal("", objPage.Text("lblLicenseKey"))
        Assert.Equal("0", objPage.Text("lblLicenseUsers"))
        ' The stored value shows month first, with a 12-hour clock and no leading zero on the
        ' hour.
        Assert.Equal("03/04/2026 5:06:07 AM", objPage.Text("lblBelroLorMailOut"))
    End Sub

    <Fact>
    Public Sub CustomButtonBar_ButtonsFromXmlWithSystemLabels()
        Dim objPage As WebPage = objSite.Browser().Get("Custom_Button_Bar.aspx")
        ' Each button is a table cell whose onclick opens its page in a named window; its label
        ' keeps a leading space.
        Assert.Contains("<td onclick=""window.open('Contact.aspx', 'contact', 'width=800,height=600,resizable=yes')""> New Contact</td>", objPage.Html)
        Assert.Contains("<td onclick=""window.open('reportsmain.aspx', 'reports');""> Reports</td>", objPage.Html)
    End Sub

    <Fact>
    Public Sub TextEditor_PostedTextInEditorAndItsPopups()
        Dim objBrowser As Browser = objSite.Browser("user", "user")
        ' dfield names the field the editor writes back to, and edittxt is the markup to edit.
        Dim objPage As WebPage = objBrowser.Post("versaedit.aspx", New Dictionary(Of String, String) From {{"dfield", "txtNotes"}, {"edittxt", "<p>Dear <b>Ada</b> &amp; co</p>"}})
        ' The markup comes back unchanged, encoded ampersand included, and the page's script
        ' addresses the element named by dfield.
        Assert.Equal("<p>Dear <b>Ada</b> &amp; co</p>", objPage.Fields()("edittxt"))
        Assert.Contains("getElementById('txtNotes')", objPage.Html)
        Assert.Contains(">AlreRen 1</span></li><li><a href=""javascript:CmdSave();"">Save to Field</a>", objPage.Html)

        Assert.Contains("cmdSelectCell(this, 32);""><DIV ID=Layer32>A</DIV>", objBrowser.Get("versaeditcharmap.aspx").Html)
        ' The palette keeps the mode from the query string in its hidden field.
        Assert.Equal("2", objBrowser.Get("ixvadorEditColourPalette.aspx?mode=2").Fields()("hdnMode"))
        Assert.Equal(200, objBrowser.Get("ixvadorEditlink.aspx").Status)
    End Sub
End Class
