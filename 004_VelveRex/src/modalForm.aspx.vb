Option Compare Text

''' <summary>
''' Page that reads a target URL, title and window size from the query string and exposes them,
''' HTML-encoded, as public fields before data binding.
''' </summary>
Public Class ModalForm
    Inherits System.Web.UI.Page
    Public strPageTitle As String
    Public strFormURL As String
    ''' <summary>
    ''' Used unless the query string supplies Width or Height.
    ''' </summary>
    Public strWindowWidth As String = "100%"
    Public strWindowHeight As String = "100%"

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not (Page.IsPostBack) Then
            If Request.QueryString("FormURL") <> "" Then
                ' A FormURL that fails the site check is dropped, leaving strFormURL as Nothing.
                If IsSiteUrl(Request.QueryString("FormURL")) Then
                    strFormURL = Server.HtmlEncode(Request.QueryString("FormURL"))
                End If
            End If
            If Request.QueryString("PageTitle") <> "" Then
                strPageTitle = Server.HtmlEncode(Request.QueryString("PageTitle"))
            End If
            If Request.QueryString("Width") <> "" Then
                strWindowWidth = Server.HtmlEncode(Request.QueryString("Width"))
            End If
            If Request.QueryString("Height") <> "" Then
                strWindowHeight = Server.HtmlEncode(Request.QueryString("Height"))
            End If
        End If
        ' The fields are set only on the first request, and nothing is kept in view state.
        Page.EnableViewState = False
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Resolves the value against the current request URL, so "edit.aspx?id=3" becomes an absolute
    ''' URL on this host. Only http or https on the same host, compared case-insensitively, passes,
    ''' and the port is not compared.
    ''' </summary>
    Private Function IsSiteUrl(ByVal strUrl As String) As Boolean
        Dim uriTarget As Uri = Nothing
        If Not Uri.TryCreate(Request.Url, strUrl, uriTarget) Then
            Return False
        End If
        Return (uriTarget.Scheme = Uri.UriSchemeHttp OrElse uriTarget.Scheme = Uri.UriSchemeHttps) _
            AndAlso String.Equals(uriTarget.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
