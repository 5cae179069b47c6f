' Shows scheduled maintenance records as a paged, sortable grid. Page_Load runs a security check
' and keeps the page size in range. On a postback it reads the page number, paging direction and
' sort value back from form fields. It then calls Show_ScheduledMaintenance_ByPage, which fetches
' one page through a stored procedure, binds the grid and rebuilds the sort links in the column
' headers. Page_Load writes the new page, page count and record total back into those fields for
' the next postback. Bound_Maintenance has the shape of a DataGrid item-bound handler and sets
' each row's click scripts and status image.
Option Compare Text

Imports AlreRen.velveRex.Library
Imports AlreRen.velveRex.OrganizationManagement
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data

Public Class ScheduledMaintenance
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtPageNum As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents dgMaintenance As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSysMsg As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Settings are read once per page instance, so every field below that uses them gets its value
    ''' before Page_Load runs.
    ''' </summary>
    Private oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings()
    Private intRegion As Integer = oVelveRexGlobalSettings.Region
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private strSQL As String
    Private intMaxPages As Integer = 0
    Private intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Stays 0 unless hdnDir holds a number. It is added to the page number, and hdnDir is reset to
    ''' "0" on every render, so a postback without a set direction stays on the same page.
    ''' </summary>
    Private intDirection As Integer
    Private objUserDetails As Object

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intDefaultSortBy As Integer = 0
        Dim objChk As New SecurityCheck()
        If Not objChk.RunCheck(objUserDetails) Then
            ' Response.Redirect with only a URL ends the response, so nothing below runs for a
            ' user who fails the check.
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If

        ' Keeps the divisor used for the page count at 1 or more: a size below 1 becomes 10 and
        ' one above 200 becomes 200.
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If

        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        If Not Page.IsPostBack Then
            ' On the first request an empty sort field means column 1, ascending.
            If hdnSortBy.Value = "" Then
                intDefaultSortBy = 1
            Else
                intDefaultSortBy = CInt(hdnSortBy.Value)
            End If
        Else
            ' Postbacks assume the hidden field holds an integer; CInt throws on anything else. A
            ' page number box that does not hold a number leaves the page at 1.
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(txtPageNum.Value) Then intPageNum = CInt(txtPageNum.Value)

            If IsNumeric(hdnDir.Value) Then intDirection = CInt(hdnDir.Value)

            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            If IsNumeric(hdnSortBy.Value) Then intDefaultSortBy = CInt(hdnSortBy.Value)
        End If

        ' Runs before the labels are set because it fills intTotalRecords and may reset intPageNum
        ' to 0.
        Show_ScheduledMaintenance_ByPage(intDefaultSortBy)

        lblPageNum.Text = intPageNum.ToString

        ' Example: 45 records at 10 per page gives 4.5, which rounds up to 5 pages. The Double
        ' result is converted implicitly to Integer.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)
        lblNumPages.Text = intMaxPages.ToString

        lblNumRecords.Text = intTotalRecords.ToString

        txtPageNum.Value = intPageNum.ToString

        hdnMaxPages.Value = intMaxPages.ToString

        hdnDir.Value = "0"

        Page.DataBind()

    End Sub
    ''' <summary>
    ''' The sign of SortBy carries the direction (negative means descending) and its magnitude is
    ''' the column, 1 or 2. It is stored back in hdnSortBy so the next postback keeps the sort.
    ''' </summary>
    Public Sub Show_ScheduledMaintenance_ByPage(ByVal SortBy As Integer)
        Dim intCounter As Integer
        Dim intSort As Integer
        Dim saSortBy(2) As String
        Dim daArrows(2) As String
        Dim saColHead(2) As String

        Dim objMaintenance As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        Dim objCmd As System.Data.Common.DbCommand
        objCmd = objMaintenance.GetStoredProcCommand("sp_Get_ScheduledMaintenance_By_Page")
        objMaintenance.AddInParameter(objCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        objMaintenance.AddInParameter(objCmd, "PageSize", SqlDbType.Int, intCRMPageSize)
        ' A SortBy of 0 sends column 0 with SortOrder -1.
        objMaintenance.AddInParameter(objCmd, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        hdnSortBy.Value = SortBy

        If SortBy < 1 Then
            objMaintenance.AddInParameter(objCmd, "SortOrder", SqlDbType.Int, -1)
        Else
            objMaintenance.AddInParameter(objCmd, "SortOrder", SqlDbType.Int, 1)
        End If

        objMaintenance.AddOutParameter(objCmd, "TotalRecords", SqlDbType.Int, 4)

        Dim objMaintenanceDS As DataSet = objMaintenance.ExecuteDataSet(objCmd)

        ' Output parameters are only filled once the command has run, so this read must follow
        ' ExecuteDataSet.
        intTotalRecords = objMaintenance.GetParameterValue(objCmd, "TotalRecords")

        dgMaintenance.DataSource = objMaintenanceDS.Tables(0).DefaultView

        dgMaintenance.DataBind()

        If intTotalRecords = 0 Then
            ' An empty result shows page 0 and reveals the system message.
            intPageNum = 0
            lblSysMsg.Visible = True
        End If

        ' The arrays are dimensioned (2), giving indices 0..2, and only 1..2 are used. The active
        ' column's link gets the negated SortBy so clicking it flips the direction. Example:
        ' SortBy = 2 gives column 2 the link -2 with an ascending arrow, and column 1 gets 1.
        For intCounter = 1 To 2
            If intCounter = Math.Abs(SortBy) Then
                intSort = SortBy * -1

                If SortBy < 1 Then
                    daArrows(intCounter) = "<img src=""images/descending.gif"">"
                Else
                    daArrows(intCounter) = "<img src=""images/ascending.gif"">"
                End If
            Else
                intSort = intCounter
                daArrows(intCounter) = ""
            End If

            saSortBy(intCounter) = intSort
        Next

        saColHead(1) = "Title"
        saColHead(2) = "Scheduled Maintenance"

        For intCounter = 1 To 2
            ' Grid columns are zero-based, so header n goes to Columns(n-1); the grid needs at
            ' least two columns.
            dgMaintenance.Columns(intCounter - 1).HeaderText = "<a  href=""javascript:CmdSort(" & saSortBy(intCounter) & ");"" style=""text-decoration:none""" & "title=""Click to sort"">" & _
                saColHead(intCounter) & "</a>&nbsp;" & daArrows(intCounter)
        Next
    End Sub

    ''' <summary>
    ''' Header, footer and other item types are skipped. Data rows get a single-click script, and a
    ''' double-click script that passes ParentTypeID as a number and ParentID as a quoted string.
    ''' </summary>
    Public Sub Bound_Maintenance(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)


        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvMaintenance As DataRowView = objArgs.Item.DataItem
            ' FindControl returns Nothing when the item template has no imgStatus, so the control
            ' must exist in the template.
            Dim imgStatus As System.Web.UI.WebControls.Image = objArgs.Item.FindControl("imgStatus")

            objArgs.Item.Attributes.Item("style") = "cursor:default;"
            objArgs.Item.Attributes.Item("onclick") = "CmdRecordClick(this);"
            objArgs.Item.Attributes.Item("title") = "Double Click To View Details"
            objArgs.Item.Attributes.Item("ondblclick") = "CmdViewDetails(" & CInt(drvMaintenance.Item("ParentTypeID")) & ", '" & drvMaintenance.Item("ParentID").ToString & "');"

            If Not IsDBNull(drvMaintenance("ScheduledMaintenance")) Then


                Dim dtMaintenance As DateTime = drvMaintenance("ScheduledMaintenance")

                ' The result is negative only when the maintenance date falls on a later calendar
                ' day than today. Example: tomorrow gives -1 and true1.gif, while today, a past
                ' date or a null date gives false1.gif.
                If DateDiff(DateInterval.Day, dtMaintenance, Now) < 0 Then
                    imgStatus.ImageUrl = "images/true1.gif"
                Else
                    imgStatus.ImageUrl = "images/false1.gif"
                End If
            Else
                imgStatus.ImageUrl = "images/false1.gif"
            End If
        End If
    End Sub
End Class
