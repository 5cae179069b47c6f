Imports System.IO
Imports Xunit

''' <summary>
''' The site's start and shell pages over HTTP (004): logon, the licence gate of main.aspx, the denied page, and
''' an error recorded by Application_Error, shown by ViewErrorReport and sent to the error-log service.
''' </summary>
<Collection("CRM site")>
Public Class StartPageTests
    ''' <summary>
    ''' The running site, handed in by xUnit for the "CRM site" collection.
    ''' </summary>
    Private ReadOnly objSite As CRMSite

    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    <Fact>
    Public Sub Logon_SeededAdministrator_IsSentOnWithLogonTicket()
        Dim objBrowser As Browser = objSite.Browser()
        ' Logon returns the answer to the logon post itself, so the redirect is seen rather than
        ' followed.
        Dim objPage As WebPage = objBrowser.Logon("admin", "admin")
        Assert.Equal(302, objPage.Status)
        Assert.EndsWith("/default.aspx", objPage.Location)
        ' The logon ticket is the .MONOAUTH cookie, kept in the browser's cookie container for the
        ' site's address.
        Assert.Contains(".MONOAUTH=", objBrowser.Cookies.GetCookieHeader(New Uri(objSite.Url)))
    End Sub

    <Fact>
    Public Sub Logon_WrongPassword_ShowsLogonError()
        Dim objPage As WebPage = objSite.Browser().Logon("admin", "wrong")
        ' A failed logon stays on the logon page with a 200 and shows the message instead of
        ' redirecting.
        Assert.Equal(200, objPage.Status)
        Assert.Equal("Invalid credentials, please re-enter.", objPage.Text("lblLabel1"))
        ' The password's case counts.
        Assert.Equal("Invalid credentials, please re-enter.", objSite.Browser().Logon("admin", "ADMIN").Text("lblLabel1"))
    End Sub

    <Fact>
    Public Sub Main_WithoutLicenceKey_EndsAtLicensePageWithInvalidKeyMessage()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        Dim objPage As WebPage = objBrowser.Get("main.aspx")
        Assert.Equal(302, objPage.Status)
        ' With no licence key in the seeded database, main.aspx sends even an administrator to the
        ' licence page with error=1.
        Assert.Equal("/License.aspx?error=1", objPage.Location)
        Assert.Equal("Invalid License Key.", objBrowser.Get(objPage.Location).Text("lblSysMessage"))
    End Sub

    <Fact>
    Public Sub Denied_ShowsPermissionAndSessionExpiredMessages()
        Dim objBrowser As Browser = objSite.Browser()
        Dim objPage As WebPage = objBrowser.Get("Denied.aspx")
        Assert.Contains("<h2>Permission Denied</h2>", objPage.Html)
        Assert.Contains("You do not have permission to view the page you have requested.", objPage.Html)
        ' ErrorID=1001 switches the page to the session-expired text; the lower-case path reaches
        ' the same page.
        objPage = objBrowser.Get("denied.aspx?ErrorID=1001")
        Assert.Contains("<h2>Session Expiried!</h2>", objPage.Html)
        Assert.Contains("Please login again.", objPage.Html)
    End Sub

    <Fact>
    Public Sub PageThatThrows_IsRecordedShownAndSentAsErrorReport()
        Dim objBrowser As Browser = objSite.Browser("admin", "admin")
        ' The page fails with a FormatException, and Application_Error redirects to OpenError.aspx
        ' carrying the new error's ID.
        Dim objPage As WebPage = objBrowser.Get("Transaction.aspx")
        Assert.Equal(302, objPage.Status)
        Assert.StartsWith(objSite.Url & "OpenError.aspx?ErrorID=", objPage.Location)
        ' The ID is everything after the first "=", the only one in the location.
        Dim strErrorID As String = objPage.Location.Substring(objPage.Location.IndexOf("=") + 1)

        Dim strReport As String = objBrowser.Get("ViewErrorReport.aspx?ReportID=" & strErrorID).Text("lblReport")
        Assert.Contains("Error Page:  /Transaction.aspx", strReport)
        Assert.Contains("System.FormatException", strReport)
        Assert.Contains("User: admin", strReport)

        objPage = objBrowser.Get("ApplicationError.aspx?ErrorID=" & strErrorID)
        ' hdnSend=1 sends the report, and the page answers by calling CmdReportSent on load.
        objPage = objBrowser.PostBack(objPage, "hdnSend", "1")
        Assert.Contains("onload=""CmdReportSent();""", objPage.Html)
        ' Single throws unless exactly one report file is in the error-log folder.
        Dim strSent As String = File.ReadAllText(Directory.GetFiles(objSite.ErrorLogFolder, "report-*.html").Single())
        Assert.Contains("/Transaction.aspx", strSent)
        Assert.Contains("System.FormatException", strSent)
        ' Sending the same report a second time still answers 200.
        Assert.Equal(200, objBrowser.PostBack(objPage, "hdnSend", "1").Status)
        objPage = objBrowser.Get("ViewErrorReport.aspx?ReportID=" & strErrorID)
        Assert.Equal(200, objPage.Status)
        ' Once sent, the viewer still answers but its report no longer shows the failing page.
        Assert.DoesNotContain("/Transaction.aspx", objPage.Text("lblReport"))
    End Sub
End Class
