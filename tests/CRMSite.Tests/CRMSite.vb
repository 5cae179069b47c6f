' Test support for the CRM site's tests: one site (004_VelveRex/src with 005 in modules/jalleVan) served through
' WebSite for the whole test assembly, with its own error-log service stand-in, and a small browser.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The served CRM site, shared by every test class marked &lt;Collection("CRM site")&gt;. The site address setting
''' (velverexurl) points at it and web.config's error-log address at the stand-in, whose reports land in ErrorLogFolder.
''' </summary>
Public NotInheritable Class CRMSite
    Implements IDisposable

    Public ReadOnly Url As String
    Public ReadOnly ErrorLogFolder As String
    Public ReadOnly ConnectionString As String = StandIn.ConnectionString("VelveRex")
    Private ReadOnly objSite As WebSite
    Private ReadOnly objErrorLog As Process

    Public Sub New()
        Dim intErrorLogPort As Integer = StandIn.FreePort()
        ErrorLogFolder = Path.Combine(Path.GetTempPath(), "errorlog-" & Guid.NewGuid().ToString("N"))
        objErrorLog = Process.Start(New ProcessStartInfo("dotnet", """" & Path.Combine(StandIn.RepoRoot(), "stubs/ErrorLog/bin/Debug/ErrorLog.dll") & """ --port " & intErrorLogPort & " --data """ & ErrorLogFolder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        objErrorLog.StandardOutput.ReadLine()  ' its first line says it listens
        objSite = New WebSite("004_VelveRex/src", "127.0.0.1:8089/", "127.0.0.1:" & intErrorLogPort & "/")
        Url = objSite.Url
        StandIn.RunSql(ConnectionString, "UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = 'velverexurl'", Url)
        ' The contact and organization pages load 005's custom controls (read at Application_Start, before any request).
        StandIn.RunSql(ConnectionString, "UPDATE tbl_ApplicationSettings SET Value1 = 'True' WHERE Name = 'enablecustomcontrols'")
    End Sub

    ''' <summary>A new browser (own cookies) on the site; with a user name, logged on through Logon1.aspx.</summary>
    Public Function Browser(Optional ByVal strUsername As String = "", Optional ByVal strPassword As String = "") As Browser
        Dim objBrowser As New Browser(Url)
        If strUsername <> "" Then
            Dim objPage As WebPage = objBrowser.Logon(strUsername, strPassword)
            If objPage.Status <> 302 Then Throw New InvalidOperationException("logon as " & strUsername & " failed: " & objPage.Html)
        End If
        Return objBrowser
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        objSite.Dispose()
        If Not objErrorLog.HasExited Then objErrorLog.Kill()
        If Directory.Exists(ErrorLogFolder) Then Directory.Delete(ErrorLogFolder, True)
    End Sub
End Class

<CollectionDefinition("CRM site")>
Public Class CRMSiteCollection
    Implements ICollectionFixture(Of CRMSite)
End Class

''' <summary>A page as the server sent it: status, redirect target, body, and the fields of its form.</summary>
Public Class WebPage
    Public Url As String
    Public Status As Integer
    Public Location As String
    Public Html As String
    Public ContentType As String

    ''' <summary>The form's fields as a browser would post them: hidden, text and password inputs, checked boxes
    ''' and radios, the selected option of each select, textareas. Buttons are left out (a postback adds the one it clicks).</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim objFields As New Dictionary(Of String, String)
        For Each objInput As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim strType As String = Attribute(objInput.Value, "type").ToLowerInvariant()
            Dim strName As String = Attribute(objInput.Value, "name")
            If strName = "" OrElse strType = "submit" OrElse strType = "button" OrElse strType = "image" Then Continue For
            If (strType = "checkbox" OrElse strType = "radio") AndAlso Not Regex.IsMatch(objInput.Value, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            objFields(strName) = If(objInput.Value.Contains("value="), Attribute(objInput.Value, "value"), If(strType = "checkbox" OrElse strType = "radio", "on", ""))
        Next
        For Each objSelect As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim objOption As Match = Regex.Match(objSelect.Groups(2).Value, "<option\b[^>]*\bselected\b[^>]*>", RegexOptions.IgnoreCase)
            If Not objOption.Success Then objOption = Regex.Match(objSelect.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            If objOption.Success Then objFields(Attribute(objSelect.Groups(1).Value, "name")) = Attribute(objOption.Value, "value")
        Next
        For Each objArea As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            objFields(Attribute(objArea.Groups(1).Value, "name")) = WebUtility.HtmlDecode(objArea.Groups(2).Value)
        Next
        Return objFields
    End Function

    ''' <summary>The text inside the element with this id (tags removed, entities decoded).</summary>
    Public Function Text(ByVal strID As String) As String
        ' The element's body runs to its own end tag: elements of the same name inside it are counted (balancing groups).
        Dim objElement As Match = Regex.Match(Html, "<(?<t>\w+)\b[^>]*\bid=""" & Regex.Escape(strID) & """[^>]*>(?<b>(?:<\k<t>\b[^>]*>(?<d>)|</\k<t>>(?<-d>)|(?!</?\k<t>\b).)*(?(d)(?!)))</\k<t>>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return WebUtility.HtmlDecode(Regex.Replace(objElement.Groups("b").Value, "<[^>]+>", " ")).Trim()
    End Function

    Private Shared Function Attribute(ByVal strTag As String, ByVal strName As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(strTag, "\b" & strName & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value)
    End Function
End Class

''' <summary>A browser without script: keeps cookies (session, logon ticket), does not follow redirects by itself.</summary>
Public Class Browser
    Public ReadOnly BaseUrl As String
    Public ReadOnly Cookies As New CookieContainer()

    Public Sub New(ByVal strBaseUrl As String)
        BaseUrl = strBaseUrl
    End Sub

    Public Function [Get](ByVal strPath As String) As WebPage
        Return Send(New Uri(New Uri(BaseUrl), strPath).ToString(), Nothing, Nothing)
    End Function

    ''' <summary>Posts these fields (url-encoded) to the page.</summary>
    Public Function Post(ByVal strPath As String, ByVal objFields As Dictionary(Of String, String)) As WebPage
        Dim strBody As New StringBuilder()
        For Each objField As KeyValuePair(Of String, String) In objFields
            strBody.Append(If(strBody.Length = 0, "", "&") & Uri.EscapeDataString(objField.Key) & "=" & Uri.EscapeDataString(objField.Value))
        Next
        Return Send(New Uri(New Uri(BaseUrl), strPath).ToString(), Encoding.UTF8.GetBytes(strBody.ToString()), "application/x-www-form-urlencoded")
    End Function

    ''' <summary>Posts the page's form back to its action with all its fields (__VIEWSTATE, __EVENTVALIDATION, inputs ...),
    ''' changed or added by the name/value pairs given: name a button with its value to click it, or set
    ''' __EVENTTARGET (and __EVENTARGUMENT) for a control that posts back through __doPostBack.</summary>
    Public Function PostBack(ByVal objPage As WebPage, ByVal ParamArray strPairs() As String) As WebPage
        Dim objFields As Dictionary(Of String, String) = objPage.Fields()
        For intPair As Integer = 0 To strPairs.Length - 2 Step 2
            objFields(strPairs(intPair)) = strPairs(intPair + 1)
        Next
        If Not objFields.ContainsKey("__EVENTTARGET") Then objFields("__EVENTTARGET") = ""
        If Not objFields.ContainsKey("__EVENTARGUMENT") Then objFields("__EVENTARGUMENT") = ""
        Return Post(FormAction(objPage), objFields)
    End Function

    ''' <summary>Posts the page's form to its action as multipart/form-data, as a browser sends a chosen file: all its
    ''' fields, with this file in the file field named.</summary>
    Public Function PostFile(ByVal objPage As WebPage, ByVal strFileField As String, ByVal strFileName As String, ByVal strContentType As String, ByVal bytContent As Byte()) As WebPage
        Dim strBoundary As String = "----" & Guid.NewGuid().ToString("N")
        Dim objFields As Dictionary(Of String, String) = objPage.Fields()
        objFields.Remove(strFileField)
        Using objBody As New MemoryStream()
            Dim Write = Sub(strText As String)
                            Dim bytText As Byte() = Encoding.UTF8.GetBytes(strText)
                            objBody.Write(bytText, 0, bytText.Length)
                        End Sub
            For Each objField As KeyValuePair(Of String, String) In objFields
                Write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & objField.Key & """" & vbCrLf & vbCrLf & objField.Value & vbCrLf)
            Next
            Write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & strFileField & """; filename=""" & strFileName & """" & vbCrLf & "Content-Type: " & strContentType & vbCrLf & vbCrLf)
            objBody.Write(bytContent, 0, bytContent.Length)
            Write(vbCrLf & "--" & strBoundary & "--" & vbCrLf)
            Return Send(FormAction(objPage), objBody.ToArray(), "multipart/form-data; boundary=" & strBoundary)
        End Using
    End Function

    Private Shared Function FormAction(ByVal objPage As WebPage) As String
        Dim strAction As String = WebUtility.HtmlDecode(Regex.Match(objPage.Html, "<form\b[^>]*\baction=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value)
        Return New Uri(New Uri(objPage.Url), strAction).ToString()
    End Function

    ''' <summary>Logs on through Logon1.aspx; a right user name and password answer with a redirect (302).</summary>
    Public Function Logon(ByVal strUsername As String, ByVal strPassword As String) As WebPage
        Return PostBack([Get]("Logon1.aspx"), "txtUsername", strUsername, "txtPassword", strPassword, "btnLogon", "Log on")
    End Function

    Private Function Send(ByVal strUrl As String, ByVal bytBody As Byte(), ByVal strContentType As String) As WebPage
        Dim objRequest As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
        objRequest.CookieContainer = Cookies
        objRequest.AllowAutoRedirect = False
        objRequest.Timeout = 120000
        If bytBody IsNot Nothing Then
            objRequest.Method = "POST"
            objRequest.ContentType = strContentType
            objRequest.GetRequestStream().Write(bytBody, 0, bytBody.Length)
        End If
        Dim objResponse As HttpWebResponse
        Try
            objResponse = CType(objRequest.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            objResponse = CType(ex.Response, HttpWebResponse)
        End Try
        Using objResponse
            Using objReader As New StreamReader(objResponse.GetResponseStream())
                Return New WebPage With {.Url = strUrl, .Status = CInt(objResponse.StatusCode), .Location = objResponse.Headers("Location"), .ContentType = objResponse.ContentType, .Html = objReader.ReadToEnd()}
            End Using
        End Using
    End Function
End Class
