Option Compare Text

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Security.Cryptography
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.SqlClient
Imports System.Xml

Imports AlreRen.velveRex.Library

''' <summary>
''' Answers address lookups over SOAP: each web method runs one parameterised query against the
''' address tables and returns the rows as an XmlDocument. Every method follows the same path. It
''' writes its SQL into the shared strSQL field, creates a SqlDatabase from the configured
''' connection string, binds string arguments with Nothing replaced by an empty string, runs
''' ExecuteDataSet and checks the first table. If that table has rows, the reply is DataSet.GetXml;
''' otherwise it is a fixed document holding an empty NotFound element. Callers tell the two apart
''' by looking for NotFound under the shared NewDataSet root.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class wsCheckAddress
    Inherits System.Web.Services.WebService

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

    ''' <summary>
    ''' Disposes the designer's component container only when disposing is True, then always lets
    ''' the base web service release its own resources.
    ''' </summary>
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

    Dim oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' strConnect is read from the settings object when the instance is built, so that field must
    ''' stay declared above it.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' Every web method on the instance shares strSQL, and each one overwrites it before use,
    ''' except GetPrimaryAddressID for parent types other than 1 and 2.
    ''' </summary>
    Dim strSQL As String


    ''' <summary>
    ''' Returns the address rows for one parent, parent type and address number. ParentID is bound
    ''' as a parameter, while the two integers are written into the SQL text, so ParentType 2 and
    ''' AddressNum 1 give "ParentTypeID = 2 And AddressNumber = 1".
    ''' </summary>
    <WebMethod()> _
