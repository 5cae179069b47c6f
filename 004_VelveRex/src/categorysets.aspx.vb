Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Page that lists, adds, updates and deletes the category sets for one parent type, working as a
''' self-posting form that redirects back to itself after each change.
''' </summary>
Public Class categorysets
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

    ''' <summary>
    ''' strSQL is shared by Show_CategorySets and Add_CategorySet; strConnect stays empty until
    ''' Page_Load assigns it, so the data methods only work when called after that point in the
    ''' request.
    ''' </summary>
    Private strSQL, strConnect As String
    Private oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim blnDelete As Boolean = False
        Dim intParentTypeID, intCategorySetID As Integer
        Dim strErrorText As String

        'Setup Connection
        strConnect = oVelveRexGlobalSettings.ConnectionString
        ' TotalBytes is an Integer, so comparing it with Nothing means comparing it with 0: a
        ' request with a body is handled as a change, and an empty one as a display.
        If Request.TotalBytes <> Nothing Then
            ' A missing form field gives Nothing, which CInt turns into 0, but a non-numeric value
            ' throws here; the category IDs are read the same way.
            intParentTypeID = CInt(Request.Form("ParentTypeID"))
            Dim intPrimaryCategoryID As Integer = CInt(Request.Form("Category1"))
            Dim intSecondaryCategoryID As Integer = CInt(Request.Form("Category2"))
            ' Only delmode equal to 1 selects delete; a missing, non-numeric or other value falls
            ' through to add or update.
            If IsNumeric(Request.Form("delmode")) Then
                If CInt(Request.Form("delmode")) = 1 Then blnDelete = True
            End If
            ' intCategorySetID stays 0 when the field is absent or non-numeric, so a delete then
            ' targets CategorySetID 0.
            If IsNumeric(Request.Form("categorysetid")) Then
                intCategorySetID = CInt(Request.Form("categorysetid"))
            End If
            If Not blnDelete Then
                Add_CategorySet(intParentTypeID, intPrimaryCategoryID, intSecondaryCategoryID)
            Else
                Delete_CategorySet(intCategorySetID)
            End If
            ' Redirecting after the change turns the next request into a plain GET, which takes
            ' the display branch and lists the sets for the same parent type.
            Response.Redirect("categorysets.aspx?ParentTypeID=" & intParentTypeID)
        Else
            ' A missing ParentTypeID becomes 0, and Show_CategorySets treats every value other
            ' than 1 as the contact type.
            intParentTypeID = CInt(Request.QueryString("ParentTypeID"))
            strErrorText = Trim(Request.QueryString("categoryerror"))
            Show_CategorySets(intParentTypeID)
            Page.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Removes one set by its ID alone, whatever its parent type.
    ''' </summary>
    Public Sub Delete_CategorySet(ByVal intCategorySetID As Integer)
        Dim intReturnVal As Integer = 0

        'Build SQL String
        Dim strSQL As String = "DELETE FROM tbl_VCRMCategorySets WHERE CategorySetID = " & intCategorySetID.ToString
        Dim oVelveRexDatabase As New SqlDatabase(strConnect)
        intReturnVal = oVelveRexDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

    End Sub

    ''' <summary>
    ''' Parent type 1 joins the organization category tables and filters ParentTypeID = 1; any other
    ''' value, such as 0 or 5, joins the contact tables and filters ParentTypeID = 2.
    ''' </summary>
    Public Sub Show_CategorySets(ByVal intParentTypeID As Integer)

        Dim objDS As DataSet

        If intParentTypeID = 1 Then
            ' The LEFT OUTER JOINs keep a set whose category ID has no matching category row,
            ' showing a null name for it.
            strSQL = "SELECT tbl_VCRMCategorySets.ParentTypeID, tbl_VCRMCategorySets.CategorySetID, tbl_VCRMCategorySets.PrimaryCategoryID, tbl_VCRMCategorySets.SecondaryCategoryID, " & _
                                            "tbl_VCRMOrganizationPrimaryCategory.PrimaryCategory, tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory " & _
                                            "FROM tbl_VCRMCategorySets LEFT OUTER JOIN " & _
                                            "tbl_VCRMOrganizationPrimaryCategory ON tbl_VCRMOrganizationPrimaryCategory.PrimaryCategoryID = tbl_VCRMCategorySets.PrimaryCategoryID LEFT OUTER JOIN " & _
                                            "tbl_VCRMOrganizationSecondaryCategory ON tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID = tbl_VCRMCategorySets.SecondaryCategoryID " & _
                                            "WHERE ParentTypeID = 1"
        Else
            strSQL = "SELECT tbl_VCRMCategorySets.ParentTypeID, tbl_VCRMCategorySets.CategorySetID, tbl_VCRMCategorySets.PrimaryCategoryID, tbl_VCRMCategorySets.SecondaryCategoryID, " & _
                                            "tbl_VCRMContactPrimaryCategory.PrimaryCategory, tbl_VCRMContactSecondaryCategory.SecondaryCategory " & _
                                            "FROM tbl_VCRMCategorySets LEFT OUTER JOIN " & _
                                            "tbl_VCRMContactPrimaryCategory ON tbl_VCRMContactPrimaryCategory.PrimaryCategoryID = tbl_VCRMCategorySets.PrimaryCategoryID LEFT OUTER JOIN " & _
                                            "tbl_VCRMContactSecondaryCategory ON tbl_VCRMContactSecondaryCategory.SecondaryCategoryID = tbl_VCRMCategorySets.SecondaryCategoryID " & _
                                            "WHERE ParentTypeID = 2"
        End If

        'Build Datasource
        Dim oVelveRexDatabase As New SqlDatabase(strConnect)
        objDS = oVelveRexDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        'Bind To Grid
        dgCategorySets.DataSource = objDS.Tables(0).DefaultView
        dgCategorySets.DataBind()

    End Sub

    ''' <summary>
    ''' Writes a set as an insert or an update and returns True when a row with the same three IDs
    ''' already existed.
    ''' </summary>
    Public Function Add_CategorySet(ByVal intParentTypeID As Integer, ByVal intPrimaryCategoryID As Integer, ByVal intSecondaryCategoryID As Integer) As Boolean
        Dim blnRecExists As Boolean = False

        Dim intCatID As Integer
        Dim dtrIndustry As SqlDataReader = Nothing
        ' Me. reaches the page field because a local strSQL is declared further down in this
        ' method.
        Me.strSQL = "SELECT CategorySetID FROM tbl_VCRMCategorySets WHERE (ParentTypeID = " & intParentTypeID.ToString & " AND PrimaryCategoryID = " & intPrimaryCategoryID.ToString & " AND SecondaryCategoryID = " & intSecondaryCategoryID.ToString & ")"
        Dim oVelveRexDatabase As New SqlDatabase(strConnect)
        dtrIndustry = CType(oVelveRexDatabase.ExecuteReader(CommandType.Text, Me.strSQL), SqlDataReader)
        ' Only the first matching row is read, so its CategorySetID is the one the update targets.
        If dtrIndustry.Read Then
            blnRecExists = True
            intCatID = CInt(dtrIndustry("CategorySetID"))
        End If
        ' The reader is closed before the insert or update runs on the same database object.
        dtrIndustry.Close()

        Dim strColumns, strSQL, strValues As String
        If Not blnRecExists Then
            strColumns = "(ParentTypeID, PrimaryCategoryID, SecondaryCategoryID)"
            strValues = "(" & intParentTypeID.ToString & ", " & intPrimaryCategoryID.ToString & ", " & intSecondaryCategoryID.ToString & " )"
            strSQL = "INSERT INTO tbl_VCRMCategorySets " & strColumns & " VALUES " & strValues
        Else
            ' The update writes back the same primary and secondary IDs it matched on, so
            ' submitting an existing combination, for example 1/3/5 twice, leaves one row rather
            ' than two.
            strSQL = "UPDATE tbl_VCRMCategorySets Set PrimaryCategoryID = " & intPrimaryCategoryID.ToString & ", SecondaryCategoryID = " & intSecondaryCategoryID.ToString & " WHERE CategorySetID = " & intCatID.ToString
        End If
        Dim intReturnVal As Integer = 0
        intReturnVal = oVelveRexDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        Return blnRecExists

    End Function

    ''' <summary>
    ''' Per-row handler that gives each grid data row client-side click and double-click calls
    ''' carrying that row's IDs.
    ''' </summary>
    Public Sub CheckTemplate(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        ' Header, footer and other non-data rows have no DataRowView, so they are skipped.
        If (objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim drv As DataRowView
            Dim intCategorySetID, intParentTypeModule, intPrimaryCategoryID, intSecondaryCategoryID As Integer
            'Get the item data
            drv = CType(objArgs.Item.DataItem, DataRowView)
            ' Each ID defaults to 0, so a DBNull column is passed to the script as '0'.
            intCategorySetID = 0
            intParentTypeModule = 0
            intPrimaryCategoryID = 0
            intSecondaryCategoryID = 0
            If Not IsDBNull(drv.Item("CategorySetID")) Then
                intCategorySetID = CInt(drv.Item("CategorySetID"))
            End If
            If Not IsDBNull(drv.Item("ParentTypeID")) Then
                intParentTypeModule = CInt(drv.Item("ParentTypeID"))
            End If
            If Not IsDBNull(drv.Item("PrimaryCategoryID")) Then
                intPrimaryCategoryID = CInt(drv.Item("PrimaryCategoryID"))
            End If
            If Not IsDBNull(drv.Item("SecondaryCategoryID")) Then
                intSecondaryCategoryID = CInt(drv.Item("SecondaryCategoryID"))
            End If
            'Assign the javascript events
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intParentTypeModule.ToString & "', '" & intCategorySetID & "', '" & intPrimaryCategoryID.ToString & "', '" & intSecondaryCategoryID.ToString & "');"
            ' For a row with parent 1, set 7, primary 3 and secondary 5, the handlers become
            ' cmdRecordClick(this, '1', '7', '3', '5'); and the same arguments for
            ' cmdRecordDblClick.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intParentTypeModule.ToString & "', '" & intCategorySetID & "', '" & intPrimaryCategoryID.ToString & "', '" & intSecondaryCategoryID.ToString & "');"
        End If

    End Sub

End Class
