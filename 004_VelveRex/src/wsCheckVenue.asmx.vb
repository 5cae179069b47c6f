Option Compare Text
Option Strict On

Imports System.Web.Services
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Xml

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class wsCheckVenue
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Field initializers run in declaration order, so this settings object must exist before the
    ''' next two fields read from it.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    Private intSearchSize as integer = oVelveRexGlobalSettings.SearchPageSize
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

    ''' <summary>
    ''' Returns one row per address of each venue whose VenueName1 or VenueName2 starts with
    ''' VenueName, with no row cap. ParentTypeID 3 limits the joined addresses to those belonging to
    ''' venues. A VenueName of Nothing becomes just %, which matches every venue that has an
    ''' address.
    ''' </summary>
    <WebMethod()> Public Function GetVenueByName(ByVal VenueName As String) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        ' This text is kept when no row matches. Otherwise it is replaced by the DataSet's own
        ' XML, with NewDataSet as the root and one Table element per row.
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        strSQL = "Select AddressID, VenueID, VenueName1 From tbl_VCRMVenue INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID Where ParentTypeID = 3 And (VenueName1 LIKE @VenueName OR  VenueName2 LIKE @VenueName)"
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "VenueName", Data.SqlDbType.NVarChar, VenueName & "%")
        oVelveRexDataSet = db.ExecuteDataSet(dbCommand)
        ' The inner join drops a venue that has no address row, so such a venue reads as NotFound
        ' here.
        If oVelveRexDataSet.Tables(0).Rows.Count > 0 Then
            strXML = oVelveRexDataSet.GetXml
        End If
        oXmlDoc.LoadXml(strXML)
        Return oXmlDoc
    End Function

    ''' <summary>
    ''' Works like GetVenueByName, except that one of the two names must equal VenueName exactly,
    ''' with no wildcard added.
    ''' </summary>
    <WebMethod()> Public Function GetExactVenueByName(ByVal VenueName As String) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        strSQL = "Select AddressID, VenueID, VenueName1 From tbl_VCRMVenue INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID Where ParentTypeID = 3 And (VenueName1 = @VenueName OR  VenueName2 = @VenueName)"
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "VenueName", Data.SqlDbType.NVarChar, If(VenueName, ""))
        oVelveRexDataSet = db.ExecuteDataSet(dbCommand)
        If oVelveRexDataSet.Tables(0).Rows.Count > 0 Then
            strXML = oVelveRexDataSet.GetXml
        End If
        oXmlDoc.LoadXml(strXML)
        Return oXmlDoc
    End Function

    <WebMethod()> Public Function GetVenueNameByID(ByVal VenueID As String) As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' Unlike the two name lookups, this join has no ParentTypeID = 3 filter. Every address row
        ' whose ParentID equals the venue ID is joined, and one row comes back per address.
        strSQL = "Select AddressID, VenueID, VenueName1 From tbl_VCRMVenue INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID Where VenueID = @VenueID"
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' The ID is sent as NVarChar text, and Nothing is sent as an empty string.
        db.AddInParameter(dbCommand, "VenueID", Data.SqlDbType.NVarChar, If(VenueID, ""))
        oVelveRexDataSet = db.ExecuteDataSet(dbCommand)
        If oVelveRexDataSet.Tables(0).Rows.Count > 0 Then
            strXML = oVelveRexDataSet.GetXml
        End If
        oXmlDoc.LoadXml(strXML)
        Return oXmlDoc
    End Function

End Class
