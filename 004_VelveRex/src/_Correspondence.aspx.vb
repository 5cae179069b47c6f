Option Compare Text
Option Explicit On
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports AlreRen.velveRex.Library
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Lists correspondence records for one function, contact or organization in a paged, sortable
''' grid, and on postback can delete rows the user has checked.
''' </summary>
Public Class Correspondence
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Group owner ID from the query string, used by CheckSecurityProfile to test group membership
    ''' before edits or deletes are allowed.
    ''' </summary>
    Protected WithEvents hdnGroupOwnerID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set to 1 by client script to ask for deletion of checked rows on the next postback;
    ''' DeleteCheckRows sets it back to "0" on every path.
    ''' </summary>
    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Signed sort column carried across postbacks: the absolute value picks the column (1 to 7)
    ''' and a negative value means descending order.
    ''' </summary>
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Page count from the previous render, read back on postback to cap the requested page number.
    ''' </summary>
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Page step added to the current page on postback, for example -1 or 1 from the Prev and Next
    ''' buttons; Page_Load resets it to "0" after each render.
    ''' </summary>
    Protected WithEvents hdnDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnContactID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOrganizationID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFunctionID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Selects the filter: 3 filters by function (ParentID), 2 by contact, and any other number by
    ''' organization.
    ''' </summary>
    Protected WithEvents hdnTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtPageNum As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents dgCorrespondences As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSysMsg As System.Web.UI.WebControls.Label
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Table1 As System.Web.UI.HtmlControls.HtmlTable

    Protected WithEvents hdnVSRSEnabled As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBelroLorURL As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Field initializers run each time the page object is created, so settings are read once per
    ''' request and the fields below can use them.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    Private intRegion As Integer = oVelveRexGlobalSettings.Region
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private intMaxPages As Integer = 0
    Private intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    Private intDirection As Integer
    Private objDateFormat As New AlreRen.velveRex.Library.DateFormatTools
    Private strSQL As String
    ''' <summary>
    ''' Given to SecurityCheck.RunCheck in Page_Load and later read through its UserID member, so it
    ''' must be set before Show_Correspondences_ByPage or CheckSecurityProfile run.
    ''' </summary>
    Private objUserDetails As Object

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' On the first request this reads filter and sort values from the query string into hidden
    ''' fields. On postback it reads them back from those fields, handles a pending delete, and
    ''' works out the target page. Both paths then load one page of data and refresh the pager
    ''' labels.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intSortBy As Integer
        objDateFormat.Region = intRegion

        ' Keeps the page size between 10 and 200: a setting of 0 becomes 10 and 500 becomes 200.
        If (intCRMPageSize < 1) Then
            intCRMPageSize = 10
        End If

        If (intCRMPageSize > 200) Then
            intCRMPageSize = 200
        End If

        Dim objSecurityCheck As New SecurityCheck

        ' Response.Redirect ends the response by default, so nothing below runs for a user who
        ' fails the check.
        If (objSecurityCheck.RunCheck(objUserDetails) = False) Then Response.Redirect("Denied.aspx?ErrorID=1001")

        If Not (Page.IsPostBack) Then
            ' TypeID is needed by every later step, because each one calls CInt on hdnTypeID.
            If (IsNumeric(Request.QueryString("TypeID")) = False) Then
                Response.Redirect("Denied.aspx")
            Else
                hdnTypeID.Value = Request.QueryString("TypeID")
                If (Request.QueryString("ContactID") <> "") Then
                    hdnContactID.Value = Request.QueryString("ContactID")
                End If
                If (Request.QueryString("OrganizationID") <> "") Then
                    hdnOrganizationID.Value = Request.QueryString("OrganizationID")
                Else
                    ' Set explicitly so the organization filter compares against an empty string
                    ' rather than a stale value.
                    hdnOrganizationID.Value = ""
                End If
                If (Request.QueryString("FunctionID") <> "") Then
                    hdnFunctionID.Value = Request.QueryString("FunctionID")
                End If
                If (IsNumeric(Request.QueryString("GroupOwnerID"))) Then
                    hdnGroupOwnerID.Value = Request.QueryString("GroupOwnerID")
                End If
            End If

            ' A non-numeric SortBy is ignored, which leaves the default below in place.
            If (IsNumeric(Request.QueryString("SortBy"))) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If
            ' The default sort is Subject (1), or Full Name (2) when a function is given, because
            ' the Subject column is hidden in the function view.
            If (hdnSortBy.Value = "") Then
                intSortBy = 1
                If (hdnFunctionID.Value <> "") Then
                    intSortBy = 2
                End If
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

            Show_Correspondences_ByPage(intSortBy)
        Else
            ' The delete runs before the grid is reloaded, so it reads the checked rows that were
            ' restored from the previous render, and the new page no longer shows the deleted
            ' records.
            If (IsNumeric(hdnDelete.Value) = True) Then
                If (CInt(hdnDelete.Value) = 1) Then
                    Call DeleteCheckRows()
                End If
            End If

            ' These CInt calls rely on values written into the hidden fields by the previous
            ' render.
            intSortBy = CInt(hdnSortBy.Value)
            intMaxPages = CInt(hdnMaxPages.Value)
            If (IsNumeric(txtPageNum.Value) = True) Then intPageNum = CInt(txtPageNum.Value)
            If (IsNumeric(hdnDir.Value) = True) Then
                intDirection = CInt(hdnDir.Value)
            End If
            ' Example: txtPageNum "3" with hdnDir "-1" gives page 2; the result is then clamped to
            ' the range 1 to the previous page count.
            intPageNum = intPageNum + intDirection

            If (intPageNum < 1) Then intPageNum = 1
            If (intPageNum > intMaxPages) Then intPageNum = intMaxPages

            Show_Correspondences_ByPage(intSortBy)
        End If

        lblPageNum.Text = intPageNum.ToString
        ' Example: 45 records with a page size of 20 gives 2.25, which rounds up to 3 pages; with
        ' zero records the result is 0, so the next line forces it to 1.
        intMaxPages = CInt(Math.Ceiling((intTotalRecords / intCRMPageSize)))
        If (intTotalRecords = 0) Then intMaxPages = 1
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' Resets the step so that a postback with no navigation click stays on the same page.
        hdnDir.Value = "0"

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Works only in the function view (TypeID 3) and only when CheckSecurityProfile grants
    ''' permission. A row is deleted only when its correspondence ID and its ParentID both match, so
    ''' only records under the current function can be removed.
    ''' </summary>
    Sub DeleteCheckRows()
        Dim objSavedRowsItem As DataGridItem
        Dim intRowCounter As Integer = 0
        Dim intAnswers As Integer
        Dim strCorrespondenceID As String
        Dim objCheckBox As CheckBox
        Dim objHTMLInputHidden As HTMLInputHidden
        Dim db As New SqlDatabase(strConnect)

        If (CInt(hdnTypeID.Value) <> 3 OrElse CheckSecurityProfile() = False) Then
            hdnDelete.Value = "0"
            Exit Sub
        End If

        ' The counter runs in step with the For Each loop, so Items(intRowCounter) is the same row
        ' as objSavedRowsItem.
        For Each objSavedRowsItem In dgCorrespondences.Items
            objCheckBox = CType(dgCorrespondences.Items(intRowCounter).FindControl("chkDelete"), CheckBox)
            objHTMLInputHidden = CType(dgCorrespondences.Items(intRowCounter).FindControl("hdnCorrespondenceID"), HTMLInputHidden)
            If (objCheckBox.Checked = True) Then
                strCorrespondenceID = objHTMLInputHidden.Value
                strSQL = "Delete From tbl_VCRMCorrespondence Where CorrespondenceID = @CorrespondenceID And ParentID = @ParentID"
                Dim dbDeleteCommand As Common.DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(dbDeleteCommand, "CorrespondenceID", DbType.String, strCorrespondenceID)
                db.AddInParameter(dbDeleteCommand, "ParentID", DbType.String, hdnFunctionID.Value)
                ' Each checked row is deleted by its own command; the count of affected rows is
                ' stored but not checked.
                intAnswers = db.ExecuteNonQuery(dbDeleteCommand)
            End If
            intRowCounter += 1
        Next

        hdnDelete.Value = "0"
    End Sub

    ''' <summary>
    ''' Builds a WHERE fragment from the filter type and the user's admin status, then asks the
    ''' stored procedure for one page at the current sort. It binds the result to the grid and
    ''' rebuilds the clickable column headers.
    ''' </summary>
    Sub Show_Correspondences_ByPage(ByVal SortBy As Integer)
        Dim StartCount As Integer
        Dim intRowCounter As Integer
        Dim ds As DataSet
        Dim objSecurityCheck As SecurityCheck
        Dim strReqCriteria As String = ""

        If (CInt(hdnTypeID.Value) = 3) Then
            ' Single quotes in the ID are doubled because the value is placed directly inside a
            ' SQL string literal.
            strReqCriteria &= " WHERE tbl_VCRMCorrespondence.ParentID = '" & hdnFunctionID.Value.Replace("'", "''") & "'"
        ElseIf (CInt(hdnTypeID.Value) = 2) Then
            strReqCriteria &= " WHERE tbl_VCRMCorrespondence.ContactID = '" & hdnContactID.Value.Replace("'", "''") & "'"
        Else
            strReqCriteria &= " WHERE tbl_VCRMCorrespondence.OrganizationID = '" & hdnOrganizationID.Value.Replace("'", "''") & "'"
        End If

        objSecurityCheck = New SecurityCheck
        objSecurityCheck.UserID = objUserDetails.UserID
        ' Non-administrators do not see rows whose function has ToBeDeleted set to 1.
        If (objSecurityCheck.IsAdministrator = False) Then
            strReqCriteria &= " And (tbl_VCRMFunction.ToBeDeleted IS NULL OR tbl_VCRMFunction.ToBeDeleted <> 1)"
        End If

        Dim db As New SqlDatabase(strConnect)

        Dim dbCommand As Common.DbCommand = db.GetStoredProcCommand("sp_Get_Correspondences_By_Page")
        db.AddInParameter(dbCommand, "ReqCriteria", SqlDbType.NVarChar, strReqCriteria)
        ' The sign of SortBy is split into a column number and a direction: -3 sends SortBy 3 with
        ' SortOrder -1.
        db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, System.Math.Abs(SortBy))
        hdnSortBy.Value = CType(SortBy, String)
        If (SortBy < 1) Then
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, -1)
        Else
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intCRMPageSize)
        ' The total record count is returned through an output parameter, which can be read only
        ' after the command has run.
        db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)

        ds = db.ExecuteDataSet(dbCommand)

        intTotalRecords = CInt(db.GetParameterValue(dbCommand, "TotalRecords"))

        dgCorrespondences.DataSource = ds.Tables(0).DefaultView
        dgCorrespondences.DataBind()

        ' With no records, the page is reset to 1 and the "no records" message is shown.
        If (intTotalRecords = 0) Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        '--------------------------------------------------------------------------------
        Dim strLinkHref(7) As String
        Dim VisualSortIndicator(7) As String
        Dim strDirection(7) As String

        ' The header of the active column links to the negated sort value, so clicking it reverses
        ' the order. Example: with SortBy 2, column 2 links to -2 and shows the ascending icon,
        ' while every other column links to its own positive number.
        For StartCount = 1 To 7
            If (StartCount = System.Math.Abs(SortBy)) Then
                strDirection(StartCount) = CStr(SortBy * -1)
                If (SortBy < 1) Then
                    VisualSortIndicator(StartCount) = "<img src=""images/descending.gif"">"
                Else
                    VisualSortIndicator(StartCount) = "<img src=""images/ascending.gif"">"
                End If
            Else
                strDirection(StartCount) = CStr(StartCount)
                VisualSortIndicator(StartCount) = ""
            End If
            strLinkHref(StartCount) = strDirection(StartCount)
        Next

        Dim strHeadings(7) As String
        Dim objDataGridColumn As DataGridColumn

        strHeadings(1) = "Subject"
        strHeadings(2) = "Full Name"
        strHeadings(3) = "Organization"
        strHeadings(4) = "Type"
        strHeadings(5) = "Status"
        strHeadings(6) = "Date Entered"
        strHeadings(7) = "Last Updated"

        For StartCount = 1 To 7
            ' Grid columns 0 to 6 match headings 1 to 7.
            objDataGridColumn = dgCorrespondences.Columns(StartCount - 1)
            objDataGridColumn.HeaderText = _
               "<a  href=""javascript:CmdSort(" & _
               strLinkHref(StartCount) & ");"" " & _
               "style=""text-decoration:none""" & _
               "title=""Click to sort"">" & _
               strHeadings(StartCount) & "</a>&nbsp;" & _
               VisualSortIndicator(StartCount)
        Next

        ' Column 7 is the delete column; its header calls the client-side delete command rather
        ' than a sort.
        dgCorrespondences.Columns(7).HeaderText = _
            "<a  href=""javascript:CmdDelete();"" " & _
            "style=""text-decoration:none""" & _
            "title=""Click to delete checked records"">" & "Delete" & "</a>"

        ' The function view hides Subject, Type and Status, and shows the delete column only when
        ' the user has permission. The other views hide Full Name and Organization instead.
        If (CInt(hdnTypeID.Value) = 3) Then
            dgCorrespondences.Columns(0).Visible = False
            dgCorrespondences.Columns(3).Visible = False
            dgCorrespondences.Columns(4).Visible = False
            If (CheckSecurityProfile() = True) Then
                dgCorrespondences.Columns(7).Visible = True
            End If
        Else
            dgCorrespondences.Columns(1).Visible = False
            dgCorrespondences.Columns(2).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Administrators always pass. Otherwise, with a function set, the user must belong to the
    ''' numeric group owner and be allowed to edit records. With no function set, the user must
    ''' belong to some security group.
    ''' </summary>
    Public Function CheckSecurityProfile() As Boolean
        Dim blnHasPermission As Boolean = True
        Dim objSecurityCheck As SecurityCheck

        Dim SecurityProfile As New AlreRen.velveRex.Library.SecurityProfile
        SecurityProfile.ConnectionString = strConnect
        SecurityProfile.UserID = objUserDetails.UserID

        objSecurityCheck = New SecurityCheck
        objSecurityCheck.UserID = objUserDetails.UserID
        If (objSecurityCheck.IsAdministrator = False) Then
            If (hdnFunctionID.Value <> "") Then
                If (IsNumeric(hdnGroupOwnerID.Value) = False OrElse SecurityProfile.UserInSecurityGroup(CInt(hdnGroupOwnerID.Value)) = False) Then
                    blnHasPermission = False
                Else
                    If (SecurityProfile.CanEditRecords = False) Then
                        blnHasPermission = False
                    End If
                End If
            Else
                If (SecurityProfile.UserHasSecurityGroup() = "") Then
                    blnHasPermission = False
                End If
            End If
        End If

        Return blnHasPermission
    End Function

    ''' <summary>
    ''' Fills the labels, the hidden ID and the client click handlers for each data row; header and
    ''' footer rows are skipped by the item-type test.
    ''' </summary>
    Sub Bound_Correspondence(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim strCorrespondenceID As Guid
        Dim lblSubject As Label
        Dim lblFullName As Label
        Dim lblDateEntered As Label
        Dim lblLastUpdated As Label
        Dim ListItem As DataRowView
        Dim objHTMLInputHidden As HTMLInputHidden

        If objArgs.Item.ItemType = ListItemType.Item Or _
            objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            ListItem = CType(objArgs.Item.DataItem, DataRowView)
            lblSubject = CType(objArgs.Item.FindControl("lblSubject"), Label)
            lblDateEntered = CType(objArgs.Item.FindControl("lblDateEntered"), Label)
            lblLastUpdated = CType(objArgs.Item.FindControl("lblLastUpdated"), Label)
            lblFullName = CType(objArgs.Item.FindControl("lblFullName"), Label)
            objHTMLInputHidden = CType(objArgs.Item.FindControl("hdnCorrespondenceID"), HTMLInputHidden)

            ' A null Subject or FullName leaves the label empty, while the date columns below are
            ' passed to CDate without a null check.
            If (IsDBNull(ListItem("Subject")) = False) Then
                lblSubject.Text = CStr(ListItem("Subject"))
            End If

            If (IsDBNull(ListItem("FullName")) = False) Then
                lblFullName.Text = CStr(ListItem("FullName"))
            End If

            lblDateEntered.Text = objDateFormat.DisplayFormat(CDate(ListItem("DateEntered")))
            lblLastUpdated.Text = objDateFormat.DisplayFormat(CDate(ListItem("LastUpdated")))

            ' The GUID is written to a hidden field so that DeleteCheckRows can read each row's ID
            ' on the next postback.
            strCorrespondenceID = (CType(ListItem("CorrespondenceID"), Guid))
            objHTMLInputHidden.Value = CStr(strCorrespondenceID.ToString)

            objArgs.Item.Attributes("style") = "cursor:default"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            ' A double-click passes the correspondence ID and contact ID to the client-side edit
            ' command.
            objArgs.Item.Attributes("ondblclick") = "CmdEditCorrespondence('" & CType(strCorrespondenceID.ToString, String) & "', '" & CStr(ListItem("ContactID").ToString) & "');"
            objArgs.Item.Attributes("title") = "Double Click To Edit Correspondence"
        End If
    End Sub

End Class
