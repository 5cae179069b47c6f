Option Compare Text
Option Explicit On 
Imports AlreRen.velveRex.Library
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
''' <summary>
''' Lists a parent record's extra addresses in a sortable, paged grid. Sort, page number, page count
''' and paging direction travel between postbacks in hidden fields and the page text box.
''' </summary>
Public Class MoreAddresses
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnParentID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnParentTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtPageNum As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents dgAddresses As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSysMsg As System.Web.UI.WebControls.Label
    Protected WithEvents Table1 As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable

    ''' <summary>
    ''' These initialisers run for every request, because ASP.NET builds a new page instance each
    ''' time.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region()
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize()
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer
    ''' <summary>
    ''' Declared without a type, so members such as UserID are resolved at run time.
    ''' </summary>
    Dim objUserDetails

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intSortBy As Integer
        Dim objSecurity As SecurityCheck

        'Check paging limits
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If
        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        'Check to see if current users is allowed to view this information
        objSecurity = New SecurityCheck
        ' Response.Redirect ends the request here, so nothing below runs for a refused user.
        If objSecurity.RunCheck(objUserDetails) = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If


        If Page.IsPostBack = False Then
            ' ParentTypeID is taken from the query string only when a ParentID is also given.
            If Request.QueryString("ParentID") <> "" Then
                hdnParentID.Value = Request.QueryString("ParentID")
                If IsNumeric(Request.QueryString("ParentTypeID")) = True Then
                    hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                End If
            End If
            If IsNumeric(Request.QueryString("SortBy")) = True Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If

            ' No usable SortBy means column 1, ascending.
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

            Show_Addresses_ByPage(intSortBy)
        Else
            ' Postbacks expect the hidden fields to hold the numbers written by the previous render;
            ' CInt fails on an empty or non-numeric value. A page number box without a number leaves page 1.
            intSortBy = CInt(hdnSortBy.Value)
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(txtPageNum.Value) Then intPageNum = CInt(txtPageNum.Value)
            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If
            ' Steps from the shown page by hdnDir, then clamps to 1..max. For example, page 5 of 5
            ' with +1 gives 6, which is held at 5.
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If
            Show_Addresses_ByPage(intSortBy)
        End If

        lblPageNum.Text = intPageNum.ToString()
        ' Page count is rounded up, e.g. 23 records at 10 per page gives 3. Zero records would
        ' give 0 pages, so the count is forced to 1 to keep the upper clamp at least 1.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))
        If intTotalRecords = 0 Then
            intMaxPages = 1
        End If
        lblNumPages.Text = intMaxPages.ToString()
        lblNumRecords.Text = intTotalRecords.ToString()
        txtPageNum.Value = intPageNum.ToString()
        hdnMaxPages.Value = intMaxPages.ToString()
        ' Reset so that a postback not made by a pager button stays on the same page.
        hdnDir.Value = "0"
        Page.DataBind()
    End Sub

    Sub Show_Addresses_ByPage(ByVal SortBy As Integer)
        Dim strReqCriteria As String = ""
        Dim strSortHead(4) As String
        Dim intSortNum As Integer
        Dim strSortDir(4) As String
        Dim intSort As Integer
        Dim dsAddresses As DataSet 'records we will display 
        Dim objDatabase As SqlDatabase
        Dim objDBCommand As System.Data.Common.DbCommand

        ' Organizations list addresses numbered above 1; every other parent type lists those above
        ' 2. A missing or non-numeric hdnParentTypeID is treated as not an organization.
        If IsNumeric(hdnParentTypeID.Value) AndAlso CInt(hdnParentTypeID.Value) = ParentType.Organization Then
            strReqCriteria = " Where AddressNumber > 1 "
        Else
            strReqCriteria = " Where AddressNumber > 2 "
        End If

        'Show only the addresses of the Parent to be viewed
        If hdnParentID.Value <> "" Then
            ' Parsing through Guid means only a well-formed GUID reaches the criteria text;
            ' anything else throws FormatException.
            strReqCriteria = strReqCriteria & " And ParentID = '" & New Guid(hdnParentID.Value).ToString() & "' "
        End If
        If IsNumeric(hdnParentTypeID.Value) Then
            strReqCriteria = strReqCriteria & " And ParentTypeID = " & CStr(CInt(hdnParentTypeID.Value))
        End If

        'Open connection.
        objDatabase = New SqlDatabase(strConnect)

        'Create a command object
        objDBCommand = objDatabase.GetStoredProcCommand("sp_Get_Addresses_By_Page")

        'Add a input parameter to the command object 
        'WITHOUT using DbType Enumeration
        objDatabase.AddInParameter(objDBCommand, "ReqCriteria", SqlDbType.NVarChar, strReqCriteria)
        ' The magnitude of SortBy picks the column (1 = Address Name … 4 = Email) and the sign
        ' picks the direction. For example, -3 sorts by Phone descending, and 0 is sent as column
        ' 0 descending.
        objDatabase.AddInParameter(objDBCommand, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' The signed value is stored so the next postback restores both column and direction.
        hdnSortBy.Value = CStr(SortBy)
        If SortBy < 1 Then
            objDatabase.AddInParameter(objDBCommand, "SortOrder", SqlDbType.Int, -1)
        Else
            objDatabase.AddInParameter(objDBCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        objDatabase.AddInParameter(objDBCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objDatabase.AddInParameter(objDBCommand, "PageSize", SqlDbType.Int, intCRMPageSize)

        'Add a output parameter to the command object
        objDatabase.AddOutParameter(objDBCommand, "TotalRecords", SqlDbType.Int, 4)

        'Execute the command
        dsAddresses = objDatabase.ExecuteDataSet(objDBCommand)
        ' The output parameter only has its value once the command has executed.
        intTotalRecords = objDatabase.GetParameterValue(objDBCommand, "TotalRecords")

        dgAddresses.DataSource = dsAddresses.Tables(0).DefaultView
        dgAddresses.DataBind()

        ' With no records the page number is reset to 1 and the empty-result message is shown.
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        'Work out sort sequence for column headings
        For intSortNum = 1 To 4
            ' The current column's header links to the negated value, so clicking it again
            ' reverses the order. For example, when sorted by 2, column 2 links to -2 and the
            ' others link to their own positive number.
            If intSortNum = Math.Abs(SortBy) Then
                'Current sort order
                intSort = SortBy * -1  'toggle the sort 
                If SortBy < 1 Then
                    strSortDir(intSortNum) = "<img src=""images/descending.gif"">"
                Else
                    strSortDir(intSortNum) = "<img src=""images/ascending.gif"">"
                End If
            Else
                intSort = intSortNum
                strSortDir(intSortNum) = ""
            End If
            strSortHead(intSortNum) = intSort
        Next intSortNum

        Dim strColumns(4) As String
        strColumns(1) = "Address Name"
        strColumns(2) = "Address"
        strColumns(3) = "Phone"
        strColumns(4) = "Email"

        For intSortNum = 1 To 4
            ' Grid columns are zero-based while sort numbers start at 1. The first four grid
            ' columns must follow the order in strColumns.
            Dim datCol As DataGridColumn = dgAddresses.Columns(intSortNum - 1)
            datCol.HeaderText = "<a  href=""javascript:CmdSort(" & strSortHead(intSortNum) & ");"" style=""text-decoration:none""title=""Click to sort"">" & strColumns(intSortNum) & "</a>&nbsp;" & strSortDir(intSortNum)
        Next

    End Sub

    ''' <summary>
    ''' Runs for each grid item. Only Item and AlternatingItem rows carry data; header, footer and
    ''' pager items pass through untouched.
    ''' </summary>
    Sub Bound_Addresses(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim dvItemToBind As DataRowView
        'Call this routine for each row of data in the grid. 
        'Each time a new row is sent to the grid, the objArgs variable is 
        'populated with which row is about to be displayed. 
        'You can then interact with the row object through this variable.

        'Can only bind on these items.
        If (objArgs.Item.ItemType = ListItemType.Item) _
            Or (objArgs.Item.ItemType = ListItemType.AlternatingItem) Then

            dvItemToBind = CType(objArgs.Item.DataItem, DataRowView)

            'Get a reference to the controls in this row.
            Dim AddressName As Label = CType(objArgs.Item.FindControl("lblAddressName"), Label)
            Dim Address As Label = CType(objArgs.Item.FindControl("lblAddress"), Label)
            Dim Phone As Label = CType(objArgs.Item.FindControl("lblPhone"), Label)
            Dim Email As HyperLink = CType(objArgs.Item.FindControl("hypEmail"), HyperLink)
            Dim blnIsPrivate As Boolean = False
            Dim strTempStr As String = ""
            Dim objSecurity As SecurityCheck
            Dim objSecurityChk As SecurityProfile

            'Get a reference to the link in this row.
            'If this record is marked private, hide it from user
            If IsDBNull(dvItemToBind("IsPrivate")) = False Then
                If CBool(dvItemToBind("IsPrivate")) = True Then
                    blnIsPrivate = True
                End If
            End If

            If IsDBNull(dvItemToBind("AddressName")) = False Then
                strTempStr = CStr(dvItemToBind("AddressName"))
                ' Long values are shortened for display: name to 30, phone to 15 and email to 25
                ' characters, plus "...". The mailto link keeps the full address.
                If Len(strTempStr) > 30 Then
                    strTempStr = Left$(strTempStr, 30) & "..."
                End If
                AddressName.Text = strTempStr
            End If

            objArgs.Item.Attributes("style") = "cursor:default"
            objArgs.Item.Attributes("title") = "Double Click To Edit Address"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            ' AddressNumber and AddressTypeID must be non-null, since CInt fails on DBNull.
            objArgs.Item.Attributes("ondblclick") = "CmdEditAddress(" & CInt(dvItemToBind("AddressNumber")) & ", " & CInt(dvItemToBind("AddressTypeID")) & ");"
            If IsDBNull(dvItemToBind("Address1")) = False Then
                Address.Text = CStr(dvItemToBind("Address1"))
            End If
            If IsDBNull(dvItemToBind("Telephone1")) = False Then
                strTempStr = CStr(dvItemToBind("Telephone1"))
                If Len(strTempStr) > 15 Then
                    strTempStr = Left$(strTempStr, 15) & "..."
                End If
                Phone.Text = strTempStr
            End If
            If IsDBNull(dvItemToBind("EmailAddress1")) = False Then
                strTempStr = CStr(dvItemToBind("EmailAddress1"))
                If Len(strTempStr) > 25 Then
                    strTempStr = Left$(strTempStr, 25) & "..."
                End If
                Email.Text = strTempStr
                Email.NavigateUrl = "mailto:" & CStr(dvItemToBind("EmailAddress1"))
            End If

            'Instantiate our Security Profile Object.
            objSecurityChk = New SecurityProfile
            'Set the user ID from the current user's details
            objSecurityChk.ConnectionString = strConnect
            objSecurityChk.UserID = objUserDetails.UserID

            'Instantiate our Security Information object.
            objSecurity = New SecurityCheck
            objSecurity.UserID = objUserDetails.UserID

            'Administrator can see everything
            If objSecurity.IsAdministrator = False Then

                'See what group the user belongs in
                If hdnParentID.Value <> "" Then

                    'If user belongs to the group parent owner is in
                    If objSecurityChk.UserInSecurityGroup(DetermineParentGroupID) = True Then

                        'Check if user has permission to view private information
                        If objSecurityChk.CanViewPrivate = False Then
                            ' Whether the user is inside the owning group without CanViewPrivate
                            ' or outside it, only rows flagged private are masked. The mail link
                            ' is cleared along with the text.
                            If blnIsPrivate = True Then
                                Address.Text = "Private"
                                Phone.Text = "Private"
                                Email.Text = "Private"
                                Email.NavigateUrl = ""
                            End If
                        End If
                    Else 'If not, this user can't view this record

                        'Flag it as private if not already flagged
                        If blnIsPrivate = True Then
                            Address.Text = "Private"
                            Phone.Text = "Private"
                            Email.Text = "Private"
                            Email.NavigateUrl = ""
                        End If
                    End If
                Else 'If Region is being viewd from Global Search page

                    'Determine if user is assigned to a group
                    If objSecurityChk.UserHasSecurityGroup() = "" Then
                        Response.Redirect("Denied.aspx")
                        Exit Sub
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the owning group of the parent named by hdnParentID and hdnParentTypeID. It returns
    ''' 0 when the type is non-numeric or not one of the three handled types. For a handled type,
    ''' hdnParentID must be a valid GUID.
    ''' </summary>
    Function DetermineParentGroupID() As Integer
        Dim intSG As Integer
        Dim objOD As OrganizationDetails
        Dim objCD As ContactDetails
        Dim objVD As VenueDetails

        If IsNumeric(hdnParentTypeID.Value) Then

            Select Case CInt(hdnParentTypeID.Value)
                Case ParentType.Organization
                    objOD = New OrganizationDetails
                    objOD.ConnectionString = strConnect
                    objOD.OrganizationID = New Guid(hdnParentID.Value)
                    objOD.Get_OrganizationDetails(1)
                    intSG = objOD.OwningGroupID
                Case ParentType.Contact
                    objCD = New ContactDetails
                    objCD.ConnectionString = strConnect
                    objCD.ContactID = New Guid(hdnParentID.Value)
                    objCD.Get_ContactDetails()
                    intSG = objCD.OwningGroupID
                Case ParentType.OrgRegion
                    objVD = New VenueDetails
                    objVD.ConnectionString = strConnect
                    objVD.VenueID = New Guid(hdnParentID.Value)
                    objVD.GetVenueDetails()
                    intSG = objVD.OwningGroupID
            End Select
        End If
        Return (intSG)
    End Function

End Class
