' Builds a search form for one of three record kinds picked by the ParentTypeID query value:
' organizations, contacts, or functions for any other number. A missing or non-numeric value means
' organizations. On the first request it fills the search-within, date-field and category lists
' from the database and sets strActionForm to the list page matching the kind. intParentTypeID
' must be set before Setup_DateFields and Setup_PrimaryCategories run, because both branch on it.
' Page.DataBind at the end evaluates the markup bindings that read these public fields.
Option Compare Text

Imports AlreRen.velveRex.Library
Imports AlreRen.velveRex.OrganizationManagement
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class Search
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtKeywords As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selSearchWithin As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents selCategory1 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents selCategory2 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents selDateField As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtSDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtEDate As System.Web.UI.HtmlControls.HtmlInputText

    ''' <summary>
    ''' Public so page markup can bind to it; it is set only on the first request.
    ''' </summary>
    Public strActionForm As String
    Public intParentTypeID As Integer = 0

    Private oVelveRexGlobalSettings As New GlobalSettings()
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private strSQL As String
    Private objUserDetails As Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oSecurityCheck As New SecurityCheck()

        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                intParentTypeID = Request.QueryString("ParentTypeID")

                If intParentTypeID = ParentType.Organization Then
                    SetupSearchForOrganizations()
                    strActionForm = "OrganizationList.aspx"
                ElseIf intParentTypeID = ParentType.Contact Then
                    SetupSearchForContacts()
                    strActionForm = "ContactList.aspx"
                Else
                    ' Any numeric value other than organization or contact, including an unknown
                    ' one, falls through to functions.
                    SetupSearchForFunctions()
                    strActionForm = "MainFunction.aspx"
                End If
            Else
                intParentTypeID = ParentType.Organization
                SetupSearchForOrganizations()
                strActionForm = "OrganizationList.aspx"
            End If

            Setup_DateFields()
            Setup_PrimaryCategories()
            Setup_SecondaryCategories()

        End If

        Page.DataBind()
    End Sub

    Public Sub SetupSearchForContacts()
        Dim intCounter As Integer
        Dim drSearchOn As DataSet

        ' FieldTypeID <> 2 leaves out the rows Setup_DateFields lists (FieldTypeID = 2), so date
        ' fields appear only in the date list. DISTINCT removes repeated field rows.
        strSQL = "Select DISTINCT SearchWithinID, DisplayName From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID <> 2 " & _
                 " ORDER BY SearchWithinID"

        Dim objSearchWithin As New SqlDatabase(strConnect)

        drSearchOn = objSearchWithin.ExecuteDataSet(CommandType.Text, strSQL)

        For intCounter = 0 To drSearchOn.Tables(0).Rows.Count - 1
            selSearchWithin.Items.Add(New ListItem(drSearchOn.Tables(0).Rows(intCounter)("DisplayName"), drSearchOn.Tables(0).Rows(intCounter)("SearchWithinID")))
        Next

        ' Inserted after the loop so "{All Fields}" with value 0 is always the first option.
        selSearchWithin.Items.Insert(0, New ListItem("{All Fields}", "0"))

    End Sub

    Public Sub SetupSearchForOrganizations()
        Dim intCounter As Integer
        Dim drSearchOn As DataSet

        ' Same as SetupSearchForContacts, but for ParentTypeID = 1.
        strSQL = "Select DISTINCT SearchWithinID, DisplayName From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND FieldTypeID <> 2 " & _
                 " ORDER BY SearchWithinID"

        Dim objSearchWithin As New SqlDatabase(strConnect)

        drSearchOn = objSearchWithin.ExecuteDataSet(CommandType.Text, strSQL)

        For intCounter = 0 To drSearchOn.Tables(0).Rows.Count - 1
            selSearchWithin.Items.Add(New ListItem(drSearchOn.Tables(0).Rows(intCounter)("DisplayName"), drSearchOn.Tables(0).Rows(intCounter)("SearchWithinID")))
        Next

        selSearchWithin.Items.Insert(0, New ListItem("{All Fields}", "0"))

    End Sub

    Public Sub SetupSearchForFunctions()
        Dim intCounter As Integer
        Dim drSearchOn As DataSet

        ' Same as SetupSearchForContacts, but for ParentTypeID = 3.
        strSQL = "Select DISTINCT SearchWithinID, DisplayName From tbl_VCRMSearchableFields WHERE ParentTypeID = 3 AND FieldTypeID <> 2 " & _
                " ORDER BY SearchWithinID"

        Dim objSearchWithin As New SqlDatabase(strConnect)

        drSearchOn = objSearchWithin.ExecuteDataSet(CommandType.Text, strSQL)

        For intCounter = 0 To drSearchOn.Tables(0).Rows.Count - 1
            selSearchWithin.Items.Add(New ListItem(drSearchOn.Tables(0).Rows(intCounter)("DisplayName"), drSearchOn.Tables(0).Rows(intCounter)("SearchWithinID")))
        Next

        selSearchWithin.Items.Insert(0, New ListItem("{All Fields}", "0"))

    End Sub

    Public Sub Setup_DateFields()
        Dim intCounter As Integer
        Dim drSearchOn As DataSet

        ' Uses the same three-way split as Page_Load, so non-organization, non-contact kinds read
        ' ParentTypeID = 3 rows.
        If intParentTypeID = ParentType.Organization Then
            strSQL = "Select DISTINCT SearchWithinID, DisplayName From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND FieldTypeID = 2 " & _
                     " ORDER BY SearchWithinID"
        ElseIf intParentTypeID = ParentType.Contact Then
            strSQL = "Select DISTINCT SearchWithinID, DisplayName From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID = 2 " & _
                     " ORDER BY SearchWithinID"
        Else
            strSQL = "Select DISTINCT SearchWithinID, DisplayName From tbl_VCRMSearchableFields WHERE ParentTypeID = 3 AND FieldTypeID = 2 " & _
                     " ORDER BY SearchWithinID"
        End If

        Dim objSearchWithin As New SqlDatabase(strConnect)

        drSearchOn = objSearchWithin.ExecuteDataSet(CommandType.Text, strSQL)

        For intCounter = 0 To drSearchOn.Tables(0).Rows.Count - 1
            selDateField.Items.Add(New ListItem(drSearchOn.Tables(0).Rows(intCounter)("DisplayName"), drSearchOn.Tables(0).Rows(intCounter)("SearchWithinID")))
        Next

        ' "{Select Below}" with value 0 goes at the top, after the loaded date fields.
        selDateField.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Each kind reads its own category table. Functions have only one category level, so the
    ''' second list is disabled for them.
    ''' </summary>
    Public Sub Setup_PrimaryCategories()
        Dim drCategory1 As SqlClient.SqlDataReader

        strSQL = ""

        If intParentTypeID = ParentType.Organization Then
            strSQL = "Select * From tbl_VCRMOrganizationPrimaryCategory " & _
                     " Order By PrimaryCategory"

        ElseIf intParentTypeID = ParentType.Contact Then
            strSQL = "Select * From tbl_VCRMContactPrimaryCategory" & _
                     " Order By PrimaryCategory"
        Else
            strSQL = "Select * From tbl_VCRMFunctionCategory " & _
                     " Order By FunctionCategory"

            selCategory2.Disabled = True
        End If

        If strSQL <> "" Then
            Dim objCategory1 As New SqlDatabase(strConnect)
            drCategory1 = objCategory1.ExecuteReader(CommandType.Text, strSQL)

            While drCategory1.Read
                ' Organization and contact tables share the PrimaryCategory columns, while the
                ' function table uses FunctionCategory columns.
                If intParentTypeID = ParentType.Organization Or intParentTypeID = ParentType.Contact Then
                    selCategory1.Items.Add(New ListItem(drCategory1("PrimaryCategory"), drCategory1("PrimaryCategoryID")))
                Else
                    selCategory1.Items.Add(New ListItem(drCategory1("FunctionCategory"), drCategory1("FunctionCategoryID")))
                End If

            End While

            ' The reader is closed once all rows are read, which frees its connection.
            drCategory1.Close()
            drCategory1 = Nothing

            ' Unlike the other lists, the "all" option here has an empty value rather than "0".
            selCategory1.Items.Insert(0, New ListItem("{All Categories}", ""))
        Else
            selCategory1.Disabled = True
            selCategory2.Disabled = True
        End If

    End Sub


    Public Sub Setup_SecondaryCategories()
        ' Only adds the "all" option; no secondary categories are loaded at this point.
        selCategory2.Items.Insert(0, New ListItem("{All Categories}", ""))
    End Sub

End Class
