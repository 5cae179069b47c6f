Option Compare Text

Imports AlreRen.velveRex.Library

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

Public Class VenueSelection
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selVenues As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnClear As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton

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

    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Public intSelectMode As Integer = 0
    ''' <summary>
    ''' Filled from the query string on first load only; on postbacks they stay Nothing.
    ''' </summary>
    Public strUpdateField As String
    Public strHiddenField As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Not Me.Page.IsPostBack Then              'First Time Page Load

            'Field on the calling page to update
            If Request.QueryString("updateField") <> "" Then
                strUpdateField = Request.QueryString("updateField")
                Display_Managed_Venues()
            Else
                Response.Redirect("Denied.aspx")
            End If

            If Request.QueryString("hiddenField") <> "" Then
                strHiddenField = Request.QueryString("hiddenField")
            End If
        End If

        ' Runs on every request, postbacks included, so the page's binding expressions are
        ' evaluated each time.
        Me.Page.DataBind()
    End Sub

    ''' <summary>
    ''' Fills selVenues with venues not marked ToBeDeleted, sorted by name, using the name as text
    ''' and VenueID as value. The inner join with tbl_VCRMAddresses lists a venue once per matching
    ''' address row and leaves out venues with no address row.
    ''' </summary>
    Sub Display_Managed_Venues()
        ' Cleared first so that repeated calls do not append duplicates.
        selVenues.Items.Clear()

        strSQL = "Select AddressID, VenueID, VenueName1 From tbl_VCRMVenue INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID  Where ToBeDeleted = 0 Order By VenueName1"

        Dim rdrVenues As SqlDataReader
        Dim oVenues As SqlDatabase
        Dim strVenueName As String = ""
        Dim strVenueID As String = ""

        oVenues = New SqlDatabase(strConnect)
        rdrVenues = oVenues.ExecuteReader(CommandType.Text, strSQL)

        Try
            While rdrVenues.Read()
                strVenueName = CStr(rdrVenues("VenueName1"))
                strVenueID = rdrVenues("VenueID").ToString()
                selVenues.Items.Add(New System.Web.UI.WebControls.ListItem(strVenueName, strVenueID))
            End While
        Finally
            ' The reader is closed even when a row fails to convert, e.g. CStr on a null
            ' VenueName1.
            rdrVenues.Close()
        End Try
        rdrVenues = Nothing
    End Sub

End Class
