Option Compare Text

Public Class Confirm
	Inherits System.Web.UI.Page

	Public strMessage As String

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not Page.IsPostBack Then
			' Encoding happens before <br> is swapped in, or the tag itself would be encoded.
			' "[]" survives encoding, so "Saved[]Done" shows as two lines.
			strMessage = Server.HtmlEncode(Request.QueryString("Message"))
			strMessage = Replace(strMessage, "[]", "<br>")
		End If
		Page.DataBind()
	End Sub
End Class
