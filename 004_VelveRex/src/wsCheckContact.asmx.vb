Option Compare Text
Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class wsCheckContact
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Field initializers run in declaration order, so the settings object must stay declared
    ''' first; the three fields below read the page size and connection string from it when each
    ''' service instance is created.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Used only as the TOP row limit in GetContactByOrganizationID.
    ''' </summary>
    Private intSearchSize As Integer = oVelveRexGlobalSettings.SearchPageSize
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' Scratch SQL text shared by the methods; each method assigns it afresh before building its
    ''' command, so no value carries over from one method to another.
    ''' </summary>
    Private strSQL As String

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Takes semicolon-terminated entries, each either free text, "name[ContactID,OrganizationID]"
    ''' or "name[ContactID]", and returns one Table element per entry inside NewDataSet. Identified
    ''' entries are resolved through GetContactByOrganizationID, and the text before "[" is not used
    ''' for them.
    ''' </summary>
    <WebMethod()> _
    Function GetPrimaryContactListByID(ByVal ListContactIDs As String) As XmlDocument
        Dim oXML As XmlDocument = New XmlDocument
        Dim oListContactIDs() As String = Split(ListContactIDs, ";", , CompareMethod.Text)
        Dim oContactIDAndSiteID() As String
        Dim oContactIDAndAddressID() As String
        Dim intCounter As Integer
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' The loop stops one short of the last segment because that segment follows the final
        ' semicolon. Example: "Jane Doe[abc,def];" splits into "Jane Doe[abc,def]" and "", so
        ' UBound is 1 and only index 0 is processed. A single entry with no semicolon gives UBound
        ' 0, and the NotFound document is returned.
        If UBound(oListContactIDs) > 0 Then
            strXML = "<NewDataSet>"
            For intCounter = 0 To UBound(oListContactIDs) - 1
                ' For "Jane Doe[abc,def]" this yields "Jane Doe" and "abc,def]"; with no "[" there
                ' is only one element.
                oContactIDAndAddressID = Split(oListContactIDs(intCounter), "[")
                ' Entries without "[" are free text typed by the user; they come back as a Table
                ' holding only UnknownUser, escaped with SecurityElement.Escape so characters like
                ' < or & keep the document parseable.
                If UBound(oContactIDAndAddressID) > 0 Then
                    ' Get the Organization ID
                    oContactIDAndSiteID = Split(oContactIDAndAddressID(1), ",")
                    ' "abc,def]" splits into "abc" and "def]"; the closing bracket is stripped, so
                    ' the organization id passed is "def".
                    If UBound(oContactIDAndSiteID) > 0 Then
                        strXML = strXML & GetContactByOrganizationID(oContactIDAndSiteID(0), Replace(oContactIDAndSiteID(1), "]", ""))
                    Else
                        ' For "Jane[abc]" there is no comma, so "abc]" becomes contact id "abc"
                        ' with an empty organization id, which makes GetContactByOrganizationID
                        ' leave out its organization filter.
                        strXML = strXML & GetContactByOrganizationID(Replace(oContactIDAndSiteID(0), "]", ""), "")
                    End If
                Else
                    ' This is the case for un-identified user (manually entered text in an input box).
                    strXML = strXML & "<Table><ContactID/><FirstName/><MiddleName/><LastName/><AddressID/><OrganizationID/><OrganizationName/><UnknownUser>" & System.Security.SecurityElement.Escape(oContactIDAndAddressID(0)) & "</UnknownUser></Table>"
                End If
            Next intCounter
            strXML = strXML & "</NewDataSet>"
        End If
        oXML.LoadXml(strXML)

        Return oXML
    End Function

    ''' <summary>
    ''' Splits a semicolon-separated list of typed names and looks each one up through
    ''' ContactDetails. It returns one Table per name, filled with the contact's details on a match,
    ''' or holding only UnknownUser with the typed text otherwise.
    ''' </summary>
    <WebMethod()> _
    Function GetPrimaryContactList(ByVal FullName As String) As XmlDocument
        Dim oContact As ContactDetails
        Dim oXML As XmlDocument = New XmlDocument
        Dim intContact As Integer
        Dim intCounter As Integer
        Dim oContactList() As String
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' Doubling happens before splitting, so the doubled form is both what
        ' GetContactDetailsByName receives and what is echoed back in UnknownUser; "O'Brien"
        ' travels as "O''Brien".
        FullName = Replace(FullName, "'", "''") ' approve single quote

        ' Format fullname
        FullName = Replace(FullName, "; ", ";")
        oContactList = Split(FullName, ";", , CompareMethod.Text)
        intContact = UBound(oContactList)

        ' Overwrites the NotFound default, so this method returns a NewDataSet whose Table count
        ' equals the number of segments, including an empty segment after a trailing semicolon.
        strXML = "<NewDataSet>"
        For intCounter = 0 To intContact
            ' A fresh ContactDetails for each name keeps the fields from one lookup out of the
            ' next entry.
            oContact = New ContactDetails()
            oContact.ConnectionString = strConnect
            If oContact.GetContactDetailsByName(oContactList(intCounter)) Then
                ' Text values are wrapped in CDATA so characters such as < in names do not break
                ' the document.
                strXML = strXML & "<Table><ContactID><![CDATA[" & oContact.ContactID.ToString & "]]></ContactID><FirstName><![CDATA[" & oContact.FirstName & "]]></FirstName><MiddleName><![CDATA[" & oContact.MiddleName & "]]></MiddleName><LastName><![CDATA[" & oContact.LastName & "]]></LastName><AddressID><![CDATA[" & oContact.AddressID.ToString & "]]></AddressID><OrganizationID><![CDATA[" & oContact.OrganizationID.ToString & "]]></OrganizationID><OrganizationName><![CDATA[" & Replace(oContact.OrganizationName, "&", "&amp;") & "]]></OrganizationName><UnknownUser/></Table>"

            Else
                ' This is the case for un-identified user (manually entered text in an input box).
                strXML = strXML & "<Table><ContactID /><FirstName /><MiddleName /><LastName /><AddressID /><OrganizationID /><OrganizationName /><UnknownUser><![CDATA[" & oContactList(intCounter) & "]]></UnknownUser></Table>"
            End If
        Next intCounter
        strXML = strXML & "</NewDataSet>"

        oXML.LoadXml(strXML)
        Return oXML
    End Function

    ''' <summary>
    ''' Looks up one contact by id and returns its trimmed names and archive flag, or the NotFound
    ''' document when no row matches.
    ''' </summary>
    <WebMethod()> _
    Function GetContactByID(ByVal strContactID As String) As XmlDocument
        Dim dsContact As DataSet
        Dim oXML As XmlDocument = New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        strSQL = "Select ContactID, RTRIM(FirstName) As FirstName, RTRIM(MiddleName) As MiddleName, RTRIM(LastName) As LastName, ToBeDeleted From tbl_VCRMContact Where ContactID = @ContactID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdContact As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' The id is bound as an nvarchar parameter, and SQL Server converts it when comparing it
        ' with ContactID.
        db.AddInParameter(cmdContact, "ContactID", SqlDbType.NVarChar, strContactID)
        dsContact = db.ExecuteDataSet(cmdContact)

        If dsContact.Tables(0).Rows.Count > 0 Then
            ' Only the first row is used; ToBeDeleted passes through CBool, so it appears as True
            ' or False.
            strXML = "<NewDataSet><Table><ContactID>" & dsContact.Tables(0).Rows(0)("ContactID").ToString & "</ContactID><FirstName><![CDATA[" & Replace(dsContact.Tables(0).Rows(0)("FirstName").ToString, "&", "&amp;") & "]]></FirstName><MiddleName><![CDATA[" & Replace(dsContact.Tables(0).Rows(0)("MiddleName").ToString, "&", "&amp;") & "]]></MiddleName><LastName><![CDATA[" & Replace(dsContact.Tables(0).Rows(0)("LastName").ToString, "&", "&amp;") & "]]></LastName><ToBeDeleted>" & CBool(dsContact.Tables(0).Rows(0)("ToBeDeleted")) & "</ToBeDeleted></Table></NewDataSet>"
        End If
        oXML.LoadXml(strXML)

        Return oXML
    End Function

    ''' <summary>
    ''' Returns every contact whose name, in one of four shapes, starts with the given text: first
    ''' middle last (organization), first middle last, first last (organization), or first last.
    ''' Example: "Jane D" matches "Jane Doe" through the first-last shape.
    ''' </summary>
    <WebMethod()> _
    Function GetContactByName(ByVal strFullName As String) As XmlDocument
        Dim dsContact As DataSet
        Dim intCounter As Integer
        Dim oXML As XmlDocument = New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' The condition on IsMailingAddress keeps only rows joined to a mailing address, so
        ' contacts without one are not returned despite the outer join. Under SQL Server's default
        ' null handling, a NULL middle name or organization makes that shape's concatenation NULL,
        ' and such a contact can then match only through the shapes that leave that part out.
        strSQL = "Select DISTINCT tbl_VCRMContact.ContactID, FirstName, MiddleName, LastName, tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1 As OrganizationName, tbl_VCRMContact.ToBeDeleted" & _
           " FROM tbl_VCRMContact" & _
           " LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMContact.ContactID = tbl_VCRMAddresses.ParentID" & _
           " LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID" & _
           " LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID" & _
           " WHERE (tbl_VCRMAddresses.IsMailingAddress = 1) " & _
           " AND ((CONVERT(nvarchar(4000), FirstName + ' ' + MiddleName + ' ' + LastName + ' (' + tbl_VCRMOrganization.Name1 + ')') LIKE @FullName + '%')" & _
           " OR (CONVERT(nvarchar(4000), FirstName + ' ' + MiddleName + ' ' + LastName) LIKE @FullName + '%')" & _
           " OR (CONVERT(nvarchar(4000), FirstName + ' ' + LastName + ' (' + tbl_VCRMOrganization.Name1 + ')') LIKE @FullName + '%')" & _
           " OR (CONVERT(nvarchar(4000), FirstName + ' ' + LastName) LIKE @FullName + '%'))"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdContact As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' A null argument becomes "", giving the pattern '%', which matches every row that passes
        ' the mailing-address filter and has non-null first and last names.
        db.AddInParameter(cmdContact, "FullName", SqlDbType.NVarChar, If(strFullName, ""))
        dsContact = db.ExecuteDataSet(cmdContact)

        If dsContact.Tables(0).Rows.Count > 0 Then
            strXML = "<NewDataSet>"
            For intCounter = 0 To dsContact.Tables(0).Rows.Count - 1
                strXML = strXML & "<Table>" & _
                "<ContactID>" & dsContact.Tables(0).Rows(intCounter)("ContactID").ToString & "</ContactID>" & _
                "<FirstName>" & dsContact.Tables(0).Rows(intCounter)("FirstName").ToString & "</FirstName>" & _
                "<MiddleName>" & dsContact.Tables(0).Rows(intCounter)("MiddleName").ToString & "</MiddleName>" & _
                "<LastName>" & dsContact.Tables(0).Rows(intCounter)("LastName").ToString & "</LastName>" & _
                "<AddressID>" & dsContact.Tables(0).Rows(intCounter)("AddressID").ToString & "</AddressID>" & _
                "<OrganizationID>" & dsContact.Tables(0).Rows(intCounter)("OrganizationID").ToString & "</OrganizationID>" & _
                "<OrganizationName>" & Replace(dsContact.Tables(0).Rows(intCounter)("OrganizationName").ToString, "&", "&amp;") & "</OrganizationName>" & _
                "<ToBeDeleted>" & CBool(dsContact.Tables(0).Rows(intCounter)("ToBeDeleted")) & "</ToBeDeleted>" & _
                "</Table>"
            Next intCounter
            strXML = strXML & "</NewDataSet>"
        End If
        oXML.LoadXml(strXML)

        Return oXML
    End Function

    ''' <summary>
    ''' Returns a bare Table fragment as a string rather than a document, so
    ''' GetPrimaryContactListByID can concatenate it into its own NewDataSet. When nothing matches,
    ''' it returns the full NotFound document string instead.
    ''' </summary>
    <WebMethod()> _
    Function GetContactByOrganizationID(ByVal ContactID As String, ByVal OrganizationID As String) As String
        Dim dsContact As DataSet
        Dim oXML As XmlDocument = New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' intSearchSize caps the rows fetched, but only the first row is read below.
        strSQL = "SELECT Top " & intSearchSize & " tbl_VCRMContact.ContactID, tbl_VCRMContact.FirstName, tbl_VCRMContact.MiddleName, tbl_VCRMContact.LastName, tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1 AS OrganizationName" & _
               " FROM tbl_VCRMContact INNER JOIN tbl_VCRMContactOrganization" & _
               " ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID" & _
               " LEFT OUTER JOIN tbl_VCRMOrganization" & _
               " ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID" & _
               " LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID " & _
               " Where tbl_VCRMContact.ContactID = @ContactID "
        ' An empty organization id leaves out the organization filter, so the first row for the
        ' contact in any organization is used.
        If OrganizationID <> "" Then
            strSQL = strSQL & " And tbl_VCRMOrganization.OrganizationID = @OrganizationID"
        End If

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdContact As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdContact, "ContactID", SqlDbType.NVarChar, ContactID)
        ' The parameter is always added; when the filter clause is absent, the query simply does
        ' not reference it.
        db.AddInParameter(cmdContact, "OrganizationID", SqlDbType.NVarChar, OrganizationID)
        dsContact = db.ExecuteDataSet(cmdContact)

        If dsContact.Tables(0).Rows.Count > 0 Then
            strXML = "<Table><ContactID>" & dsContact.Tables(0).Rows(0)("ContactID").ToString & "</ContactID><FirstName>" & dsContact.Tables(0).Rows(0)("FirstName").ToString & "</FirstName><MiddleName>" & dsContact.Tables(0).Rows(0)("MiddleName").ToString & "</MiddleName><LastName>" & dsContact.Tables(0).Rows(0)("LastName").ToString & "</LastName><AddressID>" & dsContact.Tables(0).Rows(0)("AddressID").ToString & "</AddressID><OrganizationID>" & dsContact.Tables(0).Rows(0)("OrganizationID").ToString & "</OrganizationID><OrganizationName>" & Replace(dsContact.Tables(0).Rows(0)("OrganizationName").ToString, "&", "&amp;") & "</OrganizationName><UnknownUser/></Table>"
        End If

        Return strXML
    End Function

    ''' <summary>
    ''' Returns the ids of contacts with the same first and last name as DataSet XML (a NewDataSet
    ''' with one Table per ContactID), or NotFound when none exist.
    ''' </summary>
    <WebMethod()> _
    Function ContactAlreadyExists(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String) As XmlDocument
        Dim dsContact As DataSet
        Dim oXML As XmlDocument = New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        strSQL = "Select ContactID From tbl_VCRMContact " & _
                 " Where FirstName = @FirstName And LastName = @LastName"
        ' The middle name is compared only when one is supplied, so an empty middle name matches
        ' contacts with any middle name; for example "Ann", "", "Lee" finds "Ann Marie Lee".
        If MiddleName <> "" Then
            strSQL = strSQL & " And MiddleName = @MiddleName"
        End If

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdContact As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdContact, "FirstName", SqlDbType.NVarChar, If(FirstName, ""))
        db.AddInParameter(cmdContact, "LastName", SqlDbType.NVarChar, If(LastName, ""))
        db.AddInParameter(cmdContact, "MiddleName", SqlDbType.NVarChar, If(MiddleName, ""))
        dsContact = db.ExecuteDataSet(cmdContact)

        If dsContact.Tables(0).Rows.Count > 0 Then
            strXML = dsContact.GetXml
        End If
        oXML.LoadXml(strXML)

        Return oXML
    End Function

    ''' <summary>
    ''' Session state is enabled for the security check. The method returns 0 unless RunCheck
    ''' succeeds and the caller is an administrator.
    ''' </summary>
    <WebMethod(enableSession:=True)> _
    Function CountArchivedContacts() As Integer
        Dim intRecordCount As Integer
        Dim oSecurity As SecurityCheck = New SecurityCheck
        Dim objError As Object
        Dim dr As SqlClient.SqlDataReader
        If oSecurity.RunCheck(objError) Then
            If oSecurity.IsAdministrator Then
                ' Counts contacts flagged ToBeDeleted = 1.
                strSQL = "Select Count(CAST(ContactID As Varchar(50))) As RecNum From tbl_VCRMContact Where ToBeDeleted = 1"
                Dim db As SqlDatabase = New SqlDatabase(strConnect)
                dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
                If dr.Read() Then
                    intRecordCount = CInt(dr("RecNum"))
                End If
                dr.Close()
                dr = Nothing
            End If
        End If
        ' The security object is disposed whether or not the checks pass.
        oSecurity.Dispose()
        oSecurity = Nothing
        CountArchivedContacts = intRecordCount
    End Function

    ''' <summary>
    ''' Runs sp_DeleteArchivedContacts for administrators and returns the affected-row count ADO.NET
    ''' reports for it. The result is 0 when the checks fail, and -1 if the procedure runs with SET
    ''' NOCOUNT ON.
    ''' </summary>
    <WebMethod(enableSession:=True)> _
    Function DeleteArchivedContacts() As Integer
        Dim intRecordCount As Integer = 0
        Dim oSecurity As SecurityCheck = New SecurityCheck
        Dim objError As Object
        If oSecurity.RunCheck(objError) Then
            If oSecurity.IsAdministrator Then
                Dim db As SqlDatabase = New SqlDatabase(strConnect)
                ' Passing only a name makes the Enterprise Library run it as a stored procedure
                ' with no parameter values.
                intRecordCount = db.ExecuteNonQuery("sp_DeleteArchivedContacts")
            End If
        End If
        oSecurity.Dispose()
        oSecurity = Nothing
        DeleteArchivedContacts = intRecordCount
    End Function

    ''' <summary>
    ''' Links a contact to an organization unless the pair already exists. It returns True only when
    ''' the insert reports affected rows; an existing link or zero rows leaves the Boolean default,
    ''' False.
    ''' </summary>
    <WebMethod()> _
    Function AddNewContactOrganization(ByVal ContactID As String, ByVal OrganizationID As String, ByVal UserID As Integer) As Boolean
        Dim drExists As SqlClient.SqlDataReader
        Dim intRowsEffected As Integer
        Dim cmdAdd As Common.DbCommand
        Dim cmdExists As Common.DbCommand
        Dim oAdd As SqlDatabase

        strSQL = "Select ContactID, OrganizationID From tbl_VCRMContactOrganization Where ContactID = @ContactID And OrganizationID = @OrganizationID"
        oAdd = New SqlDatabase(strConnect)
        cmdExists = oAdd.GetSqlStringCommand(strSQL)
        oAdd.AddInParameter(cmdExists, "ContactID", SqlDbType.NVarChar, ContactID)
        oAdd.AddInParameter(cmdExists, "OrganizationID", SqlDbType.NVarChar, OrganizationID)
        ' The reader stays open until the Finally block, so it is closed even if the insert
        ' throws.
        drExists = CType(oAdd.ExecuteReader(cmdExists), SqlClient.SqlDataReader)
        Try

        If Not drExists.Read() Then
            'does not exist so now add
            cmdAdd = oAdd.GetStoredProcCommand("sp_AddContactToOrganization")
            ' Both ids must be GUID strings here; otherwise New Guid throws FormatException after
            ' the existence check has already run.
            oAdd.AddInParameter(cmdAdd, "ContactID", SqlDbType.UniqueIdentifier, New System.Guid(ContactID))
            oAdd.AddInParameter(cmdAdd, "OrganizationID", SqlDbType.UniqueIdentifier, New System.Guid(OrganizationID))
            oAdd.AddInParameter(cmdAdd, "SessionUserID", SqlDbType.Int, UserID)

            intRowsEffected = oAdd.ExecuteNonQuery(cmdAdd)
            If intRowsEffected <> 0 Then AddNewContactOrganization = True
        End If

        Finally
            drExists.Close()
            drExists = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Administrator-only; sets RecordLockedBy to 0 on every contact row, releasing all record
    ''' locks in one statement.
    ''' </summary>
    <WebMethod(enableSession:=True)> _
    Sub UnlockAllContacts()
        Dim intRowsAffected As Integer
        Dim oSecurity As SecurityCheck = New SecurityCheck
        Dim objError As Object

        If oSecurity.RunCheck(objError) Then
            If oSecurity.IsAdministrator Then
                strSQL = "Update tbl_VCRMContact SET RecordLockedBy = 0 "
                Dim db As SqlDatabase = New SqlDatabase(strConnect)
                intRowsAffected = db.ExecuteNonQuery(CommandType.Text, strSQL)
            End If
        End If
        oSecurity.Dispose()
        oSecurity = Nothing
    End Sub

    ''' <summary>
    ''' Inserts one search-history row for a contact, holding the keywords and the current date and
    ''' time.
    ''' </summary>
    <WebMethod()> _
    Sub RecordSearchDateTime(ByVal ParentID As String, ByVal Keywords As String)
        Dim intRowsAffected As Integer

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdSearch As Common.DbCommand
        Dim strCols, strValues As String

        strCols = "(ParentID, ParentTypeID, SearchKeywords, SearchDate)"
        strValues = "(@ParentID, @ParentTypeID, @SearchKeywords, @SearchDate)"
        strSQL = "INSERT INTO tbl_VCRMSearchDates " & strCols & " Values " & strValues

        cmdSearch = db.GetSqlStringCommand(strSQL)
        ' ParentID must be a GUID string, or New Guid throws before anything is inserted.
        db.AddInParameter(cmdSearch, "ParentID", SqlDbType.UniqueIdentifier, New System.Guid(ParentID))
        db.AddInParameter(cmdSearch, "ParentTypeID", SqlDbType.Int, 2) '2=contact
        db.AddInParameter(cmdSearch, "SearchKeywords", SqlDbType.NVarChar, Keywords)
        ' The timestamp is sent as a year-first formatted string and converted to a DateTime when
        ' the command runs.
        db.AddInParameter(cmdSearch, "SearchDate", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
        intRowsAffected = db.ExecuteNonQuery(cmdSearch)

    End Sub

End Class