Public Function GetAddressDetails(ByVal ParentID As String, ByVal ParentType As Integer, ByVal AddressNum As Integer) As XmlDocument

        '/// Retrieves the address with the given address number for the parent
        '/// Returns XMLDocument with the reply


        Dim ds As DataSet
        Dim return_XmlDoc = New XmlDocument()
        Dim ReturnXML As XmlDocument
        ' Reply used when no row matches; it has the same NewDataSet root that GetXml produces for
        ' the unnamed DataSet, so callers parse one root either way.
        Dim ReturnXMLString As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim objDatabase As SqlDatabase


        strSQL = "Select * From tbl_VCRMAddresses Where ParentID = @ParentID And ParentTypeID = " & ParentType & " And AddressNumber = " & AddressNum


        objDatabase = New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDatabase.GetSqlStringCommand(strSQL)
        ' If(ParentID, "") sends an empty string in place of Nothing, so a missing argument is
        ' compared as '' and never matches a NULL ParentID.
        objDatabase.AddInParameter(objCommand, "@ParentID", DbType.String, If(ParentID, ""))
        ds = objDatabase.ExecuteDataSet(objCommand)

        ' Tables(0) is the table filled by the single SELECT; when it has rows, the whole DataSet
        ' is serialized with one child element per row under NewDataSet.
        If ds.Tables(0).Rows.Count > 0 Then ReturnXMLString = ds.GetXml

        return_XmlDoc.LoadXml(ReturnXMLString)
        ReturnXML = return_XmlDoc

        Return ReturnXML

    End Function


    ''' <summary>
    ''' Looks up one address by AddressID and picks a display name through the CASE, in this order:
    ''' the owning organization's Name1, then a contact organization's Name1, then the address's own
    ''' non-empty AddressName, then the address type text. For example, an address whose ParentID
    ''' matches no organization and whose AddressName is '' gets its type as the name.
    ''' </summary>
    <WebMethod()> _
    Public Function GetOrgAddressID(ByVal AddressID As String) As XmlDocument

        '/// Retrieves if an org address exists with the AddressID passed in
        '/// Returns XMLDocument with the reply


        Dim ds As DataSet
        Dim return_XmlDoc = New XmlDocument()
        Dim ReturnXML As XmlDocument
        Dim ReturnXMLString As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim objDatabase As SqlDatabase

        ' The INNER JOIN to address types drops any address whose AddressTypeID has no type row,
        ' so that AddressID returns NotFound. DISTINCT only merges joined rows that produce the
        ' same name.
        strSQL = "SELECT DISTINCT tbl_VCRMAddresses.AddressID, (CASE WHEN tbl_VCRMOrganization.Name1 IS NOT NULL " _
                    & "THEN tbl_VCRMOrganization.Name1 WHEN tbl_VCRMContactOrganization.Name1 IS NOT NULL " _
                    & "THEN tbl_VCRMContactOrganization.Name1 WHEN tbl_VCRMAddresses.AddressName <> '' " _
                    & "THEN tbl_VCRMAddresses.AddressName ELSE tbl_VCRMAddressTypes.AddressType END) AS AddressName " _
                & "FROM tbl_VCRMAddresses LEFT OUTER JOIN " _
                & "tbl_VCRMOrganization ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID INNER JOIN " _
                & "tbl_VCRMAddressTypes ON tbl_VCRMAddressTypes.AddressTypeID = tbl_VCRMAddresses.AddressTypeID " _
                & "LEFT OUTER JOIN tbl_VCRMContact ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID " _
                & "LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMAddresses.ParentID = " _
                & "tbl_VCRMContactOrganization.OrganizationID  Where tbl_VCRMAddresses.AddressID = @AddressID"


        objDatabase = New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDatabase.GetSqlStringCommand(strSQL)
        objDatabase.AddInParameter(objCommand, "@AddressID", DbType.String, If(AddressID, ""))
        ds = objDatabase.ExecuteDataSet(objCommand)

        If ds.Tables(0).Rows.Count > 0 Then ReturnXMLString = ds.GetXml

        return_XmlDoc.LoadXml(ReturnXMLString)
        ReturnXML = return_XmlDoc

        Return ReturnXML

    End Function

    ''' <summary>
    ''' Finds mailing addresses (IsMailingAddress = 1) for a parent. ParentTypeID 1 reads the
    ''' organization's own address. ParentTypeID 2 goes from contact through contact organization to
    ''' the organization and takes the address linked on the contact organization row.
    ''' </summary>
    <WebMethod()> _
        Public Function GetPrimaryAddressID(ByVal ParentID As String, ByVal ParentTypeID As Integer) As XmlDocument

        '/// Retrieves if a primary address exists with the parent id passed in
        '/// Returns XMLDocument with the reply


        Dim ds As DataSet
        Dim return_XmlDoc = New XmlDocument()
        Dim ReturnXML As XmlDocument
        Dim ReturnXMLString As String = "<NewDataSet><NotFound /></NewDataSet>"

        If ParentTypeID = 1 Then
            strSQL = "SELECT tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1, tbl_VCRMAddresses.AddressID " _
                    & "FROM tbl_VCRMOrganization " _
                    & "INNER JOIN tbl_VCRMAddresses ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMAddresses.ParentID " _
                    & "WHERE (tbl_VCRMAddresses.ParentTypeID = 1) AND (tbl_VCRMAddresses.IsMailingAddress = 1) " _
                    & "AND tbl_VCRMAddresses.ParentID = @ParentID"

        ElseIf ParentTypeID = 2 Then
            strSQL = "SELECT tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1, tbl_VCRMContactOrganization.AddressID " _
                    & "FROM tbl_VCRMContact " _
                    & "INNER JOIN tbl_VCRMContactOrganization " _
                    & "ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " _
                    & "INNER JOIN tbl_VCRMOrganization " _
                    & "ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " _
                    & "INNER JOIN tbl_VCRMAddresses ON tbl_VCRMContactOrganization.AddressID = tbl_VCRMAddresses.AddressID " _
                    & "WHERE (tbl_VCRMAddresses.ParentTypeID = 2) AND (tbl_VCRMAddresses.IsMailingAddress = 1)  " _
                    & "AND (tbl_VCRMAddresses.ParentID = @ParentID)"
        End If

        ' For other type values, strSQL keeps whatever it already held; when that is Nothing, VB
        ' string comparison treats it as equal to "", so no query runs and NotFound is returned.
        If strSQL <> "" Then

            Dim objDatabase As SqlDatabase
            objDatabase = New SqlDatabase(strConnect)
            Dim objCommand As DbCommand = objDatabase.GetSqlStringCommand(strSQL)
            objDatabase.AddInParameter(objCommand, "@ParentID", DbType.String, If(ParentID, ""))
            ds = objDatabase.ExecuteDataSet(objCommand)

            If ds.Tables(0).Rows.Count > 0 Then ReturnXMLString = ds.GetXml
        End If

        return_XmlDoc.LoadXml(ReturnXMLString)
        ReturnXML = return_XmlDoc

        Return ReturnXML

    End Function


    ''' <summary>
    ''' Finds contact organization addresses whose organization Name1 or Name2 starts with
    ''' OrganizationName. ParentTypeID 1 treats ParentID as the organization id; any other value
    ''' treats it as the contact id. The SQL appends '%', so "Acme" matches "Acme Ltd", and % or _
    ''' inside the name also act as wildcards. An empty name matches every non-null name.
    ''' </summary>
    <WebMethod()> _
    Public Function LookupContactOrgAddress(ByVal OrganizationName As String, _
                                            ByVal ParentID As String, _
                                            ByVal ParentTypeID As Integer) As XmlDocument


        '/// Looks up whether a contact org address already exists
        '/// for an organization whose name starts with the given name
        '/// Returns XMLDocument with the reply


        Dim ds As DataSet
        Dim return_XmlDoc = New XmlDocument()
        Dim ReturnXML As XmlDocument
        Dim ReturnXMLString As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim objDatabase As SqlDatabase

        If ParentTypeID = 1 Then
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 From tbl_VCRMContactOrganization" _
                    & " INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID" _
                    & " INNER JOIN dbo.tbl_VCRMAddresses ON" _
                    & " dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID" _
                    & " Where tbl_VCRMContactOrganization.OrganizationID = @ParentID" _
                    & " AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName + '%'" _
                    & " OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName + '%')"

        Else
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 From tbl_VCRMContactOrganization" _
                    & " INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID" _
                    & " INNER JOIN dbo.tbl_VCRMAddresses ON" _
                    & " dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID" _
                    & " Where tbl_VCRMContactOrganization.ContactID = @ParentID" _
                    & " AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName + '%'" _
                    & " OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName + '%')"
        End If

        objDatabase = New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDatabase.GetSqlStringCommand(strSQL)
        objDatabase.AddInParameter(objCommand, "@ParentID", DbType.String, If(ParentID, ""))
        ' The SQL refers to @OrganizationName twice, so this one value feeds both the Name1 and
        ' Name2 tests.
        objDatabase.AddInParameter(objCommand, "@OrganizationName", DbType.String, If(OrganizationName, ""))
        ds = objDatabase.ExecuteDataSet(objCommand)

        If ds.Tables(0).Rows.Count > 0 Then ReturnXMLString = ds.GetXml

        return_XmlDoc.LoadXml(ReturnXMLString)
        ReturnXML = return_XmlDoc

        Return ReturnXML

    End Function

    ''' <summary>
    ''' Works like LookupContactOrgAddress but tests names for equality instead of a prefix, so
    ''' "Acme" no longer matches "Acme Ltd". ParentTypeID chooses between organization id and
    ''' contact id in the same way.
    ''' </summary>
    <WebMethod()> _
    Public Function LookupExactContactOrgAddress(ByVal OrganizationName As String, _
                                            ByVal ParentID As String, _
                                            ByVal ParentTypeID As Integer) As XmlDocument


        '/// Looks up whether a contact org address already exists
        '/// for an organization with exactly the given name
        '/// Returns XMLDocument with the reply


        Dim ds As DataSet
        Dim return_XmlDoc = New XmlDocument()
        Dim ReturnXML As XmlDocument
        Dim ReturnXMLString As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim objDatabase As SqlDatabase

        If ParentTypeID = 1 Then
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 From tbl_VCRMContactOrganization" _
                    & " INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID" _
                    & " INNER JOIN dbo.tbl_VCRMAddresses ON" _
                    & " dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID" _
                    & " Where tbl_VCRMContactOrganization.OrganizationID = @ParentID" _
                    & " AND (tbl_VCRMOrganization.Name1 = @OrganizationName" _
                    & " OR tbl_VCRMOrganization.Name2 = @OrganizationName)"

        Else
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 From tbl_VCRMContactOrganization" _
                    & " INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID" _
                    & " INNER JOIN dbo.tbl_VCRMAddresses ON" _
                    & " dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID" _
                    & " Where tbl_VCRMContactOrganization.ContactID = @ParentID" _
                    & " AND (tbl_VCRMOrganization.Name1 = @OrganizationName" _
                    & " OR tbl_VCRMOrganization.Name2 = @OrganizationName)"
        End If

        objDatabase = New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDatabase.GetSqlStringCommand(strSQL)
        objDatabase.AddInParameter(objCommand, "@ParentID", DbType.String, If(ParentID, ""))
        objDatabase.AddInParameter(objCommand, "@OrganizationName", DbType.String, If(OrganizationName, ""))
        ds = objDatabase.ExecuteDataSet(objCommand)

        If ds.Tables(0).Rows.Count > 0 Then ReturnXMLString = ds.GetXml

        return_XmlDoc.LoadXml(ReturnXMLString)
        ReturnXML = return_XmlDoc

        Return ReturnXML

    End Function



End Class
