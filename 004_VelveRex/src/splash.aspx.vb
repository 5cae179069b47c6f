Option Compare Text
Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.velveRex
Imports AlreRen.velveRex.Library

Public Class splash
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Public objAssemblyInfo As New ProjectInfo
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Public intSplashDuration As Integer = oVelveRexGlobalSettings.SplashDuration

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
        'Put user code to initialize the page here
        intSplashDuration = intSplashDuration * 500

        Page.DataBind()
    End Sub

End Class
