Option Compare Text
Imports System.Web.UI
Imports AlreRen.velveRex.Library
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class ContractList
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer
    Dim objDateFormat As New DateFormatTools
    ' Used for the current user details
    Public objUserDetails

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
        ' Put user code to initialize the page here
        'if no valid page size is set then use the default
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If
        'limit the number of records to 200 - this is enough...
        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If
        Dim intSortBy As Integer
        Dim oSecurityCheck As New SecurityCheck
        Dim Allowed As Boolean = oSecurityCheck.RunCheck(objUserDetails)
        If Not Allowed Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("SortBy")) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If
            hdnContactID.Value = Request.QueryString("ContactID")
            hdnOrganizationID.Value = Request.QueryString("OrganizationID")
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If
            Show_Contracts_ByPage(intSortBy)
        Else
            'setup to get the next page
            intSortBy = CInt(hdnSortBy.Value)
            intMaxPages = CInt(hdnMaxPages.Value)
            If Not Integer.TryParse(txtPageNum.Value, intPageNum) Then intPageNum = 1
            'see what direction the data grid is being scrolled...
            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            Show_Contracts_ByPage(intSortBy)

        End If
        'populate the labels on the page to let the user know  what page they are at and also the max pages...
        lblPageNum.Text = intPageNum.ToString
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))
        If intTotalRecords = 0 Then intMaxPages = 1
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        hdnDir.Value = "0"
        Page.DataBind()

    End Sub

    Sub Show_Contracts_ByPage(ByVal SortBy As Integer)
        Dim field As Integer
        Dim intSortDirect As Integer
        Dim arrSortByImg(4) As String
        Dim arrSortBy(4) As String
        Dim arrFields(4) As String
        Dim strWhereClause As String = ""
        'Sort numbers correspond to field numbers
        If hdnContactID.Value <> "" Then
            strWhereClause = "WHERE tbl_VCRMContracts.ContactID = '" & Replace(hdnContactID.Value, "'", "''") & "'"
        End If
        If hdnOrganizationID.Value <> "" Then
            strWhereClause = "WHERE tbl_VCRMContracts.OrganizationID = '" & Replace(hdnOrganizationID.Value, "'", "''") & "'"
        End If
        Dim db As New SqlDatabase(strConnect)
        Dim dbCommandWrapper As DbCommand = db.GetStoredProcCommand("sp_Get_Contracts_By_Page")
        db.AddInParameter(dbCommandWrapper, "ReqCriteria", SqlDbType.NVarChar, strWhereClause)
        'sort preference
        db.AddInParameter(dbCommandWrapper, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        hdnSortBy.Value = CStr(SortBy)
        ' sort ascending or descending
        If SortBy < 1 Then
            db.AddInParameter(dbCommandWrapper, "SortOrder", SqlDbType.Int, -1)
        Else
            db.AddInParameter(dbCommandWrapper, "SortOrder", SqlDbType.Int, 1)
        End If
        ' current page and page size
        db.AddInParameter(dbCommandWrapper, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCommandWrapper, "PageSize", SqlDbType.Int, intCRMPageSize)
        ' total records 
        db.AddOutParameter(dbCommandWrapper, "TotalRecords", SqlDbType.Int, 4)
        Dim ds As DataSet = db.ExecuteDataSet(dbCommandWrapper)
        intTotalRecords = CInt(db.GetParameterValue(dbCommandWrapper, "TotalRecords"))
        dgContracts.DataSource = ds.Tables(0).DefaultView
        dgContracts.DataBind()
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If
        'DO THE HEADERS
        'Setup hyperlinks on the column headers to allow the user to click to sort
        For field = 1 To 4
            'determine value to pass to allow us to sort based on whether it is the current sortfield
            If field = Math.Abs(SortBy) Then
                intSortDirect = SortBy * -1
                If SortBy < 1 Then
                    arrSortByImg(field) = "<img src=""images/descending.gif"">"
                Else
                    arrSortByImg(field) = "<img src=""images/ascending.gif"">"
                End If
            Else
                intSortDirect = field
                arrSortByImg(field) = ""
            End If
            arrSortBy(field) = CStr(intSortDirect)
        Next
        arrFields(1) = "Contract No."
        arrFields(2) = "Title"
        arrFields(3) = "DateEntered"
        arrFields(4) = "LastUpdated"
        'setup the column header [text] and the sort  link itself and any direction change image
        For field = 1 To 4
            'modify the field to be like a hyperlink
            'Columns are zero based, so use field minus 1
            dgContracts.Columns(field - 1).HeaderText = "<a  href=""javascript:CmdSort(" & arrSortBy(field) & ");"" style=""text-decoration:none""" & "title=""Click to sort"">" & arrFields(field) & "</a>&nbsp;" & arrSortByImg(field)
        Next
    End Sub

    Sub Bound_Contracts(ByVal objSender As System.Object, ByVal objArgs As DataGridItemEventArgs)
        objDateFormat.Region = oVelveRexGlobalSettings.Region

        If objArgs.Item.ItemType = ListItemType.Item Or _
           objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim strDateEntered As System.Web.UI.WebControls.Label
            Dim strLastUpdated As System.Web.UI.WebControls.Label
            Dim drvContracts As DataRowView

            drvContracts = objArgs.Item.DataItem
            'some items are made in code - ones that need special handling -
            strDateEntered = CType(objArgs.Item.FindControl("lblDateEntered"), System.Web.UI.WebControls.Label)
            strLastUpdated = CType(objArgs.Item.FindControl("lblLastUpdated"), System.Web.UI.WebControls.Label)
            objArgs.Item.Attributes("style") = "cursor:default;"
            objArgs.Item.Attributes("title") = "Double Click To Edit Contract"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"

            objArgs.Item.Attributes("ondblclick") = "CmdEditContract('" & drvContracts("ContractID").ToString & "');"
            strDateEntered.Text = objDateFormat.DisplayFormat(CDate(drvContracts("DateEntered")))
            strLastUpdated.Text = objDateFormat.DisplayFormat(CDate(drvContracts("LastUpdated")))
        End If

    End Sub

End Class
