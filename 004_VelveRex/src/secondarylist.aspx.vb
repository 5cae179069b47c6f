Option Compare Text
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library

''' <summary>
''' Admin-only page that lists the secondary categories of either organizations or contacts in a
''' grid and makes each grid row call a client-side click handler with that row's ID and name.
''' </summary>
Public Class SecondaryCategoryList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The connection string is read from the global settings once for each page instance and is
    ''' used by Display_SecondaryCategories.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.VelveRex.Library.GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' strSQL stays empty unless ParentTypeID is 1 or 2, and Display_SecondaryCategories relies on
    ''' that to skip the query.
    ''' </summary>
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

    ''' <summary>
    ''' This is an untyped field that is passed to RunCheck, and its UserID is then read, so the
    ''' code depends on RunCheck having set it.
    ''' </summary>
    Private objUserDetails
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim CheckSecurity As New SecurityCheck

        If Not CheckSecurity.RunCheck(objUserDetails) Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        Else
            CheckSecurity.UserID = objUserDetails.UserID

            If Not CheckSecurity.IsAdministrator() Then
                Response.Redirect("denied.aspx")
            End If
        End If

        ' The grid is only queried and bound on the first request, not on postbacks.
        If Me.Page.IsPostBack = False Then

            ' IsNumeric screens the value before the Integer conversion, so a missing or
            ' non-numeric ParentTypeID leaves the grid unbound; "1.4" passes the check and
            ' converts to 1.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                Dim inParentTypeID As Integer = Request.QueryString("ParentTypeID")
                Display_SecondaryCategories(inParentTypeID)
            End If

        End If

    End Sub

    ''' <summary>
    ''' A value of 1 selects the organization table and 2 selects the contact table; any other value
    ''' runs no query, and both lists are sorted by name.
    ''' </summary>
    Sub Display_SecondaryCategories(ByVal ParentTypeID As Integer)

        If ParentTypeID = 1 Then
            strSQL = "Select * From tbl_VCRMOrganizationSecondaryCategory Order By SecondaryCategory"
        ElseIf ParentTypeID = 2 Then
            strSQL = "Select * From tbl_VCRMContactSecondaryCategory Order By SecondaryCategory"
        End If

        If strSQL <> "" Then
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim dsData As DataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

            ' The grid binds to the first table of the returned DataSet.
            dgSecondaryCategory.DataSource() = dsData.Tables(0).DefaultView
            dgSecondaryCategory.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' This is an item-bound handler: header, footer and other rows fail the Item/AlternatingItem
    ''' test and get no click handler.
    ''' </summary>
    Sub Bound_SecondaryCategories(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim drv As DataRowView = objArgs.Item.DataItem

            objArgs.Item.Attributes("style") = "cursor:default"
            ' The name is JavaScript-string-encoded so that quotes or backslashes in a category
            ' name stay inside its single-quoted argument, while the ID is inserted as plain text.
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this, '" & drv("SecondaryCategoryID").ToString & "', '" & HttpUtility.JavaScriptStringEncode(Convert.ToString(drv("SecondaryCategory"))) & "');"

        End If

    End Sub

End Class
