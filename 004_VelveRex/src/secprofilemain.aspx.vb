Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

''' <summary>
''' Admin page holding the profile buttons: they are enabled only for administrators, a postback
''' with hdnDelete set to 1 deletes the profile named in hdnSPID, and every postback ends by running
''' the client script cmdRefresh.
''' </summary>
Public Class secprofilemain
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.VelveRex.Library.GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Dim oSecurityCheck As New SecurityCheck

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

    Private objUserDetails
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Disable the submit button, and then re-enable it if they have Admin rights
        btnAdd.Disabled = True
        btnRemove.Disabled = True
        btnOK.Disabled = True

        ' The administrator result is kept so that deletion on postback is gated by it, not just
        ' the buttons.
        Dim blnIsAdministrator As Boolean = False

        If oSecurityCheck.RunCheck(objUserDetails) Then
            If oSecurityCheck.IsAdministrator() Then
                blnIsAdministrator = True
                btnAdd.Disabled = False
                btnRemove.Disabled = False
                btnOK.Disabled = False
            End If
        Else
            Response.Redirect("denied.aspx?ErrorID=1001")
        End If

        '-------------------------------------------------------------------------------------------
        ' When user posts back to page
        '-------------------------------------------------------------------------------------------

        If Me.Page.IsPostBack Then

            ' A delete needs administrator rights and an hdnDelete value that is numeric and equal
            ' to 1.
            If blnIsAdministrator AndAlso IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) = 1 Then
                    Delete_SecurityProfile()
                End If
            End If

            ' The script is appended to the page's controls on every postback, whether or not a
            ' delete ran.
            Dim clnt As New LiteralControl
            clnt.Text = "<script>cmdRefresh();</script>"
            Me.Page.Controls.Add(clnt)

        End If

        ' DataBind evaluates any data-binding expressions in the page markup on every request.
        Me.Page.DataBind()

    End Sub

    Sub Delete_SecurityProfile()

        ' A non-numeric hdnSPID skips the delete; the ID is passed as a Decimal parameter.
        If IsNumeric(hdnSPID.Value) Then
            strSQL = "Delete From tbl_VCRMSecurityProfiles  Where SecProfileID = @SecProfileID"
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@SecProfileID", DbType.Decimal, CDec(hdnSPID.Value))
            Dim intRowsAffected As Integer = db.ExecuteNonQuery(cmd)
        End If

    End Sub


End Class
