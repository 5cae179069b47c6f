Option Compare Text
Option Strict Off
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' Fills the selOrganizations list with organizations. The list can be narrowed to one contact, and
''' the field names taken from the query string stay available to the page markup.
''' </summary>
Public Class OrganizationSelection
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    ''' <summary>
    ''' Field initializers run when the page instance is created, so the connection string is read
    ''' from the settings object on every request.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Public intSelectMode As Integer = 0
    ''' <summary>
    ''' These public fields are only assigned on a first request. A new page instance is built per
    ''' request, so on a postback they are still Nothing when Page.DataBind runs.
    ''' </summary>
    Public strUpdateField As String
    Public strHiddenField As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intParentTypeID As Integer = 0
        Dim strParentID As String = ""

        If Not Page.IsPostBack Then

            ' Request.QueryString returns Nothing for a missing key, and VB treats Nothing = "" as
            ' True, so an absent ContactID and an empty one behave the same.
            If Not Request.QueryString("ContactID") = "" Then
                strParentID = Request.QueryString("ContactID")
            End If

            ' Without updateField the request goes to Denied.aspx, and Response.Redirect ends the
            ' response there, so hiddenField is never read.
            If Not Request.QueryString("updateField") = "" Then
                strUpdateField = Request.QueryString("updateField")
                ' An empty strParentID lists every organization that is not marked for deletion.
                Display_Managed_Organizations(strParentID)
            Else
                Response.Redirect("Denied.aspx")
            End If

            If Not Request.QueryString("hiddenField") = "" Then
                strHiddenField = Request.QueryString("hiddenField")
            End If

        End If

        Page.DataBind()
    End Sub

    Public Sub Display_Managed_Organizations(ByVal ContactID As String)
        Dim objSQLDatareader As SqlDataReader
        Dim oDatabase1 As SqlDatabase
        Dim objCommand As DbCommand
        Dim strName As String = ""
        Dim strOrganizationID As String = ""

        selOrganizations.Items.Clear()

        ' DISTINCT is needed because the left join returns one row per contact link; unfiltered,
        ' an organization linked to three contacts would otherwise appear three times.
        strSQL = "SELECT DISTINCT tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1 FROM tbl_VCRMOrganization LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID  Where ToBeDeleted = 0"

        If Not ContactID = "" Then
            ' Filtering on a column of the joined table drops organizations with no matching link,
            ' so the join acts as an inner join whenever a contact is given.
            strSQL = strSQL & " AND tbl_VCRMContactOrganization.ContactID = @ContactID"
        End If

        strSQL = strSQL & " Order By tbl_VCRMOrganization.Name1"

        oDatabase1 = New SqlDatabase(strConnect)
        objCommand = oDatabase1.GetSqlStringCommand(strSQL)
        ' The parameter is added under the same test as the clause, keeping the SQL text and its
        ' parameters in step.
        If Not ContactID = "" Then
            oDatabase1.AddInParameter(objCommand, "@ContactID", DbType.String, ContactID)
        End If
        objSQLDatareader = oDatabase1.ExecuteReader(objCommand)

        While objSQLDatareader.Read()
            ' With Option Strict Off, the field value is converted implicitly, and a DBNull name
            ' would raise an InvalidCastException here.
            strName = objSQLDatareader("Name1")
            strOrganizationID = objSQLDatareader("OrganizationID").ToString

            selOrganizations.Items.Add(New ListItem(strName, strOrganizationID))
        End While

        objSQLDatareader.Close()
        objSQLDatareader = Nothing

    End Sub

End Class
