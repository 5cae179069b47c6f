Option Compare Text
Option Strict Off
Option Explicit On 

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.velveRex.Library
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Class FunctionCategoryList
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString()
    Dim strSQL As String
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

    ''' <summary>
    ''' Only administrators who also have function management rights get past these checks; any
    ''' other user is redirected, which ends the request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim objSecurityCheck As New SecurityCheck()
        Dim blnSecurityPassed As Boolean = objSecurityCheck.RunCheck(objUserDetails)
        If blnSecurityPassed = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        Else
            objSecurityCheck.UserID = objUserDetails.UserID
            If objSecurityCheck.IsAdministrator() = False Then
                Response.Redirect("denied.aspx")
            Else
                If objUserDetails.ManageFunctions = False Then
                    Response.Redirect("denied.aspx")
                End If
            End If
        End If
        If Page.IsPostBack = False Then
            Display_FunctionCategories()
        End If
    End Sub

    ''' <summary>
    ''' Loads every category, sorted by name, into a DataSet and binds the grid to the default view
    ''' of its first table.
    ''' </summary>
    Public Sub Display_FunctionCategories()
        strSQL = "Select * From tbl_VCRMFunctionCategory " & _
            "Order By FunctionCategory"
        Dim dsList As DataSet
        Dim dbGetDataList As New Sql.SqlDatabase(strConnect)
        dsList = dbGetDataList.ExecuteDataSet(CommandType.Text, strSQL)
        dgFunctionCategory.DataSource = dsList.Tables(0).DefaultView
        dgFunctionCategory.DataBind()
    End Sub
    Public Sub Bound_FunctionCategories(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objView As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            objArgs.Item.Attributes("style") = "cursor:default"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this, '" + objView("FunctionCategoryID").ToString + "', '" & HttpUtility.JavaScriptStringEncode(CStr(objView("FunctionCategory"))) & "');"
        End If
    End Sub
End Class
