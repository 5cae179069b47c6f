Option Compare Text

Imports System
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


<WebService(Namespace:="http://tempuri.org/")> _
Public Class report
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
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString

    <WebMethod()> _
    Public Function GetReportByID(ByVal intReportID As Integer) As XmlDocument

        Dim blnCustomReport As Boolean

        Dim oGetReportDetails As New ReportDetails
        oGetReportDetails.ConnectionString = strConnect

        Dim return_XmlDoc As New XmlDocument
        Dim ReturnXML As XmlDocument

        blnCustomReport = False
        oGetReportDetails.ID = intReportID
        oGetReportDetails.GetReportDetails()

        oGetReportDetails.Name = Replace(Replace(Replace(oGetReportDetails.Name, "&", "&amp;"), "<", "&lt;"), ">", "&gt;")

        oGetReportDetails.Description = Replace(Replace(Replace(oGetReportDetails.Description, "&", "&amp;"), "<", "&lt;"), ">", "&gt;")

        Dim strReturnXML As String
        strReturnXML = "<ReportDetails>" _
            & "<ReportID>" & oGetReportDetails.ID.ToString & "</ReportID>" _
            & "<ReportName>" & oGetReportDetails.Name & "</ReportName>" _
            & "<Description>" & oGetReportDetails.Description & "</Description>" _
            & "<Report><![CDATA[" & Replace(oGetReportDetails.Report, "]]>", "]]]]><![CDATA[>") & "]]></Report>" _
            & "</ReportDetails>"

        strReturnXML = "<SystemReport>" & strReturnXML & "</SystemReport>"

        return_XmlDoc.LoadXml(strReturnXML)

        ReturnXML = return_XmlDoc

        Return ReturnXML

    End Function

End Class
