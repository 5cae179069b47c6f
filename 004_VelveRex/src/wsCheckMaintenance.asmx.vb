Option Compare Text
Option Strict On

Imports System.Web.Services
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Xml

<System.Web.Services.WebService(Namespace:="http://tempuri.org/VelveRex/wsCheckMaintenance")> _
Public Class wsCheckMaintenance
    Inherits System.Web.Services.WebService

    Private oVelveRexGlobalSettings As New GlobalSettings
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
    Public Function GetAvailableMaintenanceNotes() As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        ' Each contact or organization is returned only while the current time falls in the same
        ' clock minute as its ScheduledMaintenance, because DateDiff counts minute boundaries
        ' crossed. For example, a schedule of 10:15:40 matches at 10:15:02 but not at 10:16:00, so
        ' a caller that polls less than once a minute can miss a record. Contacts are tagged
        ' ParentTypeID 2 and organizations 1.
        strSQL = "Select 2 As ParentTypeID, ContactID As ParentID From tbl_VCRMContact Where ToBeDeleted = 0 AND DateDiff(n, ScheduledMaintenance, GetDate()) = 0 " & _
                    "UNION " & _
                    "Select 1 As ParentTypeID, OrganizationID As ParentID From tbl_VCRMOrganization Where ToBeDeleted = 0 AND DateDiff(n, ScheduledMaintenance, GetDate()) = 0 "
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        oVelveRexDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
        ' GetXml produces a NewDataSet root with one Table element per row, each holding
        ' ParentTypeID and ParentID.
        oXmlDoc.LoadXml(oVelveRexDataSet.GetXml)
        Return oXmlDoc
    End Function

    <WebMethod()> _
    Public Function NotifyLicenseExpiry() As XmlDocument
        Dim oXmlDoc As New XmlDocument
        Dim oVelveRexDataSet As DataSet
        ' DateDiff counts month boundaries crossed from LicenseExpiry to now, so a row qualifies
        ' once two or more have passed. For example, an expiry at the end of January qualifies on
        ' the first of March. Expiries still in the future give a negative count and are excluded.
        strSQL = "Select tbl_OBTAFENContactTraining.*, CourseName, FirstName, LastName From tbl_OBTAFENContactTraining " & _
                 "INNER JOIN tbl_OBTAFENCourses ON tbl_OBTAFENCourses.CourseID = tbl_OBTAFENContactTraining.CourseID " & _
                 "INNER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_OBTAFENContactTraining.ContactID  " & _
                 "Where DateDiff(m, LicenseExpiry, GetDate()) >= 2"
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        oVelveRexDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
        oXmlDoc.LoadXml(oVelveRexDataSet.GetXml)
        Return oXmlDoc
    End Function

End Class
