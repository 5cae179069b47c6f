Imports System.Web

Public Class ModalForm
    Inherits System.Web.UI.Page
    Public strPageTitle As String
    Public strFormURL As String
    Public strWindowWidth As String = "100%"
    Public strWindowHeight As String = "100%"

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
        If Not Page.IsPostBack Then
            If Request.QueryString("FormURL") <> "" Then
                strFormURL = Request.QueryString("FormURL")
            End If
            If Request.QueryString("PageTitle") <> "" Then
                strPageTitle = Request.QueryString("PageTitle")
            End If
            If Request.QueryString("Width") <> "" Then
                strWindowWidth = Request.QueryString("Width")
            End If
            If Request.QueryString("Height") <> "" Then
                strWindowHeight = Request.QueryString("Height")
            End If
        End If
        'Put user code to initialize the page here
        Page.EnableViewState = False
        Page.DataBind()
    End Sub

End Class
