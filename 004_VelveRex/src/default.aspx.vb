Imports System.Web
Imports AlreRen.velveRex.Library

Public Class _default
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private oVelveRexGlobalSettings As New GlobalSettings
    Public intSplashDuration As Integer = oVelveRexGlobalSettings.SplashDuration
    Public intFullscreen As Integer = oVelveRexGlobalSettings.Fullscreen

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
        Page.DataBind()
    End Sub

End Class
