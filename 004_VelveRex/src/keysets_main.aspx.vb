Option Strict Off
Option Explicit On

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' Page that fills the primary and secondary category lists for one parent type and enables the add
''' button only for administrators.
''' </summary>
Public Class keysets_main
    Inherits System.Web.UI.Page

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

    Private oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Private strSQL As String
    ''' <summary>
    ''' Field initializers run in declaration order, so oVelveRexGlobalSettings must stay declared
    ''' above this line or the connection string read fails.
    ''' </summary>
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private oSecurityCheck As New SecurityCheck
    Private objUserDetails As Object
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Check if current user is an administrator.
        btnAdd.Disabled = True
        ' The add button stays disabled unless RunCheck succeeds and the user is an administrator;
        ' this check runs on every request, postbacks included.
        If oSecurityCheck.RunCheck(objUserDetails) Then
            If oSecurityCheck.IsAdministrator Then
                btnAdd.Disabled = False
            End If
        End If

        Dim intPrimaryCategoryID, intSecondaryCategoryID As Integer
        Dim intParentTypeID As Integer

        'Populate primary and secondary category lists
        If Not Page.IsPostBack Then
            ' A missing or non-numeric ParentTypeID leaves 0, so the heading is not changed and
            ' both lists load from the contact tables.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                intParentTypeID = CInt(Request.QueryString("ParentTypeID"))
                ParentTypeID = intParentTypeID
            End If
            If intParentTypeID = 1 Then
                lblCategorySet.Text = "Organization Category Sets"
            ElseIf intParentTypeID = 2 Then
                lblCategorySet.Text = "Contacts Category Sets"
            End If
            ' Category1 and Category2 choose the preselected list entries; 0 means no
            ' preselection.
            If IsNumeric(Request.QueryString("Category1")) Then
                intPrimaryCategoryID = CInt(Request.QueryString("Category1"))
            Else
                intPrimaryCategoryID = 0
            End If
            If IsNumeric(Request.QueryString("Category2")) Then
                intSecondaryCategoryID = CInt(Request.QueryString("Category2"))
            Else
                intSecondaryCategoryID = 0
            End If
            ' Binding the page before the lists are filled keeps a later page-wide bind from
            ' rebuilding the lists from their data sources and dropping the inserted placeholder
            ' item.
            Page.DataBind()

            Set_PrimaryCategories(intPrimaryCategoryID, intParentTypeID)
            Set_SecondaryCategories(intSecondaryCategoryID, intParentTypeID)
        End If

    End Sub

    ''' <summary>
    ''' Loads the primary categories for the parent type, sorted by name, adds a placeholder at the
    ''' top, and selects intListVal if it is present.
    ''' </summary>
    Public Sub Set_PrimaryCategories(ByVal intListVal As Integer, ByVal intParentTypeID As Integer)
        Dim MyIndex As Integer

        'Build Datasource
        If intParentTypeID = 1 Then
            strSQL = "Select tbl_VCRMOrganizationPrimaryCategory.PrimaryCategoryID, tbl_VCRMOrganizationPrimaryCategory.PrimaryCategory " & _
                      "FROM tbl_VCRMOrganizationPrimaryCategory " & _
                      "ORDER BY PrimaryCategory"
        Else
            strSQL = "Select tbl_VCRMContactPrimaryCategory.PrimaryCategoryID, tbl_VCRMContactPrimaryCategory.PrimaryCategory " & _
                      "FROM tbl_VCRMContactPrimaryCategory " & _
                      "ORDER BY PrimaryCategory"
        End If
        Dim oVelveRexDatabase As New SqlDatabase(strConnect)
        Dim objDS As DataSet = oVelveRexDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        'Bind To list
        lstPrimaryKeys.DataSource = objDS.Tables(0).DefaultView
        lstPrimaryKeys.DataValueField = "PrimaryCategoryID"
        lstPrimaryKeys.DataTextField = "PrimaryCategory"
        lstPrimaryKeys.DataBind()
        ' The placeholder has value "0", matching the default ID used when no category was given.
        lstPrimaryKeys.Items.Insert(0, new ListItem("{ Select Below }", "0"))

        ' For an Integer, <> Nothing means <> 0, so 0 leaves the placeholder selected.
        If intListVal <> Nothing Then
            ' FindByValue returns Nothing when no item has that value, and IndexOf then gives -1;
            ' for example, Category1=12 with no item 12 leaves the selection unchanged.
            MyIndex = lstPrimaryKeys.Items.IndexOf(lstPrimaryKeys.Items.FindByValue(CStr(intListVal)))
            If MyIndex <> -1 Then lstPrimaryKeys.SelectedIndex = MyIndex
        End If

    End Sub

    ''' <summary>
    ''' Same as Set_PrimaryCategories, but for the secondary category tables and lstSecondaryKeys.
    ''' </summary>
    Public Sub Set_SecondaryCategories(ByVal intListVal As Integer, ByVal intParentTypeID As Integer)
        Dim MyIndex As Integer

        'Build Datasource
        If intParentTypeID = 1 Then
            strSQL = "Select tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID, tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory " & _
                     "FROM tbl_VCRMOrganizationSecondaryCategory " & _
                     "ORDER BY SecondaryCategory"
        Else
            strSQL = "Select tbl_VCRMContactSecondaryCategory.SecondaryCategoryID, tbl_VCRMContactSecondaryCategory.SecondaryCategory " & _
                     "FROM tbl_VCRMContactSecondaryCategory " & _
                     "ORDER BY SecondaryCategory"
        End If
        Dim oVelveRexDatabase As New SqlDatabase(strConnect)
        Dim objDS As DataSet = oVelveRexDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        'Bind To list
        lstSecondaryKeys.DataSource = objDS.Tables(0).DefaultView
        lstSecondaryKeys.DataValueField = "SecondaryCategoryID"
        lstSecondaryKeys.DataTextField = "SecondaryCategory"
        lstSecondaryKeys.DataBind()
        lstSecondaryKeys.Items.Insert(0, new ListItem("{ Select Below }", "0"))

        If intListVal <> Nothing Then
            MyIndex = lstSecondaryKeys.Items.IndexOf(lstSecondaryKeys.Items.FindByValue(CStr(intListVal)))
            If MyIndex <> -1 Then lstSecondaryKeys.SelectedIndex = MyIndex
        End If

    End Sub

    ''' <summary>
    ''' A plain page field, so its value lasts only for the current request and is 0 on a postback.
    ''' </summary>
    Private _intParentTypeID As Integer

    Public Property ParentTypeID() As Integer
        Get
            Return _intParentTypeID
        End Get
        Set(ByVal Value As Integer)
            _intParentTypeID = Value
        End Set
    End Property

End Class
