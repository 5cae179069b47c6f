Imports System
Imports System.Data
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
Public Class wsCheckCategories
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
    Dim strSQL As String

    <WebMethod()> _
    Public Function GetSecondaryCategories(ByVal intPrimaryCategoryID As Integer, ByVal intParentTypeID As Integer) As XmlDocument
        Dim ReturnXML As XmlDocument
        Dim return_XmlDoc = New XmlDocument()
        Dim ds As DataSet
        Dim ReturnXMLString As String = "<NewDataSet><NotFound/></NewDataSet>"
        Dim objDatabase As SqlDatabase

        If intParentTypeID = 1 Then
            strSQL = "Select tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID, tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory " _
                    & "From tbl_VCRMOrganizationSecondaryCategory " _
                    & "INNER JOIN tbl_VCRMCategorySets ON tbl_VCRMCategorySets.SecondaryCategoryID = tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID  " _
                    & "Where PrimaryCategoryID = " & intPrimaryCategoryID.ToString() & " And ParentTypeID = 1 Order By SecondaryCategory"
        Else
            strSQL = "Select tbl_VCRMContactSecondaryCategory.SecondaryCategoryID, tbl_VCRMContactSecondaryCategory.SecondaryCategory " _
                    & "From tbl_VCRMContactSecondaryCategory " _
                    & "INNER JOIN tbl_VCRMCategorySets ON tbl_VCRMCategorySets.SecondaryCategoryID = tbl_VCRMContactSecondaryCategory.SecondaryCategoryID  " _
                    & "Where PrimaryCategoryID = " & intPrimaryCategoryID.ToString() & " And ParentTypeID = 2 Order By SecondaryCategory"
        End If

        objDatabase = New SqlDatabase(strConnect)
        ds = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        If ds.Tables(0).Rows.Count > 0 Then ReturnXMLString = ds.GetXml

        return_XmlDoc.LoadXml(ReturnXMLString)
        ReturnXML = return_XmlDoc

        Return ReturnXML
    End Function

End Class
