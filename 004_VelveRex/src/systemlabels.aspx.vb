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

Public Class systemlabels
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents cellIFRAME As System.Web.UI.HtmlControls.HtmlTableCell
    Dim objUserDetails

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
        Dim oSecurityCheck As New SecurityCheck
        If oSecurityCheck.RunCheck(objUserDetails) = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If

        If Not Page.IsPostBack Then

        End If

        Page.DataBind()
    End Sub

End Class
