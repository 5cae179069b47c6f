Imports System.Web
Imports AlreRen.velveRex.Library

Public Class denied
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hlkAdminEmail As System.Web.UI.WebControls.HyperLink

    ''' <summary>
    ''' These defaults are shown unless the ErrorID matches a code known to the Select Case below.
    ''' </summary>
    Public strTitle As String = "Permission Denied"
    Public strMessage As String = "You do not have permission to view the page you have requested."

    Private oVelveRexGlobalSettings As New GlobalSettings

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
        Dim intError As Integer
        Dim strEmailAddress As String = oVelveRexGlobalSettings.SysAdminEmail

        If Not Page.IsPostBack Then
            ' IsNumeric protects CInt from bad input, so a missing or non-numeric ErrorID keeps
            ' the defaults. DocumentList redirects here with 1001 when its security check fails.
            If IsNumeric(Request.QueryString("ErrorID")) Then
                intError = CInt(Request.QueryString("ErrorID"))
                Select Case intError
                    Case 1001
                        strTitle = "Session Expiried!"
                        strMessage = "Please login again."
                End Select
            End If

            ' Both the mailto link and its visible text come from the SysAdminEmail setting.
            hlkAdminEmail.NavigateUrl = "mailto:" & strEmailAddress
            hlkAdminEmail.Text = strEmailAddress
        End If

        ' Runs on every request, so the markup bindings see strTitle and strMessage as they stand
        ' after the code above.
        Page.DataBind()
    End Sub

End Class
