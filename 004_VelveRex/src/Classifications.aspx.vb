' Shows the category classifications of one contact or one organization in a DataGrid, chosen by
' the page's query string. Page_Load copies the connection string from the global settings into
' strConnect and then calls one of the two Show_ methods, which both depend on that field being
' set first. Each method runs a parameterized query that joins the category table to its primary
' and secondary name tables, then binds the first result table to dgClassifications. With neither
' query-string value present, the grid is left unbound.
Option Compare Text

Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class Classifications
	Inherits System.Web.UI.Page

	''' <summary>
	''' strSQL is shared by both Show_ methods and overwritten before each use; strConnect is filled
	''' on every request in Page_Load.
	''' </summary>
	Private strConnect, strSQL As String
	Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
	Protected WithEvents dgClassifications As System.Web.UI.WebControls.DataGrid

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		strConnect = oVelveRexGlobalSettings.ConnectionString
		' A missing key returns Nothing, which VB string comparison treats as equal to "", so
		' absent and empty values are both skipped. ContactID wins when both keys are given.
		If Request.QueryString("ContactID") <> "" Then
			Show_Contact_Classifications(Request.QueryString("ContactID"))
		ElseIf Request.QueryString("OrganizationID") <> "" Then
			Show_Organization_Classifications(Request.QueryString("OrganizationID"))
		End If
	End Sub

	Public Sub Show_Contact_Classifications(ByVal ContactID As String)
		' The INNER JOIN drops category rows whose primary ID has no match. The LEFT OUTER JOIN
		' keeps rows whose SecondaryCategoryID has no match, such as -1, which the CASE shows as
		' 'All'. Rows sort by LevelID, then primary name, then secondary name.
		strSQL = "SELECT tbl_VCRMContactCategory.LevelID, tbl_VCRMContactPrimaryCategory.PrimaryCategory, " & _
				"(CASE WHEN tbl_VCRMContactCategory.SecondaryCategoryID = -1 THEN 'All' " & _
				"ELSE tbl_VCRMContactSecondaryCategory.SecondaryCategory END) As SecondaryCategory " & _
				"FROM tbl_VCRMContactCategory INNER JOIN tbl_VCRMContactPrimaryCategory ON " & _
				" tbl_VCRMContactCategory.PrimaryCategoryID = tbl_VCRMContactPrimaryCategory.PrimaryCategoryID " & _
				"LEFT OUTER JOIN tbl_VCRMContactSecondaryCategory ON " & _
				" tbl_VCRMContactCategory.SecondaryCategoryID = tbl_VCRMContactSecondaryCategory.SecondaryCategoryID " & _
				" Where ContactID = @ContactID " & _
				"ORDER BY dbo.tbl_VCRMContactCategory.LevelID, tbl_VCRMContactPrimaryCategory.PrimaryCategory, " & _
				"tbl_VCRMContactSecondaryCategory.SecondaryCategory "

		Dim dsList As DataSet
		Dim db As Database
		Dim oCommand As DbCommand
		db = New SqlDatabase(strConnect)
		oCommand = db.GetSqlStringCommand(strSQL)
		' The query-string value reaches SQL Server as a string parameter value, not as part of
		' the SQL text.
		db.AddInParameter(oCommand, "@ContactID", DbType.String, ContactID)
		dsList = db.ExecuteDataSet(oCommand)
		' The first table's default view is bound, so zero matching rows give an empty grid.
		dgClassifications.DataSource = dsList.Tables(0).DefaultView
		dgClassifications.DataBind()
	End Sub

	''' <summary>
	''' Works like Show_Contact_Classifications, but uses the organization tables and the
	''' OrganizationID key.
	''' </summary>
	Public Sub Show_Organization_Classifications(ByVal OrganizationID As String)
		strSQL = "SELECT tbl_VCRMOrganizationCategory.LevelID, tbl_VCRMOrganizationPrimaryCategory.PrimaryCategory, " & _
				"(CASE WHEN tbl_VCRMOrganizationCategory.SecondaryCategoryID = -1 THEN 'All' " & _
				"ELSE tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory END) As SecondaryCategory " & _
				"FROM tbl_VCRMOrganizationCategory INNER JOIN tbl_VCRMOrganizationPrimaryCategory ON " & _
				" tbl_VCRMOrganizationCategory.PrimaryCategoryID = tbl_VCRMOrganizationPrimaryCategory.PrimaryCategoryID " & _
				"LEFT OUTER JOIN tbl_VCRMOrganizationSecondaryCategory ON " & _
				" tbl_VCRMOrganizationCategory.SecondaryCategoryID = tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID " & _
				" Where OrganizationID = @OrganizationID " & _
				"ORDER BY dbo.tbl_VCRMOrganizationCategory.LevelID, tbl_VCRMOrganizationPrimaryCategory.PrimaryCategory, " & _
				"tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory "

		Dim dsList As DataSet
		Dim db As Database
		Dim oCommand As DbCommand
		db = New SqlDatabase(strConnect)
		oCommand = db.GetSqlStringCommand(strSQL)
		db.AddInParameter(oCommand, "@OrganizationID", DbType.String, OrganizationID)
		dsList = db.ExecuteDataSet(oCommand)
		dgClassifications.DataSource = dsList.Tables(0).DefaultView
		dgClassifications.DataBind()
	End Sub
End Class
