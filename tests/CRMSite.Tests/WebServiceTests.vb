Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports Xunit

''' <summary>
''' The CRM's asmx services over HTTP on the running site (004): for each, a call that finds the rows entered here
''' and one that finds nothing (HTTP GET, POST and SOAP, as the pages' scripts call them); the active-session count
''' and the administrator-only counts of archived records.
''' </summary>
<Collection("CRM site")>
Public Class WebServiceTests
    ''' <summary>
    ''' The running site, handed in by xUnit for the "CRM site" collection.
    ''' </summary>
    Private ReadOnly objSite As CRMSite
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own tag; names carrying it
    ''' match only rows that test inserted.
    ''' </summary>
    Private ReadOnly strTag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal objCRMSite As CRMSite)
        objSite = objCRMSite
    End Sub

    <Fact>
    Public Sub VelveRex_CountActiveSessions_CountsALoggedOnSessionOnly()
        ' Clearing every user's LastLogon gives a known count of zero for an anonymous call.
        Sql("UPDATE tbl_Users SET LastLogon = NULL")
        Assert.Equal("0", CallGet("VelveRex.asmx/CountActiveSessions").DocumentElement.InnerText)
        ' A browser logged on as admin makes the count one.
        Assert.Equal("1", CallGet("VelveRex.asmx/CountActiveSessions", objSite.Browser("admin", "admin")).DocumentElement.InnerText)
        ' The logon wrote LastLogon back as a date and time.
        Assert.IsType(Of DateTime)(Sql("SELECT LastLogon FROM tbl_Users WHERE Username = 'admin'"))
    End Sub

    <Fact>
    Public Sub CountArchived_AnswersAnAdministratorOnly()
        ' Both records are archived: the contact through ToBeDeleted True, the organization
        ' through ToBeDeleted 1.
        NewContact("Archie", "Ved", True)
        Sql("INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, ToBeDeleted, DateEntered, LastUpdated) VALUES (@p0, 'Archived org', 1, GETDATE(), GETDATE())", Guid.NewGuid())
        For Each strPath As String In {"wsCheckContact.asmx/CountArchivedContacts", "wsCheckOrganization.asmx/CountArchivedOrganizations"}
            ' Other tests' archived rows can raise the count, so an administrator's answer is only
            ' checked for being non-zero.
            Assert.NotEqual("0", CallGet(strPath, objSite.Browser("admin", "admin")).DocumentElement.InnerText)
            ' A plain user gets 0 although archived rows exist.
            Assert.Equal("0", CallGet(strPath, objSite.Browser("user", "user")).DocumentElement.InnerText)
        Next
    End Sub

    <Fact>
    Public Sub wsCheckAddress_GetAddressDetails_FindsTheParentsAddressByNumber()
        Dim strContactID As String = NewContact("Addie", "Ress", False)
        ' ParentType 2 is the parent type NewContact gives a contact's address; each call appends
        ' its own address number.
        Dim strPath As String = "wsCheckAddress.asmx/GetAddressDetails?ParentID=" & strContactID & "&ParentType=2&AddressNum="
        ' Address 1 is the one NewContact made, with the tagged town.
        Assert.Equal("Town" & strTag, CallGet(strPath & "1").SelectSingleNode("/NewDataSet/Table/City").InnerText)
        ' There is no address 2, and the service answers with a NotFound element instead of an
        ' empty set.
        Assert.NotNull(CallGet(strPath & "2").SelectSingleNode("/NewDataSet/NotFound"))
    End Sub

    <Fact>
    Public Sub wsCheckCategories_GetSecondaryCategories_FindsTheCategorySet()
        Sql("INSERT INTO tbl_VCRMOrganizationPrimaryCategory (PrimaryCategory) VALUES (@p0)", "Primary" & strTag)
        Sql("INSERT INTO tbl_VCRMOrganizationSecondaryCategory (SecondaryCategory) VALUES (@p0)", "Secondary" & strTag)
        ' The primary category's ID is read back by its tagged name.
        Dim intPrimaryID As Integer = CInt(Sql("SELECT PrimaryCategoryID FROM tbl_VCRMOrganizationPrimaryCategory WHERE PrimaryCategory = @p0", "Primary" & strTag))
        ' The set links the two categories for parent type 1 only; the insert selects the
        ' secondary ID itself, so it need not be read first.
        Sql("INSERT INTO tbl_VCRMCategorySets (ParentTypeID, PrimaryCategoryID, SecondaryCategoryID) SELECT 1, @p0, SecondaryCategoryID FROM tbl_VCRMOrganizationSecondaryCategory WHERE SecondaryCategory = @p1", intPrimaryID, "Secondary" & strTag)
        Assert.Equal("Secondary" & strTag, CallGet("wsCheckCategories.asmx/GetSecondaryCategories?intPrimaryCategoryID=" & intPrimaryID & "&intParentTypeID=1").SelectSingleNode("/NewDataSet/Table/SecondaryCategory").InnerText)
        ' Asked under parent type 2, the service finds no set.
        Assert.NotNull(CallGet("wsCheckCategories.asmx/GetSecondaryCategories?intPrimaryCategoryID=" & intPrimaryID & "&intParentTypeID=2").SelectSingleNode("/NewDataSet/NotFound"))
    End Sub

    <Fact>
    Public Sub wsCheckContact_GetContactByName_FindsAContactWithAMailingAddress()
        Dim strContactID As String = NewContact("Connie", "Tact" & strTag, False)
        ' The full name is first, middle and last, matching the 'M' that NewContact stores as
        ' middle name; EscapeDataString turns the spaces into %20.
        Dim objAnswer As XmlDocument = CallGet("wsCheckContact.asmx/GetContactByName?strFullName=" & Uri.EscapeDataString("Connie M Tact" & strTag))
        Assert.Equal(strContactID, objAnswer.SelectSingleNode("/NewDataSet/Table/ContactID").InnerText)
        Assert.NotNull(CallGet("wsCheckContact.asmx/GetContactByName?strFullName=Nobody" & strTag).SelectSingleNode("/NewDataSet/NotFound"))
    End Sub

    <Fact>
    Public Sub wsCheckContact_GetPrimaryContactList_FindsKnownNamesAndKeepsUnknownOnes()
        Dim strContactID As String = NewContact("Prim", "Ary" & strTag, False)
        ' Names are separated by "; ", and one Table comes back per name, in the order given.
        Dim objTables As XmlNodeList = CallGet("wsCheckContact.asmx/GetPrimaryContactList?FullName=" & Uri.EscapeDataString("Prim Ary" & strTag & "; Nobody" & strTag)).SelectNodes("/NewDataSet/Table")
        ' A known name gives its contact's ID.
        Assert.Equal(strContactID, objTables(0).SelectSingleNode("ContactID").InnerText)
        ' An unknown name comes back as typed in an UnknownUser element, without the space after
        ' the semicolon.
        Assert.Equal("Nobody" & strTag, objTables(1).SelectSingleNode("UnknownUser").InnerText)
    End Sub

    <Fact>
    Public Sub wsCheckFunction_GetFunctionByName_FindsUpcomingFunctionsOnly()
        ' One function ten days ahead and one ten days back, told apart by the end of the name.
        For Each intDays As Integer In {10, -10}
            Sql("INSERT INTO tbl_VCRMFunction (FunctionID, FunctionName, FunctionDate, DateEntered, LastUpdated) VALUES (@p0, @p1, @p2, GETDATE(), GETDATE())", Guid.NewGuid(), "Gala" & strTag & If(intDays > 0, " upcoming", " past"), Now.AddDays(intDays))
        Next
        ' The tagged prefix matches both names, yet only the upcoming one is listed.
        Dim objNames As XmlNodeList = CallGet("wsCheckFunction.asmx/GetFunctionByName?FunctionName=Gala" & strTag).SelectNodes("/NewDataSet/Table/FunctionName")
        Assert.Equal(1, objNames.Count)
        Assert.Equal("Gala" & strTag & " upcoming", objNames(0).InnerText)
        ' Asked by its full name, the past function is still not found.
        Assert.NotNull(CallGet("wsCheckFunction.asmx/GetFunctionByName?FunctionName=" & Uri.EscapeDataString("Gala" & strTag & " past")).SelectSingleNode("/NewDataSet/NotFound"))
    End Sub

    <Fact>
    Public Sub wsCheckMaintenance_GetAvailableMaintenanceNotes_ListsRecordsDueThisMinute()
        Dim strDueID As String = NewContact("Main", "Tenance", False)
        Dim strLaterID As String = NewContact("Later", "Tenance", False)
        CallGet("wsCheckMaintenance.asmx/GetAvailableMaintenanceNotes")  ' built on its first call: the next one is quick
        ' The updates and the second call must fall in the same minute; at second 55, for example,
        ' the test sleeps (61 - 55) * 1000 = 6000 ms and goes on at about second 1 of the next
        ' minute.
        If Now.Second > 50 Then Threading.Thread.Sleep((61 - Now.Second) * 1000)
        ' GETDATE() sets the due time on the database's own clock, the same clock the service
        ' reads.
        Sql("UPDATE tbl_VCRMContact SET ScheduledMaintenance = GETDATE() WHERE ContactID = @p0", New Guid(strDueID))
        ' The later contact is due an hour from now and must be left out.
        Sql("UPDATE tbl_VCRMContact SET ScheduledMaintenance = DATEADD(hh, 1, GETDATE()) WHERE ContactID = @p0", New Guid(strLaterID))
        Dim strAnswer As String = CallGet("wsCheckMaintenance.asmx/GetAvailableMaintenanceNotes").OuterXml
        ' A due contact is listed by parent type 2 and its ID.
        Assert.Contains("<ParentTypeID>2</ParentTypeID><ParentID>" & strDueID & "</ParentID>", strAnswer)
        Assert.DoesNotContain(strLaterID, strAnswer)
    End Sub

    <Fact>
    Public Sub wsCheckMaintenance_NotifyLicenseExpiry_ListsLicencesExpiredTwoMonthsAgo()
        Dim strExpiredID As String = NewContact("Ex", "Pired" & strTag, False)
        Dim strCurrentID As String = NewContact("Cur", "Rent" & strTag, False)
        ' A tagged course, found by name in the insert below.
        Sql("INSERT INTO tbl_OBTAFENCourses (CourseName) VALUES (@p0)", "Course" & strTag)
        For Each strID As String In {strExpiredID, strCurrentID}
            ' The expired contact's licence ended three months back and the current one's ends a
            ' month ahead.
            Sql("INSERT INTO tbl_OBTAFENContactTraining (ContactID, CourseID, LicenseExpiry) SELECT @p0, CourseID, @p1 FROM tbl_OBTAFENCourses WHERE CourseName = @p2", New Guid(strID), Now.AddMonths(If(strID = strExpiredID, -3, 1)), "Course" & strTag)
        Next
        Dim strAnswer As String = CallGet("wsCheckMaintenance.asmx/NotifyLicenseExpiry").OuterXml
        ' The listing gives the course, first name and last name, in that order, for the expired
        ' licence.
        Assert.Contains("<CourseName>Course" & strTag & "</CourseName><FirstName>Ex</FirstName><LastName>Pired" & strTag & "</LastName>", strAnswer)
        Assert.DoesNotContain(strCurrentID, strAnswer)
    End Sub

    <Fact>
    Public Sub wsCheckOrganization_GetOrganizationByName_FindsByEitherName()
        Dim strOrganizationID As String = Guid.NewGuid().ToString()
        ' Name1 and Name2 differ, so a hit on the Name2 text shows the search covers the second
        ' name.
        Sql("INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, Name2, ToBeDeleted, DateEntered, LastUpdated) VALUES (@p0, @p1, @p2, 0, GETDATE(), GETDATE())", New Guid(strOrganizationID), "Widgets" & strTag, "Trading" & strTag)
        ' ContactID is sent empty.
        Dim objAnswer As XmlDocument = CallGet("wsCheckOrganization.asmx/GetOrganizationByName?ContactID=&OrganizationName=Trading" & strTag)
        Assert.Equal(strOrganizationID, objAnswer.SelectSingleNode("/NewDataSet/Table/OrganizationID").InnerText)
        ' The answer still carries Name1.
        Assert.Equal("Widgets" & strTag, objAnswer.SelectSingleNode("/NewDataSet/Table/Name1").InnerText)
        Assert.NotNull(CallGet("wsCheckOrganization.asmx/GetOrganizationByName?ContactID=&OrganizationName=Nobody" & strTag).SelectSingleNode("/NewDataSet/NotFound"))
        ' A name with an ampersand is found as typed.
        Dim strAmpersandID As String = Guid.NewGuid().ToString()
        Sql("INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, Name2, ToBeDeleted, DateEntered, LastUpdated) VALUES (@p0, @p1, '', 0, GETDATE(), GETDATE())", New Guid(strAmpersandID), "Bolts & Nuts" & strTag)
        ' EscapeDataString sends the ampersand as %26, so "Bolts & Nuts" stays one value instead
        ' of splitting the query string.
        Assert.Equal(strAmpersandID, CallGet("wsCheckOrganization.asmx/GetOrganizationByName?ContactID=&OrganizationName=" & Uri.EscapeDataString("Bolts & Nuts" & strTag)).SelectSingleNode("/NewDataSet/Table/OrganizationID").InnerText)
    End Sub

    <Fact>
    Public Sub wsCheckUser_GetUserData_FindsUsersByFullName()
        ' Username and last name are the same tagged text, so "Ursula User" plus the tag is the
        ' user's full name.
        Sql("INSERT INTO tbl_Users (UserType, Username, Password, FirstName, LastName) VALUES (3, @p0, 'x', 'Ursula', @p0)", "User" & strTag)
        Dim objAnswer As XmlDocument = CallPost("wsCheckUser.asmx/GetUserData", "SearchString", "Ursula User" & strTag, "mode", "3")
        ' This service answers under a UserData root, and the expected ID is read from the table.
        Assert.Equal(Sql("SELECT UserID FROM tbl_Users WHERE Username = @p0", "User" & strTag).ToString(), objAnswer.SelectSingleNode("/UserData/Table/UserID").InnerText)
        ' No match gives no Table node at all, unlike the NotFound answers of the other services.
        Assert.Null(CallPost("wsCheckUser.asmx/GetUserData", "SearchString", "Nobody" & strTag, "mode", "3").SelectSingleNode("/UserData/Table"))
    End Sub

    <Fact>
    Public Sub wsCheckVenue_GetVenueByName_FindsTheVenueAndItsAddress()
        Dim strVenueID As String = Guid.NewGuid().ToString(), strAddressID As String = Guid.NewGuid().ToString()
        Sql("INSERT INTO tbl_VCRMVenue (VenueID, VenueName1, ToBeDeleted, DateEntered, LastUpdated) VALUES (@p0, @p1, 0, GETDATE(), GETDATE())", New Guid(strVenueID), "Hall" & strTag)
        ' The venue's address uses parent type 3 and address number 1.
        Sql("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, DateEntered, LastUpdated) VALUES (@p0, @p1, 3, 1, GETDATE(), GETDATE())", New Guid(strAddressID), New Guid(strVenueID))
        Dim objAnswer As XmlDocument = CallGet("wsCheckVenue.asmx/GetVenueByName?VenueName=Hall" & strTag)
        Assert.Equal(strAddressID, objAnswer.SelectSingleNode("/NewDataSet/Table/AddressID").InnerText)
        Assert.Equal(strVenueID, objAnswer.SelectSingleNode("/NewDataSet/Table/VenueID").InnerText)
        Assert.NotNull(CallGet("wsCheckVenue.asmx/GetVenueByName?VenueName=Nobody" & strTag).SelectSingleNode("/NewDataSet/NotFound"))
    End Sub

    <Fact>
    Public Sub wsCountriesAndStates_GetStatesByCountry_FindsTheCountrysStates()
        Sql("INSERT INTO tbl_VCRMCountries (CountryName) VALUES (@p0)", "Land" & strTag)
        Dim intCountryID As Integer = CInt(Sql("SELECT CountryID FROM tbl_VCRMCountries WHERE CountryName = @p0", "Land" & strTag))
        ' The state is linked to the new country by its ID.
        Sql("INSERT INTO tbl_VCRMStateProvince (StateName, CountryID) VALUES (@p0, @p1)", "State" & strTag, intCountryID)
        Dim objAnswer As XmlDocument = CallGet("wsCountriesAndStates.asmx/GetStatesByCountry?CountryID=" & intCountryID)
        Assert.Equal("State" & strTag, objAnswer.SelectSingleNode("/NewDataSet/Table/StateName").InnerText)
        ' Each state row carries its country's name.
        Assert.Equal("Land" & strTag, objAnswer.SelectSingleNode("/NewDataSet/Table/CountryName").InnerText)
        ' Country ID 0 is expected to have no states.
        Assert.NotNull(CallGet("wsCountriesAndStates.asmx/GetStatesByCountry?CountryID=0").SelectSingleNode("/NewDataSet/NotFound"))
    End Sub

    <Fact>
    Public Sub wsGetCorrespondenceStatus_GetCorrespondenceStatusByTypeID_FindsTheTypesStatuses()
        Sql("INSERT INTO tbl_VCRMCorrespondenceStatus (Status, CorrespondenceTypeID) VALUES (@p0, 1616)", "Filed" & strTag)
        ' The whole answer is searched, since rows left under the same type by earlier runs also
        ' come back.
        Assert.Contains("<Status>Filed" & strTag & "</Status>", CallGet("wsGetCorrespondenceStatus.asmx/GetCorrespondenceStatusByTypeID?CorrespondenceType=1616").OuterXml)
        Assert.NotNull(CallGet("wsGetCorrespondenceStatus.asmx/GetCorrespondenceStatusByTypeID?CorrespondenceType=0").SelectSingleNode("/NewDataSet/NotFound"))
    End Sub

    <Fact>
    Public Sub Report_GetReportByID_OverSoap_GivesTheReportsXml()
        ' The description holds an ampersand and the report holds markup, both stored as plain
        ' text.
        Sql("INSERT INTO tbl_Reports (ReportName, Description, Report, Security, Status) VALUES (@p0, 'Sales & more', '<ReportTitle>Sales</ReportTitle>', 2, 1)", "Report" & strTag)
        Dim intReportID As Integer = CInt(Sql("SELECT ReportID FROM tbl_Reports WHERE ReportName = @p0", "Report" & strTag))
        ' The details are looked for anywhere inside the SOAP envelope.
        Dim objDetails As XmlNode = CallSoap("report.asmx", "GetReportByID", "intReportID", intReportID).SelectSingleNode("//SystemReport/ReportDetails")
        Assert.Equal("Report" & strTag, objDetails.SelectSingleNode("ReportName").InnerText)
        ' The ampersand comes back decoded.
        Assert.Equal("Sales & more", objDetails.SelectSingleNode("Description").InnerText)
        ' The report's markup travels escaped as text, so InnerText gives it back as stored.
        Assert.Equal("<ReportTitle>Sales</ReportTitle>", objDetails.SelectSingleNode("Report").InnerText)
        ' An unknown ID still answers with report details, only with an empty name.
        Assert.Equal("", CallSoap("report.asmx", "GetReportByID", "intReportID", 0).SelectSingleNode("//SystemReport/ReportDetails/ReportName").InnerText)
    End Sub

    ''' <summary>A contact named First M Last with a mailing address (number 1, in town "Town" and the tag).</summary>
    Private Function NewContact(ByVal strFirstName As String, ByVal strLastName As String, ByVal blnArchived As Boolean) As String
        Dim guidContactID As Guid = Guid.NewGuid()
        ' Every contact gets middle name 'M'; blnArchived is stored as ToBeDeleted.
        Sql("INSERT INTO tbl_VCRMContact (ContactID, FirstName, MiddleName, LastName, ToBeDeleted, DateEntered, LastUpdated) VALUES (@p0, @p1, 'M', @p2, @p3, GETDATE(), GETDATE())", guidContactID, strFirstName, strLastName, blnArchived)
        ' The address is number 1, parent type 2, marked as mailing, in the tagged town.
        Sql("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, City, IsMailingAddress, DateEntered, LastUpdated) VALUES (@p0, @p1, 2, 1, @p2, 1, GETDATE(), GETDATE())", Guid.NewGuid(), guidContactID, "Town" & strTag)
        ' The ID is returned in the lower-case hyphenated form the services give back.
        Return guidContactID.ToString()
    End Function

    Private Function Sql(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        ' The values become @p0, @p1 and so on in the order given.
        Return StandIn.RunSql(objSite.ConnectionString, strSQL, objValues)
    End Function

    ''' <summary>Calls a web method through the HTTP GET binding (optionally in a logged-on browser) and reads its XML answer.</summary>
    Private Function CallGet(ByVal strPath As String, Optional ByVal objBrowser As Browser = Nothing) As XmlDocument
        ' Without a browser, the call goes out anonymously.
        Return Answer(If(objBrowser, objSite.Browser()).Get(strPath))
    End Function

    ''' <summary>Calls a web method through the HTTP POST binding with these name/value pairs.</summary>
    Private Function CallPost(ByVal strPath As String, ByVal ParamArray strPairs() As String) As XmlDocument
        Dim objFields As New Dictionary(Of String, String)
        ' Names and values alternate; a trailing name without a value is dropped, and a repeated
        ' name keeps its last value.
        For intPair As Integer = 0 To strPairs.Length - 2 Step 2
            objFields(strPairs(intPair)) = strPairs(intPair + 1)
        Next
        Return Answer(objSite.Browser().Post(strPath, objFields))
    End Function

    Private Shared Function Answer(ByVal objPage As WebPage) As XmlDocument
        ' The status is checked first, so an error page fails here instead of in the XML parser.
        Assert.Equal(200, objPage.Status)
        Dim objAnswer As New XmlDocument()
        objAnswer.LoadXml(objPage.Html)
        Return objAnswer
    End Function

    ''' <summary>Calls a web method (namespace http://tempuri.org/) with one argument through SOAP 1.1 and reads the envelope.</summary>
    Private Function CallSoap(ByVal strPath As String, ByVal strMethod As String, ByVal strArgument As String, ByVal objValue As Object) As XmlDocument
        Dim objRequest As HttpWebRequest = CType(WebRequest.Create(objSite.Url & strPath), HttpWebRequest)
        objRequest.Method = "POST"
        objRequest.ContentType = "text/xml; charset=utf-8"
        ' The SOAPAction header carries the namespace and method name in double quotes, as SOAP
        ' 1.1 asks.
        objRequest.Headers.Add("SOAPAction", """http://tempuri.org/" & strMethod & """")
        Dim bytBody As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" & strMethod & " xmlns=""http://tempuri.org/""><" & strArgument & ">" & objValue.ToString() & "</" & strArgument & "></" & strMethod & "></soap:Body></soap:Envelope>")
        objRequest.GetRequestStream().Write(bytBody, 0, bytBody.Length)
        ' GetResponse throws a WebException for an error status such as a SOAP fault, so a failed
        ' call ends the test there.
        Using objReader As New StreamReader(objRequest.GetResponse().GetResponseStream())
            Dim objAnswer As New XmlDocument()
            objAnswer.LoadXml(objReader.ReadToEnd())
            Return objAnswer
        End Using
    End Function
End Class
