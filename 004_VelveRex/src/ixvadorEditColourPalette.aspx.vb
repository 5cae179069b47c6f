Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Page for picking colours. The "mode" query value is kept in hdnMode so that it survives
''' postbacks.
''' </summary>
Public Class versaeditcolourpalette
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents colour1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnMode As System.Web.UI.HtmlControls.HtmlInputHidden

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Page.IsPostBack = False Then

            ' Only a numeric "mode" is copied. A missing or non-numeric value falls back to "1".
            ' This runs on the first request only, so later postbacks keep whatever hdnMode
            ' already holds.
            If IsNumeric(Request.QueryString("mode")) Then
                hdnMode.Value = Request.QueryString("mode")
            Else
                hdnMode.Value = "1"
            End If
           
        End If

        ' Evaluates the page's data-binding expressions on every request, postbacks included.
        Page.DataBind()
    End Sub
End Class
