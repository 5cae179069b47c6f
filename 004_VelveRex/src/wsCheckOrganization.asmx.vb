Option Compare Text
Option Strict On

Imports System.Web.Services
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Xml
Imports System.Web.Mail
Imports AlreRen.velveRex.Library.MailLibrary
Imports AlreRen.velveRex.Library.Utilities

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class wsCheckOrganization
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Field initializers run in declaration order, so this settings object exists before the
    ''' fields below read from it. Moving those fields above it would read through a null reference.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' This row limit is spliced as text into the TOP clause of the name searches.
    ''' </summary>
    Private intSearchSize As Integer = oVelveRexGlobalSettings.SearchPageSize
    Private intRegion As Integer = oVelveRexGlobalSettings.Region
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private strSQL As String

#Region " Component Designer generated code "

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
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

    <WebMethod()> _
    Public Function GetOrganizationByID(ByVal OrganizationID As String) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        ' This text is returned unchanged when the lookup finds no row, so callers test for a
        ' NotFound element rather than for an empty document.
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"
        strSQL = "Select OrganizationID, Name1, Name2, ToBeDeleted From tbl_VCRMOrganization Where OrganizationID = @OrganizationID"
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' If() sends an empty string instead of Nothing, so the parameter always carries a value.
        db.AddInParameter(dbCommand, "OrganizationID", Data.SqlDbType.NVarChar, If(OrganizationID, ""))
        oVelveRexDataSet = db.ExecuteDataSet(dbCommand)
        If oVelveRexDataSet.Tables(0).Rows.Count > 0 Then
            ' Only the first row is serialized. The names go inside CDATA sections so that angle
            ' brackets in them do not break LoadXml. ToBeDeleted becomes the text True or False
            ' through CBool, which needs a non-null column value.
            strXML = "<NewDataSet><Table><OrganizationID>" & oVelveRexDataSet.Tables(0).Rows(0)("OrganizationID").ToString & "</OrganizationID>" & _
            "<Name1><![CDATA[" & Replace(oVelveRexDataSet.Tables(0).Rows(0)("Name1").ToString, "&", "&amp;") & "]]></Name1>" & _
            "<Name2><![CDATA[" & Replace(oVelveRexDataSet.Tables(0).Rows(0)("Name2").ToString, "&", "&amp;") & "]]></Name2>" & _
            "<ToBeDeleted>" & CStr(CBool(oVelveRexDataSet.Tables(0).Rows(0)("ToBeDeleted"))) & "</ToBeDeleted>" & _
            "</Table></NewDataSet>"
        End If
        oVelveRexDataSet = Nothing
        oXmlDoc.LoadXml(strXML)
        Return oXmlDoc
    End Function

    <WebMethod()> _
    Public Function GetRepresentingOrgByName(ByVal OrganizationName As String, ByVal ParentID As String, ByVal ParentTypeID As Integer) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' ParentTypeID 2 searches the organizations linked to the contact ParentID whose Name1 or
        ' Name2 starts with OrganizationName, skipping those flagged ToBeDeleted. Any other value
        ' ignores the name and returns the organization whose own ID is ParentID, if it is not
        ' flagged.
        If ParentTypeID = 2 Then
            strSQL = "SELECT  Distinct TOP " & intSearchSize & " tbl_VCRMOrganization.Name1, tbl_VCRMContactOrganization.OrganizationID " & _
                        "FROM tbl_VCRMContactOrganization " & _
                            "INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
                        "Where tbl_VCRMContactOrganization.OrganizationID IS NOT NULL " & _
                               "AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName) " & _
                               "And ContactID = @ParentID And ToBeDeleted = 0"
        Else
            strSQL = "SELECT TOP " & intSearchSize & " Name1, OrganizationID From tbl_VCRMOrganization Where OrganizationID = @ParentID And ToBeDeleted = 0"
        End If
        ' Both branches select from tbl_VCRMOrganization, so the qualified sort column is valid in
        ' either one. Under DISTINCT the sort works because Name1 is also in the select list.
        strSQL = strSQL & " Order By tbl_VCRMOrganization.Name1"
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' The trailing wildcard makes this a prefix match: Acme becomes Acme%, which matches Acme
        ' Ltd but not The Acme. Nothing becomes just %, which matches every non-null name. In the
        ' non-contact branch this parameter is added but the SQL does not refer to it.
        db.AddInParameter(dbCommand, "OrganizationName", Data.SqlDbType.NVarChar, OrganizationName & "%")
        db.AddInParameter(dbCommand, "ParentID", Data.SqlDbType.NVarChar, If(ParentID, ""))
        oVelveRexDataSet = db.ExecuteDataSet(dbCommand)
        ' However many rows come back, only the first one in Name1 order reaches the caller.
        If oVelveRexDataSet.Tables(0).Rows.Count > 0 Then
            strXML = "<NewDataSet><Table><Name1><![CDATA[" & Replace(oVelveRexDataSet.Tables(0).Rows(0)("Name1").ToString, "&", "&amp;") & "]]></Name1>" & _
                        "<OrganizationID>" & oVelveRexDataSet.Tables(0).Rows(0)("OrganizationID").ToString & "</OrganizationID>" & _
                        "</Table></NewDataSet>"
        End If
        oVelveRexDataSet = Nothing
        oXmlDoc.LoadXml(strXML)
        Return oXmlDoc
    End Function

    <WebMethod()> _
    Public Function GetOrganizationByName(ByVal OrganizationName As String, ByVal ContactID As String) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' Under Option Compare Text, a ContactID of Nothing compares equal to an empty string.
        ' Both therefore take the unrestricted search across all organizations, and that search
        ' also returns organizations flagged ToBeDeleted.
        If ContactID <> "" Then
            strSQL = "SELECT  Distinct TOP " & intSearchSize & " tbl_VCRMOrganization.Name1, tbl_VCRMContactOrganization.OrganizationID, tbl_VCRMOrganization.ToBeDeleted " & _
                        "FROM tbl_VCRMContactOrganization " & _
                            "INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
                        "Where (tbl_VCRMContactOrganization.OrganizationID IS NOT NULL) AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName) And (ContactID = @ContactID)"
        Else
            strSQL = "SELECT TOP " & intSearchSize & " Name1, OrganizationID, ToBeDeleted From tbl_VCRMOrganization Where (Name1 LIKE @OrganizationName OR Name2 LIKE @OrganizationName)"
        End If
        strSQL = strSQL & " Order By tbl_VCRMOrganization.Name1"
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "OrganizationName", Data.SqlDbType.NVarChar, OrganizationName & "%")
        db.AddInParameter(dbCommand, "ContactID", Data.SqlDbType.NVarChar, If(ContactID, ""))
        oVelveRexDataSet = db.ExecuteDataSet(dbCommand)
        ' Every row is emitted as a Table element holding the ID, the CDATA-wrapped Name1, and
        ' ToBeDeleted as True or False.
        If oVelveRexDataSet.Tables(0).Rows.Count > 0 Then
            strXML = "<NewDataSet>"
            For intI As Integer = 0 To oVelveRexDataSet.Tables(0).Rows.Count - 1
                strXML = strXML & "<Table>" & _
                         "<OrganizationID>" & oVelveRexDataSet.Tables(0).Rows(intI)("OrganizationID").ToString & "</OrganizationID>" & _
                         "<Name1><![CDATA[" & Replace(oVelveRexDataSet.Tables(0).Rows(intI)("Name1").ToString, "&", "&amp;") & "]]></Name1>" & _
                         "<ToBeDeleted>" & CStr(CBool(oVelveRexDataSet.Tables(0).Rows(intI)("ToBeDeleted"))) & "</ToBeDeleted>" & _
                         "</Table>"
            Next
            strXML = strXML & "</NewDataSet>"
        End If
        oVelveRexDataSet = Nothing
        oXmlDoc.LoadXml(strXML)
        Return oXmlDoc
    End Function

    ''' <summary>
    ''' Returns, for an administrator, the number of organizations flagged ToBeDeleted. If the
    ''' security check fails or the user is not an administrator, it returns 0, which is the same
    ''' value as an empty archive. EnableSession makes session state available to the call.
    ''' </summary>
    <WebMethod(EnableSession:=True)> Public Function CountArchivedOrganizations() As Integer
        Dim oSecCheck As New SecurityCheck
        Dim strUser As Object
        Dim intArchivedNum As Integer
        If oSecCheck.RunCheck(strUser) Then
            If oSecCheck.IsAdministrator Then
                ' COUNT over the cast ID counts the flagged rows whose OrganizationID is not null.
                strSQL = "Select Count(CAST(OrganizationID As Varchar(50))) As RecNum From tbl_VCRMOrganization Where ToBeDeleted = 1"
                Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                Dim RsDR As Data.SqlClient.SqlDataReader
                RsDR = CType(db.ExecuteReader(CommandType.Text, strSQL), Data.SqlClient.SqlDataReader)
                If RsDR.Read Then
                    intArchivedNum = CInt(RsDR.Item("RecNum"))
                End If
                RsDR.Close()
                RsDR = Nothing
            End If
        End If
        oSecCheck.Dispose()
        oSecCheck = Nothing
        Return intArchivedNum
    End Function

    ''' <summary>
    ''' Runs sp_DeleteArchivedOrganizations for administrators only, because this overload of
    ''' ExecuteNonQuery treats its string argument as a stored procedure name. It returns the
    ''' affected-row count the procedure reports, or 0 when the caller is refused, so 0 alone does
    ''' not show whether anything ran.
    ''' </summary>
    <WebMethod(EnableSession:=True)> Public Function DeleteArchivedOrganizations() As Integer
        Dim oSecCheck As New SecurityCheck
        Dim strUser As Object
        Dim intNum As Integer
        If oSecCheck.RunCheck(strUser) Then
            If oSecCheck.IsAdministrator Then
                Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                intNum = db.ExecuteNonQuery("sp_DeleteArchivedOrganizations")
            End If
        End If
        oSecCheck.Dispose()
        oSecCheck = Nothing
        Return intNum
    End Function

    ''' <summary>
    ''' For administrators only, sets RecordLockedBy to 0 on every organization row, since the
    ''' update has no Where clause. The affected-row count is discarded, so the caller gets no sign
    ''' of whether the check passed.
    ''' </summary>
    <WebMethod(EnableSession:=True)> Public Sub UnlockAllOrganizations()
        Dim oSecCheck As New SecurityCheck
        Dim strUser As Object
        If oSecCheck.RunCheck(strUser) Then
            If oSecCheck.IsAdministrator Then
                Dim intNum As Integer
                strSQL = "Update tbl_VCRMOrganization SET RecordLockedBy = 0 "
                Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                intNum = db.ExecuteNonQuery(CommandType.Text, strSQL)
            End If
        End If
        oSecCheck.Dispose()
        oSecCheck = Nothing
    End Sub

    ''' <summary>
    ''' Logs a search against an organization without running any security check. ParentID must be a
    ''' GUID string, because New Guid throws on Nothing or malformed text before the insert.
    ''' ParentTypeID is fixed at 1, the value the maintenance query also uses for organizations.
    ''' </summary>
    <WebMethod()> Public Sub RecordSearchDateTime(ByVal ParentID As String, ByVal Keywords As String)
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand
        Dim strFields As String = "(ParentID, ParentTypeID, SearchKeywords, SearchDate)"
        Dim strValues As String = "(@ParentID, @ParentTypeID, @SearchKeywords, @SearchDate)"
        strSQL = "INSERT INTO tbl_VCRMSearchDates " & strFields & " Values " & strValues
        dbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "ParentID", Data.SqlDbType.UniqueIdentifier, New System.Guid(ParentID))
        db.AddInParameter(dbCommand, "ParentTypeID", Data.SqlDbType.Int, 1)
        db.AddInParameter(dbCommand, "SearchKeywords", Data.SqlDbType.NVarChar, Keywords)
        ' SearchDate is the server's local time passed as text to whole seconds, so 2:05:07 PM
        ' gives 14:05:07 for the time part. The affected-row count is discarded.
        db.AddInParameter(dbCommand, "SearchDate", Data.SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
        Dim intI As Integer = db.ExecuteNonQuery(dbCommand)
    End Sub

End Class
