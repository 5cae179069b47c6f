Option Compare Text

Imports Microsoft.VisualBasic
Imports AlreRen.velveRex.Library

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class VenueList
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtPageNum As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents dgVenues As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSysMsg As System.Web.UI.WebControls.Label

    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Table1 As System.Web.UI.HtmlControls.HtmlTable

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
    ''' These fields are created per request, so settings are read fresh each time, and paging state
    ''' comes back only through the hidden inputs and txtPageNum.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Dim intMaxPages As Integer = 0
    ''' <summary>
    ''' Rows per page, taken from settings. Page_Load clamps it to 1..200 before any query runs.
    ''' </summary>
    Dim intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer
    Protected WithEvents chkShowArchive As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents lblShowArchive As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Untyped, so members such as ManageFunctions are resolved at run time. RunCheck receives it
    ''' before ManageFunctions is read.
    ''' </summary>
    Dim objUserDetails

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here


        If intCRMPageSize < 1 Then
            ' Out-of-range sizes are forced into range: 0 or a negative value becomes 10, and
            ' anything above 200 becomes 200.
            intCRMPageSize = 10
        End If

        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        'security Check
        Dim oSecurityCheck As New SecurityCheck
        ' A failed check, or a user without ManageFunctions, is redirected. Response.Redirect ends
        ' the request, so nothing below runs for them.
        If oSecurityCheck.RunCheck(objUserDetails) = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        Else
            If Not objUserDetails.ManageFunctions Then
                Response.Redirect("denied.aspx")
            End If
        End If

        Dim intSortBy As Integer            'Holds the user selected sort
        ' A first load takes the sort from the query string only when it is numeric, defaulting to
        ' 1. Postbacks restore the sort from hdnSortBy.
        If Not Me.Page.IsPostBack Then              'First Time Page Load

            'Read the current request
            If IsNumeric(Request.QueryString("SortBy")) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If

            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

            Show_Venues_ByPage(intSortBy)
        Else
            intSortBy = CInt(hdnSortBy.Value)
            ' Postbacks rely on hdnMaxPages holding a number, which every request guarantees by
            ' writing at least 1 at its end.
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(txtPageNum.Value) Then intPageNum = CInt(txtPageNum.Value)

            If IsNumeric(hdnDir.Value) Then intDirection = CInt(hdnDir.Value)
            ' The direction from hdnDir is added to the typed page number and the result is
            ' clamped. E.g. page 3 with direction 1 and 3 pages gives 4, clamped back to 3.
            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            Show_Venues_ByPage(intSortBy)
        End If

        ' Set after Show_Venues_ByPage, which resets the page to 1 when there are no rows.
        lblPageNum.Text = intPageNum.ToString

        ' The page count is the ceiling of records over page size, e.g. 25 records at 10 per page
        ' gives 3. Zero records gives 0, hence the override to 1.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)

        'Fix for silly calculation by ceiling when no records found
        If intTotalRecords = 0 Then
            intMaxPages = 1
        End If

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' The direction is cleared so that a postback not made through the pager does not move the
        ' page again.
        hdnDir.Value = "0"

        Me.Page.DataBind()
    End Sub

    ''' <summary>
    ''' Runs the paging stored procedure for intPageNum, binds the grid and rebuilds the two header
    ''' links. SortBy's absolute value picks the column and its sign picks the order; values below
    ''' 1, including 0, mean descending.
    ''' </summary>
    Sub Show_Venues_ByPage(ByVal SortBy As Integer)

        Dim sSQL As String = ""
        Dim oVenueList As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As Common.DbCommand
        Dim dsData As DataSet

        dbCommand = oVenueList.GetStoredProcCommand("sp_Get_Venues_By_Page")

        ' No extra criteria are sent: ReqCriteria is always the empty string.
        oVenueList.AddInParameter(dbCommand, "ReqCriteria", SqlDbType.NVarChar, sSQL)
        oVenueList.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, System.Math.Abs(SortBy))    ' Send positive number

        hdnSortBy.Value = SortBy

        'SortOrder = -1 for DESC OR SortOrder = 1 for ASC
        If SortBy < 1 Then
            oVenueList.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, -1)    ' Set for Descending Order
        Else
            oVenueList.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)    ' Set for ascending Order
        End If

        oVenueList.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oVenueList.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intCRMPageSize)

        ' TotalRecords comes back as an output parameter and is read only after the command has
        ' executed.
        oVenueList.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)

        ' Use Command object to get a dataset
        dsData = oVenueList.ExecuteDataSet(dbCommand)

        'Assign output of output parameters from sproc to local variable
        intTotalRecords = oVenueList.GetParameterValue(dbCommand, "TotalRecords")

        dgVenues.DataSource = dsData.Tables(0).DefaultView
        dgVenues.DataBind()

        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        ' Create sorted column links
        Dim strSortBy(2) As String
        Dim intLinkBy As Integer
        Dim strLink As String
        Dim strLinkEnd(2) As String

        For intLink As Integer = 1 To 2
            ' The current sort column links to the negated value, so a click reverses the order,
            ' and it shows an arrow for the current direction; the other column links to its
            ' positive index. E.g. SortBy 2 gives CmdSort(1) on Venue and CmdSort(-2) plus the
            ' ascending arrow on Last Updated.
            If intLink = System.Math.Abs(SortBy) Then
                intLinkBy = SortBy * -1
                If SortBy < 1 Then
                    strLink = "<img src=""images/descending.gif"">"
                Else
                    strLink = "<img src=""images/ascending.gif"">"
                End If
            Else
                intLinkBy = intLink
                strLink = ""
            End If

            strSortBy(intLink) = intLinkBy
            strLinkEnd(intLink) = strLink
        Next

        ' Entries 1 and 2 of these arrays map to grid columns 0 and 1, so the grid's first two
        ' columns must stay Venue and Last Updated.
        Dim strColName(2) As String

        strColName(1) = "Venue"
        strColName(2) = "Last Updated"

        For intCol As Integer = 1 To 2
            dgVenues.Columns(intCol - 1).HeaderText = "<a  href=""javascript:CmdSort(" & strSortBy(intCol) & ");"" style=""text-decoration:none""" & "title=""Click to sort""" & ">" & strColName(intCol) & "</a>" & "&nbsp;" & strLinkEnd(intCol)
        Next

    End Sub

    ''' <summary>
    ''' Returns True only when a row with this VenueID has ToBeDeleted = 1. The VenueID is passed as
    ''' a parameter, and the query text goes through the shared strSQL field.
    ''' </summary>
    Function VenueMarkedToDelete(ByVal VenueID As String) As Boolean
        Dim bToDelete As Boolean = False

        strSQL = "Select ToBeDeleted From tbl_VCRMVenue Where VenueID = @VenueID AND ToBeDeleted = 1"

        Dim oVenue As SqlDatabase = New SqlDatabase(strConnect)
        Dim rdrVenue As SqlDataReader
        Dim dbCommand As Common.DbCommand = oVenue.GetSqlStringCommand(strSQL)

        oVenue.AddInParameter(dbCommand, "VenueID", SqlDbType.NVarChar, VenueID)

        rdrVenue = oVenue.ExecuteReader(dbCommand)

        If rdrVenue.Read() Then
            bToDelete = True
        End If

        rdrVenue.Close()

        Return bToDelete

    End Function

    ''' <summary>
    ''' Per-row grid handler that handles only Item and AlternatingItem rows, so header and footer
    ''' are skipped. Each data row costs one VenueMarkedToDelete query.
    ''' </summary>
    Sub Bound_Venues(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        'carries out your formatting and checking & DataBinding/DataBound
        If (objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim drvVenues As DataRowView = CType(objArgs.Item.DataItem(), DataRowView)
            Dim boolToDelete As Boolean = VenueMarkedToDelete(drvVenues("VenueID").ToString())

            ' Add mouse over and click event to each row
            objArgs.Item.Attributes("style") = "cursor:default"
            ' The flag is emitted as a JavaScript literal: LCase turns True into "true" and False
            ' into "false".
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this, '" & drvVenues("VenueID").ToString & "', " & LCase(boolToDelete) & ");"
            objArgs.Item.Attributes("ondblclick") = "CmdDoubleClick();"

            If boolToDelete = True Then
                ' Marked rows get a replacement style, which drops the cursor:default set above.
                objArgs.Item.Attributes("style") = "color: #FFFFFF; background-color: #A9054A"
            End If

        End If
    End Sub

End Class
