Option Compare Text
Option Strict Off
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Web.HttpApplicationState
Imports System.Web.UI.WebControls

''' <summary>
''' Shows the primary categories of organizations or contacts in a grid, restricted to
''' administrators.
''' </summary>
Public Class PrimaryCategoryList
    Inherits UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' Passed to RunCheck and then read late bound through UserID, which Option Strict Off allows.
    ''' </summary>
    Dim objUserDetails As Object
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String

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
        Dim intParentTypeID As Integer

        'Security Check Code
        Dim oSecurityCheck As New SecurityCheck
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            ' A failed check redirects and ends the response; otherwise the user must also be an
            ' administrator, or the user is redirected to denied.aspx.
            Response.Redirect("denied.aspx?ErrorID=1001")
        Else
            oSecurityCheck.UserID = objUserDetails.UserID
            If Not oSecurityCheck.IsAdministrator Then
                Response.Redirect("denied.aspx")
            End If
        End If

        If Not Page.IsPostBack Then
            ' IsNumeric accepts values such as "2.5", which become 2 when assigned to an Integer
            ' because VB rounds halves to even; a non-numeric value leaves the grid unbound.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                intParentTypeID = Request.QueryString("ParentTypeID")
                Display_PrimaryCategories(intParentTypeID)
            End If
        End If

    End Sub

    Public Sub Display_PrimaryCategories(ByVal ParentTypeID As Integer)

        ' strSQL starts as Nothing, so any other parent type leaves it unset, and the test below
        ' skips the query.
        If ParentTypeID = AlreRen.velveRex.Library.ParentType.Organization Then
            strSQL = "Select * From tbl_VCRMOrganizationPrimaryCategory Order By PrimaryCategory"
        ElseIf ParentTypeID = AlreRen.velveRex.Library.ParentType.Contact Then
            strSQL = "Select * From tbl_VCRMContactPrimaryCategory Order By PrimaryCategory"
        End If

        If Not strSQL = "" Then

            Dim objDS1 As DataSet
            Dim oDatabase1 As New SqlDatabase(strConnect)

            objDS1 = oDatabase1.ExecuteDataSet(CommandType.Text, strSQL)
            ' Binding the grid to the first table's view lets each row expose its columns by name
            ' as a DataRowView in the item handler.
            dgPrimaryCategory.DataSource = objDS1.Tables(0).DefaultView
            dgPrimaryCategory.DataBind()

        End If


    End Sub

    Public Sub Bound_PrimaryCategories(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Header, footer and other item types have no data row, so only ordinary and alternating
        ' rows get the attributes.
        If objArgs.Item.ItemType = ListItemType.Item _
        Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            ' Select the correct row from the table
            Dim DataRowView1 As DataRowView
            DataRowView1 = CType(objArgs.Item.DataItem, DataRowView)

            ' Set the default cursor type for the rows
            objArgs.Item.Attributes("style") = "cursor:default"

            ' Add the javascript for highlighting the current row
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this, '" & DataRowView1("PrimaryCategoryID").ToString() & "', '" & HttpUtility.JavaScriptStringEncode(DataRowView1("PrimaryCategory").ToString()) & "');"

        End If
    End Sub
End Class
