Option Compare Text

Imports AlreRen.velveRex
Imports AlreRen.velveRexObjects
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState


''' <summary>
''' Lists event functions in a paged, sortable DataGrid for users with the ManageFunctions right,
''' filtered by date, category, keywords and a leading-letter filter, and lets administrators flag
''' rows as to be deleted. Page_Load checks access and restores the page number, sort and page
''' direction from hidden inputs. It runs MarkAsDelete first when hdnDelete asks for it, then calls
''' Show_Functions_ByPage. Show_Functions_ByPage builds a WHERE clause through Get_SearchCriteria
''' and GetKeywords and runs a paging stored procedure whose TotalRecords output lands in
''' intTotalRecords, which Page_Load reads afterwards for the page count. Bound_Functions, with a
''' DataGridItem event signature, wires client scripts, highlights flagged rows and formats dates,
''' and state between postbacks lives in hidden inputs.
''' </summary>
Public Class MainFunction
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Runs InitializeComponent, which is empty here, so Init does no other setup.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Fields are rebuilt for every request; region, connection string and page size all come from
    ''' one GlobalSettings instance.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    ''' <summary>
    ''' Restored from hdnMaxPages on postback to clamp the requested page, then recomputed from
    ''' intTotalRecords after the query.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize
    ''' <summary>
    ''' Starts at 1 on first load; on postback it becomes txtPageNum plus intDirection.
    ''' </summary>
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Set from the stored procedure's TotalRecords output inside Show_Functions_ByPage.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Added to the page number on postback; stays 0 when hdnDir is not numeric.
    ''' </summary>
    Dim intDirection As Integer
    Dim objDateFormat As New AlreRen.velveRex.Library.DateFormatTools()

    ''' <summary>
    ''' Late-bound Object, so UserID, ManageFunctions, ConnectionString and GetUserDetails resolve
    ''' at run time; it is passed to RunCheck before any of them is read.
    ''' </summary>
    Dim objUserDetails As Object

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'declare inputs
        objDateFormat.Region = intRegion

        ' Keeps the page size in 1 to 200, e.g. a setting of 0 becomes 10 and 500 becomes 200;
        ' this also keeps the division that computes intMaxPages from dividing by zero.
        If intCRMPageSize < 1 Then intCRMPageSize = 10

        If intCRMPageSize > 200 Then intCRMPageSize = 200

        'declare variables

        Dim intSortBy As Integer

        Dim login As New SecurityCheck

        ' A failed check redirects with error 1001, and a user without ManageFunctions is
        ' redirected with no ID; Response.Redirect ends the response, so the rest of the method
        ' does not run.
        If Not login.RunCheck(objUserDetails) Then

            Response.Redirect("Denied.aspx?ErrorID=1001")

        Else
            If Not objUserDetails.ManageFunctions Then
                Response.Redirect("Denied.aspx")
            End If
        End If

        If Not Page.IsPostBack Then

            ' Only non-administrators need their details loaded from the database; a failed load
            ' also redirects.
            login.UserID = objUserDetails.UserID 'check if the login has admin authority
            If Not login.IsAdministrator() Then
                objUserDetails.ConnectionString = strConnect
                If Not objUserDetails.GetUserDetails Then
                    Response.Redirect("Denied.aspx")
                End If
            End If

            ' Query-string sort and letter filter are copied into hidden inputs so they survive
            ' later postbacks.
            If IsNumeric(Request.QueryString("SortBy")) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If

            If Request.QueryString("AFilter") <> "" Then
                hdnAFilter.Value = Request.QueryString("AFilter")
            End If

            ' Defaults to sort key 1, Function Name ascending; negative keys mean descending.
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

            Show_Functions_ByPage(intSortBy)

        Else

            ' Checkbox states are written to the database before the grid is queried again, so the
            ' new listing reflects them.
            If IsNumeric(hdnDelete.Value) AndAlso CInt(hdnDelete.Value) = 1 Then
                'it is the delete document function
                MarkAsDelete()
            End If

            ' hdnSortBy is always set by the previous Show_Functions_ByPage call, so it holds an
            ' integer here.
            intSortBy = CInt(hdnSortBy.Value)

            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(txtPageNum.Value) Then intPageNum = CInt(txtPageNum.Value)
            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If

            ' E.g. page 3 with direction -1 gives 2; the result is then clamped to 1 through
            ' intMaxPages, and hdnMaxPages always holds at least 1.
            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            Show_Functions_ByPage(intSortBy)

        End If

        ' Read after the query, because Show_Functions_ByPage resets intPageNum to 1 when nothing
        ' matches.
        lblPageNum.Text = intPageNum.ToString
        ' E.g. 45 records at 10 per page gives 4.5, rounded up to 5 pages; zero records gives 0,
        ' which the next line turns into 1.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)

        If intTotalRecords = 0 Then intMaxPages = 1


        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' Cleared so that a postback not caused by paging does not move the page.
        hdnDir.Value = "0"

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' For every grid row, sets ToBeDeleted to 1 if its checkbox is ticked and 0 if not, so
    ''' unticking a row restores it. Each row gets its own UPDATE with the FunctionID from the row's
    ''' hidden input, and intCount runs alongside the For Each to index the same row.
    ''' </summary>
    Sub MarkAsDelete()

        'set variables
        Dim objDataGridItem As DataGridItem
        Dim intCount As Integer = 0
        Dim chkDelete As CheckBox
        Dim hdnFunctionID As HtmlControls.HtmlInputHidden
        Dim intRecordsAffected As Integer

        Dim dbVelveRex As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbComm As Data.Common.DbCommand

        For Each objDataGridItem In dgFunctions.Items

            chkDelete = dgFunctions.Items(intCount).FindControl("chkDelete")
            hdnFunctionID = dgFunctions.Items(intCount).FindControl("hdnFunctionID")

            If chkDelete.Checked Then

                strSQL = "Update tbl_VCRMFunction " & _
                         "Set ToBeDeleted = 1 " & _
                         "Where FunctionID = @FunctionID"

            Else

                strSQL = "Update tbl_VCRMFunction " & _
                         "Set ToBeDeleted = 0 " & _
                         "Where FunctionID = @FunctionID"

            End If

            dbComm = dbVelveRex.GetSqlStringCommand(strSQL)
            dbVelveRex.AddInParameter(dbComm, "FunctionID", SqlDbType.NVarChar, hdnFunctionID.Value)
            intRecordsAffected = dbVelveRex.ExecuteNonQuery(dbComm)
            intCount = intCount + 1

        Next

        ' Cleared so the next postback does not repeat the updates.
        hdnDelete.Value = "0"

    End Sub

    ''' <summary>
    ''' Returns a clause starting with " Where ", or an empty string when no criteria apply; the
    ''' caller passes it to the stored procedure as ReqCriteria.
    ''' </summary>
    Function Get_SearchCriteria() As String

        'declare variables
        Dim dbVelveRex As SqlDatabase
        Dim drSearchFields As SqlDataReader
        Dim strCriteria As String = ""
        Dim strFilter As String = ""
        Dim dtSDate As Date
        Dim dtEDate As Date

        ' A nonzero byte count converts to True, so the search inputs are refreshed from the
        ' posted form only when a body was sent.
        If Request.TotalBytes Then
            hdnKeywords.Value = Request.Form("hdnKeywords")
            hdnUsing.Value = Request.Form("hdnUsing")
            hdnSearchWithin.Value = Request.Form("hdnSearchWithin")
            hdnDateField.Value = Request.Form("hdnDateField")
            hdnSDate.Value = Request.Form("hdnSDate")
            hdnEDate.Value = Request.Form("hdnEDate")
            hdnCategory1.Value = Request.Form("hdnCategory1")
        End If


        'cannot use isdate() function to check date as date format in different region is different
        'Get criteria for Date
        If IsNumeric(hdnUsing.Value) Then
            If IsNumeric(hdnDateField.Value) AndAlso CInt(hdnDateField.Value) > 0 Then

                ' Looks up the date column whose SearchWithinID matches the chosen field; its
                ' FieldName is written into the clause as a column name.
                strSQL = "Select * From tbl_VCRMSearchableFields " & _
                    "WHERE ParentTypeID = 3 AND " & _
                    "FieldTypeID = 2  AND " & _
                    "SearchWithinID = " & CInt(hdnDateField.Value) & " Order By SearchWithinID"
                dbVelveRex = New SqlDatabase(strConnect)
                drSearchFields = dbVelveRex.ExecuteReader(CommandType.Text, strSQL)
                If drSearchFields.Read() Then
                    If hdnSDate.Value <> "" And hdnEDate.Value <> "" Then
                        ' DateDiff(d, start, field) >= 0 keeps rows on or after the start day, and
                        ' DateDiff(d, end, field) <= 0 keeps rows on or before the end day; a
                        ' field two days after the start gives 2, so it is kept. CorrectFormat
                        ' converts the entered text for the region before it is quoted.
                        strFilter = " Where (DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnSDate.Value), "'", "''") & "', " & drSearchFields("FieldName") & ") >=0 " & _
                         "And DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnEDate.Value), "'", "''") & "', " & drSearchFields("FieldName") & ") <=0 ) "
                    ElseIf hdnSDate.Value <> "" Then
                        strFilter = " Where (DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnSDate.Value), "'", "''") & "', " & drSearchFields("FieldName") & ") >=0) "

                    ElseIf hdnEDate.Value <> "" Then
                        strFilter = " Where (DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnEDate.Value), "'", "''") & "', " & drSearchFields("FieldName") & ") <=0 ) "
                    End If
                End If
                drSearchFields.Close()
                drSearchFields = Nothing

            End If

            ' The category either extends the date clause with And or starts the Where clause
            ' itself.
            If IsNumeric(hdnCategory1.Value) Then
                If strFilter <> "" Then
                    strFilter += " And FunctionCategoryID = " & CInt(hdnCategory1.Value)
                Else
                    strFilter = " Where FunctionCategoryID = " & CInt(hdnCategory1.Value)
                End If
            End If

            'Get Keywords
            If hdnKeywords.Value <> "" Then
                If strFilter <> "" Then
                    strFilter += "And " & GetKeywords(hdnKeywords.Value)
                Else
                    strFilter = " Where " & GetKeywords(hdnKeywords.Value)
                End If
            End If

        End If 'end of Search Criteria

        Return strFilter

    End Function
    ''' <summary>
    ''' Doubles single quotes, splits the keywords on spaces and builds a bracketed OR condition
    ''' over text fields from tbl_VCRMSearchableFields. hdnUsing 0 matches any word as a substring;
    ''' any other value matches the whole phrase with LIKE and adds no wildcards. hdnSearchWithin 0
    ''' covers every text field; otherwise only the field with that SearchWithinID, and it must hold
    ''' an integer.
    ''' </summary>
    Function GetKeywords(ByVal Keywords As String) As String
        Dim ParsedKeywords As String
        Dim strSearchUsing As String = hdnUsing.Value
        Dim strSearchWithin As String = hdnSearchWithin.Value
        Dim intCounter As Integer
        Dim intNumRecords As Integer
        Dim drSearchFields As DataSet
        Dim intIndex As Integer = 0
        Dim strTempLIKE As String
        Dim intField As Integer
        Dim intWord As Integer
        Dim strFilter As String

        'set variables
        Dim custSearchable As SqlDatabase
        Dim strFieldName As String


        'declare arraylist of parameters
        Dim strWords() As String
        ParsedKeywords = Replace(Keywords, "'", "''")
        strWords = Split(ParsedKeywords, " ")

        strSQL = "Select * From tbl_VCRMSearchableFields " & _
             "WHERE ParentTypeID = 3 AND " & _
             "FieldTypeID = 1 " & _
             "ORDER BY SearchWithinID"

        intIndex = 0
        'get searchable fields
        custSearchable = New SqlDatabase(strConnect)
        drSearchFields = custSearchable.ExecuteDataSet(CommandType.Text, strSQL)

        intNumRecords = drSearchFields.Tables(0).Rows.Count()

        ' Index of the last word, e.g. "red hall" gives 1; consecutive spaces yield empty words,
        ' which become '%%'.
        intIndex = UBound(strWords)
        If intNumRecords > 0 Then

            If CInt(strSearchUsing) = 0 Then
                'search any fields
                If CInt(strSearchWithin) = 0 Then ' Search All searchable fields
                    For intCounter = 0 To intNumRecords - 1
                        strFieldName = drSearchFields.Tables(0).Rows(intCounter)("FieldName")

                        For intWord = 0 To intIndex
                            strFilter = strFilter & strFieldName & " Like '%" & strWords(intWord) & "%' "

                            ' Fields F and G with words a and b give "F Like '%a%' Or F Like '%b%'
                            ' Or G Like '%a%' Or G Like '%b%'", joined across fields by the Or at
                            ' the end of each field.
                            If intWord <> intIndex And intIndex <> 0 Then strFilter = strFilter & " Or "
                        Next

                        If intCounter < (intNumRecords - 1) Then strFilter = strFilter & " Or "

                    Next

                Else
                    strTempLIKE = ""
                    For intCounter = 0 To intNumRecords - 1
                        intField = CInt(drSearchFields.Tables(0).Rows(intCounter)("SearchWithinID"))
                        strFieldName = drSearchFields.Tables(0).Rows(intCounter)("FieldName")

                        ' Only the chosen field contributes, one Or-joined LIKE per word.
                        If CInt(strSearchWithin) = intField Then

                            For intWord = 0 To intIndex
                                If strTempLIKE = "" Then
                                    strTempLIKE = strFieldName & " Like '%" & strWords(intWord) & "%' "
                                Else
                                    strTempLIKE = strTempLIKE & " Or " & strFieldName & " Like '%" & strWords(intWord) & "%' "
                                End If
                            Next

                        End If

                    Next

                    strFilter = strFilter & strTempLIKE

                End If
            Else

                If CInt(strSearchWithin) = 0 Then 'Search all searchable fields
                    For intCounter = 0 To intNumRecords - 1
                        strFieldName = drSearchFields.Tables(0).Rows(intCounter)("FieldName")
                        ' The whole quoted phrase is compared without added wildcards, so it
                        ' matches only exact text or wildcards the user typed.
                        strFilter = strFilter & strFieldName & " LIKE '" & ParsedKeywords & "' "

                        If intCounter < (intNumRecords - 1) Then strFilter = strFilter & " Or "

                    Next

                Else
                    strTempLIKE = ""
                    For intCounter = 0 To intNumRecords - 1
                        intField = CInt(drSearchFields.Tables(0).Rows(intCounter)("SearchWithinID"))
                        strFieldName = drSearchFields.Tables(0).Rows(intCounter)("FieldName")

                        If CInt(strSearchWithin) = intField Then

                            If strTempLIKE = "" Then
                                strTempLIKE = strFieldName & " LIKE '" & ParsedKeywords & "' "
                            Else
                                strTempLIKE = strTempLIKE & " Or " & strFieldName & " LIKE '" & ParsedKeywords & "' "
                            End If

                        End If
                    Next

                    strFilter = strFilter & strTempLIKE

                End If

            End If

        End If

        drSearchFields = Nothing
        ' strFilter starts as Nothing, which compares equal to "" in VB; if no field matched,
        ' "1=0" makes the condition match no rows.
        If strFilter = "" Then strFilter = "1=0"
        strFilter = "(" & strFilter & ") "
        Return strFilter
    End Function

    ''' <summary>
    ''' Builds the full criteria, queries one page through sp_Get_Functions_By_Page, binds the grid
    ''' and rewrites the column headers as sort links.
    ''' </summary>
    Sub Show_Functions_ByPage(ByVal SortBy As Integer)

        'declare variables
        Dim strCriteria As String = ""
        Dim dsCustomers As DataSet
        Dim intNewSortBy As Integer
        Dim intLoop As Integer
        Dim HeaderArray(5) As String
        Dim ToggleArray(5) As String
        Dim strImage As String
        Dim strHeaders() As String
        Dim objSecurityCheck As SecurityCheck

        'Declare CRM database variable
        Dim dbVelveRex As SqlDatabase
        Dim dbComm As Data.Common.DbCommand

        'get searching criteria
        strCriteria = Get_SearchCriteria()

        ' With no search criteria, AddressNumber = 1 becomes the base clause so the " AND"
        ' additions below have a Where to attach to.
        If strCriteria = "" Then
            strCriteria = strCriteria & " Where AddressNumber = 1"
        End If

        objSecurityCheck = New SecurityCheck
        objSecurityCheck.UserID = objUserDetails.UserID

        ' Non-administrators never see rows with ToBeDeleted = 1 or the archive column;
        ' administrators see them only when Show Archive is ticked.
        If Not objSecurityCheck.IsAdministrator() Then
            strCriteria = strCriteria & " AND tbl_VCRMFunction.ToBeDeleted <> 1"
            chkShowArchive.Visible = False
            lblShowArchive.Visible = False

            dgFunctions.Columns(5).Visible = False
        Else
            If chkShowArchive.Checked = False Then
                strCriteria = strCriteria & " AND tbl_VCRMFunction.ToBeDeleted <> 1"
                dgFunctions.Columns(5).Visible = False
            Else
                dgFunctions.Columns(5).Visible = True
            End If

            ' The archive header becomes a link that calls the client CmdDelete function.
            dgFunctions.Columns(5).HeaderText = "<a href=""javascript:CmdDelete();"" style=""text-decoration:none"">Archive</a>"

        End If

        If hdnAFilter.Value <> "" Then
            ' Keeps names that start with the chosen text, e.g. "B" becomes LIKE 'B%'.
            strCriteria = strCriteria & " AND FunctionName LIKE '" & Replace(hdnAFilter.Value, "'", "''") & "%'"
        End If


        'make new connection to the CRM database
        dbVelveRex = New SqlDatabase(strConnect)
        dbComm = dbVelveRex.GetStoredProcCommand("sp_Get_Functions_By_Page")

        'add parameters
        dbVelveRex.AddInParameter(dbComm, "ReqCriteria", SqlDbType.NVarChar, strCriteria)
        ' The sign of SortBy encodes direction: -3 sends SortBy 3 with SortOrder -1, while 3 sends
        ' SortOrder 1.
        dbVelveRex.AddInParameter(dbComm, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' Stored so the next postback reads the same sort key.
        hdnSortBy.Value = CStr(SortBy)

        If SortBy < 1 Then
            dbVelveRex.AddInParameter(dbComm, "SortOrder", SqlDbType.Int, -1)
        Else
            dbVelveRex.AddInParameter(dbComm, "SortOrder", SqlDbType.Int, 1)
        End If

        dbVelveRex.AddInParameter(dbComm, "CurrentPage", SqlDbType.Int, intPageNum)
        dbVelveRex.AddInParameter(dbComm, "PageSize", SqlDbType.Int, intCRMPageSize)

        dbVelveRex.AddOutParameter(dbComm, "TotalRecords", SqlDbType.Int, 4)

        ' execute the stored procedure
        dsCustomers = dbVelveRex.ExecuteDataSet(dbComm)
        intTotalRecords = dbVelveRex.GetParameterValue(dbComm, "TotalRecords")

        dgFunctions.DataSource = dsCustomers.Tables(0).DefaultView
        dgFunctions.DataBind()

        ' With no matches the page resets to 1 and the no-records message shows.
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        'toggle the sort order image
        For intLoop = 1 To 5

            If intLoop = Math.Abs(SortBy) Then

                intNewSortBy = SortBy * -1
                If SortBy < 1 Then
                    strImage = "<img src=""images/descending.gif"">"
                Else
                    strImage = "<img src=""images/ascending.gif"">"
                End If

            Else

                intNewSortBy = intLoop
                strImage = ""

            End If

            HeaderArray(intLoop) = intNewSortBy
            ToggleArray(intLoop) = strImage

        Next

        ReDim strHeaders(5)
        strHeaders(1) = "Function Name"
        strHeaders(2) = "Venue Name"
        strHeaders(3) = "Function Date"
        strHeaders(4) = "Date Entered"
        strHeaders(5) = "Last Updated"

        ' Header n goes on grid column n - 1, so columns 0 to 4 get names 1 to 5.
        For intLoop = 1 To 5

            'display names in the bound column headers
            dgFunctions.Columns(intLoop - 1).HeaderText = "<a  href=""javascript:CmdSort(" & HeaderArray(intLoop) & ");"" style=""text-decoration:none""" & _
                                                          "title=""Click to sort"">" & strHeaders(intLoop) & "</a>" & "&nbsp;" & ToggleArray(intLoop)
        Next
        ' Grid column 3 carries the Date Entered header and is hidden after its header is set.
        dgFunctions.Columns(3).Visible = False


    End Sub

    ''' <summary>
    ''' Acts only on data rows, not header, footer or pager rows. A click runs CmdRecordClick, a
    ''' double-click passes FunctionID to CmdEditFunction, flagged rows get a ticked checkbox and
    ''' highlight colours, and the hidden FunctionID set here is what MarkAsDelete reads back.
    ''' </summary>
    Public Sub Bound_Functions(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        'declare variables
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objRowView As DataRowView
            Dim hdnFunctionID As HtmlControls.HtmlInputHidden
            Dim chkDelete As CheckBox
            Dim lblFunctionDate As Label
            Dim lblDateEntered As Label
            Dim lblLastUpdated As Label

            objRowView = objArgs.Item.DataItem

            hdnFunctionID = objArgs.Item.FindControl("hdnFunctionID")
            chkDelete = objArgs.Item.FindControl("chkDelete")
            lblFunctionDate = objArgs.Item.FindControl("lblFunctionDate")
            lblDateEntered = objArgs.Item.FindControl("lblDateEntered")
            lblLastUpdated = objArgs.Item.FindControl("lblLastUpdated")

            objArgs.Item.Attributes("style") = "cursor:default"
            objArgs.Item.Attributes("title") = "Double Click To Edit Function"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            objArgs.Item.Attributes("ondblclick") = "CmdEditFunction('" & objRowView("FunctionID").ToString() & "');"

            ' AndAlso keeps a DBNull value from being converted to Boolean.
            If Not IsDBNull(objRowView("ToBeDeleted")) AndAlso objRowView("ToBeDeleted") Then
                chkDelete.Checked = True
                ' Replaces the cursor style set above, so flagged rows lose it.
                objArgs.Item.Attributes("style") = "color: #FFFFFF; background-color: #A9054A"
            End If

            ' Each date is formatted for the region only when present; null dates leave the label
            ' unchanged.
            If Not IsDBNull(objRowView("FunctionDate")) Then lblFunctionDate.Text = objDateFormat.DisplayFormat(objRowView("FunctionDate"))
            If Not IsDBNull(objRowView("DateEntered")) Then lblDateEntered.Text = objDateFormat.DisplayFormat(objRowView("DateEntered"))
            If Not IsDBNull(objRowView("LastUpdated")) Then lblLastUpdated.Text = objDateFormat.DisplayFormat(objRowView("LastUpdated"))

            hdnFunctionID.Value = objRowView("FunctionID").ToString

        End If

    End Sub


End Class
