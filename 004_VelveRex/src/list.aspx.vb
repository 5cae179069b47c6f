Option Compare Text
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Imports AlreRen.velveRex
Imports AlreRen.velveRex.Library

Public Class systemlabels_list
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents dgSystemLabels As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Holds the query text of the last BindDataGrid call; DoItemUpdate declares its own local
    ''' variable of the same name instead.
    ''' </summary>
    Dim strSQL As String
    
    Dim oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' The connection string is read once, when the page object is built, from a new GlobalSettings
    ''' instance, and is used by both the select and the update.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim objUserDetails

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim oSecurityCheck As New SecurityCheck
        ' If the check fails, the user is sent to the denied page; Response.Redirect ends the
        ' request there, so the grid is not bound.
        If oSecurityCheck.RunCheck(objUserDetails) = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If

        ' On postbacks the grid comes back from view state, and the edit handlers rebind it
        ' themselves after they change the edit row.
        If Not Page.IsPostBack Then
            BindDataGrid()
        End If

    End Sub

    ''' <summary>
    ''' Reloads every label row, ordered by LabelID, and binds the first result table to the grid;
    ''' each call runs a fresh query, so saved changes show up right after an update.
    ''' </summary>
    Sub BindDataGrid()

        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objDS As New DataSet

        strSQL = "Select LabelID, SystemLabel, DefaultLabel, CustomLabel FROM tbl_VCRMSystemLabels " & _
        "ORDER BY LabelID"
        objDS = db.ExecuteDataSet(CommandType.Text, strSQL)

        dgSystemLabels.DataSource = objDS.Tables(0).DefaultView
        dgSystemLabels.DataBind()

        objDS.Dispose()
        objDS = Nothing

        db = Nothing

    End Sub

    Sub DoItemEdit(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)
        ' Putting the clicked row's index in EditItemIndex switches that row to its edit template;
        ' the rebind makes the change visible.
        dgSystemLabels.EditItemIndex = objArgs.Item.ItemIndex

        BindDataGrid()
    End Sub

    Sub DoItemCancel(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)
        ' A value of -1 means no row is in edit mode, so every row renders read-only again.
        dgSystemLabels.EditItemIndex = -1

        BindDataGrid()
    End Sub

    Sub DoItemUpdate(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)

        ' The text box exists only in the edit template of the row being saved.
        Dim oText As TextBox = objArgs.Item.FindControl("txtCustomLabel")

        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim strSQL As String = _
        "UPDATE tbl_VCRMSystemLabels SET CustomLabel = @CustomLabel " & _
        "WHERE LabelID = @LabelID"
        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@CustomLabel", DbType.String, oText.Text)
        ' The grid's data key for the saved row is sent as the label id, so only that one table
        ' row is changed.
        db.AddInParameter(cmd, "@LabelID", DbType.Int32, dgSystemLabels.DataKeys(objArgs.Item.ItemIndex))
        Dim intTotal As Integer = db.ExecuteNonQuery(cmd)
        db = Nothing

        ' Edit mode is cleared before rebinding, so the row is redrawn read-only with its new
        ' custom label.
        dgSystemLabels.EditItemIndex = -1

        BindDataGrid()
    End Sub

End Class
