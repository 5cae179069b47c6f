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

Public Class system_module
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnEnableSRS As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblConnectionState As System.Web.UI.WebControls.Label
    Protected WithEvents imgIcon As System.Web.UI.HtmlControls.HtmlImage
    Public oSecurityCheck As New SecurityCheck
    Public oVelveRexGlobalSettings As New GlobalSettings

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
        If oVelveRexGlobalSettings.EnableBelroLor Then
            hdnEnableSRS.Value = "1"

            lblConnectionState.Text = "Connected via belroLor"

        End If
        Page.DataBind()
    End Sub

End Class
