Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.OleDb
Public Class OBTAFENTesting
	Inherits System.Web.UI.Page
	Protected WithEvents hdnOrganizationID As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents CustomLicense As jalleVan.CustomOrganization1
	Protected WithEvents hdnContactID As System.Web.UI.HtmlControls.HtmlInputHidden
       Protected WithEvents divControls As System.Web.UI.HtmlControls.HtmlGenericControl
       Dim intRegion As Integer = System.Configuration.ConfigurationSettings.AppSettings("Region")
       Dim strConnect As String = System.Configuration.ConfigurationSettings.AppSettings("CRMDSN")
	Dim strSQL As String

#Region " Web Form Designer Generated Code "

       'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

       'Anytime the drop down is reloaded, the load event occurs and not the init event.
       Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
           'Put user code to initialize the page here
           CustomLicense.ConnectionString = strConnect
           CustomLicense.Region = intRegion
           CustomLicense.OrganizationID = New Guid(hdnOrganizationID.Value)
       End Sub

End Class
