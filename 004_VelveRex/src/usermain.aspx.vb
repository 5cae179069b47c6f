Imports System

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


'Import Database specific namespaces
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

Public Class usermain
    Inherits System.Web.UI.Page

    Dim oSecurityCheck As New SecurityCheck
    Private objUserDetails

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        btnAdd.Disabled = True
        btnRemove.Disabled = True
        ' User Verification
        If oSecurityCheck.RunCheck(objUserDetails) Then
            If oSecurityCheck.IsAdministrator Then
                btnAdd.Disabled = False
                btnRemove.Disabled = False
            End If
        End If

        Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
        If oVelveRexGlobalSettings.EnableBelroLor Then
            btnRemove.Visible = False
        End If

    End Sub

End Class
