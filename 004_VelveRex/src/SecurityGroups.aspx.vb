Option Compare Text

Imports AlreRen.velveRex.Library
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Security.Cryptography
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.SqlClient

''' <summary>
''' Lists the security profiles for selection, on a page that only opens when the user passes the
''' security check and an updateField query value is present. Page_Load sends a failed check to the
''' denial page. On the first request it stores updateField in a public field and fills
''' selSecurityGroup through DisplaySecurityProfiles. It then data-binds the page on every request.
''' </summary>
Public Class SecurityGroups
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Field initializers run top to bottom, so oVelveRexGlobalSettings must stay declared above
    ''' intRegion and strConnect, which both read from it.
    ''' </summary>
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Public strUpdateField As String
    Dim objUserDetails As Object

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

        Dim oSecurity As New SecurityCheck

        ' A Response.Redirect given only a URL ends the response, so nothing below runs when
        ' RunCheck returns False.
        If oSecurity.RunCheck(objUserDetails) = False Then Response.Redirect("denied.aspx?ErrorID=1001")


        If Not Page.IsPostBack Then
            If Request.QueryString("updateField") <> "" Then
                ' strUpdateField is set only on the first request; page fields are rebuilt on
                ' every request, so on a postback it is Nothing when DataBind runs.
                strUpdateField = Request.QueryString("updateField")


                DisplaySecurityProfiles()
            Else
                Response.Redirect("Denied.aspx")
            End If

        End If

        Page.DataBind()

    End Sub

    Sub DisplaySecurityProfiles()


        Dim objDatabase As SqlDatabase

        Dim dtrView As SqlDataReader

        Dim strSecurityBy As String = ""

        selSecurityGroup.Items.Clear()
        strSQL = "SELECT * From tbl_VCRMSecurityProfiles  Order By ProfileName"
        objDatabase = New SqlDatabase(strConnect)
        ' ExecuteReader is called before Try, so if it throws, the Finally block never closes an
        ' unassigned reader; once the reader is open, it is closed even if a row fails.
        dtrView = objDatabase.ExecuteReader(CommandType.Text, strSQL)
        Try
        Do While dtrView.Read

            strSecurityBy = dtrView("ProfileName")

            ' Each row becomes one entry showing ProfileName with SecProfileID as its value, in
            ' name order; the earlier Clear keeps repeated calls from duplicating entries.
            selSecurityGroup.Items.Add(New ListItem(strSecurityBy, dtrView("SecProfileID")))

        Loop
        Finally
        dtrView.Close()
        dtrView = Nothing
        End Try


    End Sub


End Class
