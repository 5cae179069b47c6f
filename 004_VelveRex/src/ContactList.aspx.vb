Option Compare Text

Imports System.Data.SqlClient

Imports AlreRen.VelveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

''' <summary>
''' Lists contacts a page at a time through the sp_Get_Contacts_By_Page stored procedure, optionally
''' narrowed by posted search values, an organization or a last-name prefix. On postback it first
''' applies archive/remove and invitation actions to the rows checked in the grid, then rebinds.
''' Paging and sort state travel between requests in hidden inputs and txtPageNum, because the
''' class-level fields below only live for one request.
''' </summary>
Public Class ContactList : Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' A non-empty value on postback makes Page_Load call InviteSelectedContacts. It must hold a
    ''' GUID string, because SaveCorrespondence and SaveInvitation parse it with New Guid. It is
    ''' cleared once the invitations are saved.
    ''' </summary>
    Protected WithEvents hdnFunction As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFunctionID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the signed sort column: positive means ascending and negative means descending.
    ''' Show_Contacts_ByPage rewrites it on every bind.
    ''' </summary>
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The page count is written at the end of Page_Load and read back on the next postback to cap
    ''' the requested page number.
    ''' </summary>
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A paging step set on the client and added to the number in txtPageNum. Page_Load resets it
    ''' to "0" after every load.
    ''' </summary>
    Protected WithEvents hdnDir As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' When non-empty, the list is limited to this organization's contacts, and checked rows are
    ''' removed from the organization rather than archived.
    ''' </summary>
    Protected WithEvents hdnOrganizationID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnContactIDs As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAFilter As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A value of 1 on postback triggers MarkAsDelete, which sets it back to "0".
    ''' </summary>
    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' These search values are re-read from the posted form by Get_SearchCriteria and shape the
    ''' WHERE clause built there.
    ''' </summary>
    Protected WithEvents hdnKeywords As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnUsing As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSearchWithin As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDateField As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnEDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCategory1 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCategory2 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtPageNum As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents chkShowArchive As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents lblShowArchive As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents dgContacts As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSysMsg As System.Web.UI.WebControls.Label
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Table1 As System.Web.UI.HtmlControls.HtmlTable

    ''' <summary>
    ''' One settings instance per page object. The field initializers below read Region,
    ''' ConnectionString and CRMPageSize from it at construction, so it must stay declared above
    ''' them.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.VelveRex.Library.GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' A shared scratch buffer. Every query method overwrites it just before executing, so its
    ''' value only matters between that assignment and the execute call that follows.
    ''' </summary>
    Dim strSQL As String
    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Set from the TotalRecords output parameter in Show_Contacts_ByPage, then used by Page_Load
    ''' to compute the page count.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer
    ''' <summary>
    ''' Set by Show_Contacts_ByPage before the grid is bound, so Bound_Contacts can decide for each
    ''' row whether to show the search-history icon.
    ''' </summary>
    Dim blnDoSearch As Boolean = False
    Protected WithEvents Button1 As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Text1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Button2 As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Declared without a type, so UserID is resolved at run time. Within this class it is passed
    ''' to SecurityCheck.RunCheck and later read for UserID when records are saved and when
    ''' administrator rights are checked.
    ''' </summary>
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
        Dim intSortBy As Integer


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Stop intCRMPageSize from being a crazy value by limiting it to between
        ' == MINIMUM OF 1
        ' == MAXIMUM OF 200
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If intCRMPageSize < 1 Then
            ' Values below 1 become 10, not 1. For example, a configured size of 0 gives pages of
            ' 10 rows.
            intCRMPageSize = 10
        End If
        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        Dim oSecurity As New SecurityCheck                  'Define new Security Class
        If Not oSecurity.RunCheck(objUserDetails) Then      'Execute the 'RunCheck' function of the Security Class
            ' Response.Redirect ends the current response, so nothing further in Page_Load runs
            ' for a user who fails the check.
            Response.Redirect("Denied.aspx?ErrorID=1001")   'Send User away with a message
        End If

        If Not Page.IsPostBack Then
            ' On the first request, sort, organization and last-name filter come from the query
            ' string. They are copied into hidden inputs so later postbacks keep them without the
            ' query string.
            If IsNumeric(Request.QueryString("SortBy")) Then hdnSortBy.Value = Request.QueryString("SortBy")
            If Request.QueryString("OrganizationID") <> "" Then hdnOrganizationID.Value = Request.QueryString("OrganizationID")
            If Request.QueryString("AFilter") <> "" Then hdnAFilter.Value = Request.QueryString("AFilter")
            If hdnSortBy.Value = "" Then
                ' With no sort given, the list is ordered by column 1, ascending.
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If
            Show_Contacts_ByPage(intSortBy)
        Else
            ' The delete and invite actions run before Show_Contacts_ByPage rebinds the grid. They
            ' read checkbox states from the rows rebuilt from the posted page, and rebinding first
            ' would replace those selections with freshly bound rows.
            If IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) = 1 Then MarkAsDelete()
            End If

            If hdnFunctionID.Value <> "" Then InviteSelectedContacts()

            ' CInt on hdnSortBy and hdnMaxPages assumes both were filled by the previous response;
            ' an empty value would throw here.
            intSortBy = CInt(hdnSortBy.Value)
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(txtPageNum.Value) Then intPageNum = CInt(txtPageNum.Value)
            If IsNumeric(hdnDir.Value) Then intDirection = CInt(hdnDir.Value)
            ' The step is applied and then clamped to 1..intMaxPages. For example, page 3 with a
            ' step of -1 gives 2, and Next on the last page (5 of 5) gives 6, which is capped back
            ' to 5.
            intPageNum = intPageNum + intDirection

            'Stops Page going below first page
            If intPageNum < 1 Then intPageNum = 1
            'Stops Page going beyond last page
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            Show_Contacts_ByPage(intSortBy)
        End If

        lblPageNum.Text = intPageNum.ToString
        ' Math.Ceiling returns a Double that is converted implicitly to Integer. For example, 45
        ' records at 10 per page gives 4.5, which rounds up to 5 pages; exactly 40 records gives
        ' 4.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)

        If intTotalRecords = 0 Then
            ' Zero records would otherwise give 0 pages. Forcing 1 keeps the display at "1 of 1"
            ' and stops the next postback's clamp from setting the page to 0.
            intMaxPages = 1
        End If

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' Cleared so that a postback raised by anything other than the pager buttons does not move
        ' the page again.
        hdnDir.Value = "0"

        ' Runs after all labels and hidden values above have been set, so bound expressions see
        ' the final values.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Returns the OrganizationID of the first row whose Name1 or Name2 equals the given name, or
    ''' "" when nothing matches. Single quotes in the name are doubled so it stays inside the SQL
    ''' string literal. If several organizations share the name, whichever row the reader returns
    ''' first wins.
    ''' </summary>
    Public Function GetOrganizationID(ByVal OrganizationName As String) As String
        Dim objRead As SqlDataReader
        Dim objSQLDB As SqlDatabase
        Dim strReturn As String = ""

        strSQL = "Select OrganizationID From tbl_VCRMOrganization  Where Name1 = '" & Replace(OrganizationName, "'", "''") & "' Or Name2 = '" & Replace(OrganizationName, "'", "''") & "'"

        objSQLDB = New SqlDatabase(strConnect)
        objRead = CType(objSQLDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If objRead.Read Then
            strReturn = objRead("OrganizationID").ToString
        End If
        objRead.Close()
        objRead = Nothing
        Return strReturn

    End Function

    ''' <summary>
    ''' Compares the given name to FirstName and LastName joined by single spaces, with MiddleName
    ''' between them when blnMiddleName is True. Returns the first match's ContactID, or "" when
    ''' none matches. For example, "John Paul Smith" with True matches FirstName John, MiddleName
    ''' Paul and LastName Smith.
    ''' </summary>
    Public Function GetContactID(ByVal blnMiddleName As Boolean, ByVal FullName As String) As String
        Dim objRead As SqlDataReader
        Dim objSQLDB As SqlDatabase
        Dim strReturn As String = ""

        If blnMiddleName Then
            strSQL = "Select ContactID From tbl_VCRMContact Where Convert(NVARCHAR(300), FirstName + ' ' + MiddleName + ' ' + LastName) = '" & Replace(FullName, "'", "''") & "'"
        Else
            strSQL = "Select ContactID From tbl_VCRMContact Where Convert(NVARCHAR(300), FirstName + ' ' + LastName) = '" & Replace(FullName, "'", "''") & "'"
        End If

        objSQLDB = New SqlDatabase(strConnect)
        objRead = CType(objSQLDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If objRead.Read Then
            strReturn = objRead("ContactID").ToString
        End If
        objRead.Close()
        objRead = Nothing
        Return strReturn

    End Function

    ''' <summary>
    ''' Returns the ID of the contact's address flagged IsMailingAddress = 1, or "" when there is no
    ''' such address, including when strContactID is "".
    ''' </summary>
    Public Function GetAddressID(ByVal strContactID As String) As String
        Dim objRead As SqlDataReader
        Dim objSQLDB As SqlDatabase
        Dim strReturn As String = ""

        strSQL = "Select AddressID From tbl_VCRMAddresses  Where ParentID = '" & Replace(strContactID, "'", "''") & "' And IsMailingAddress = 1"
        objSQLDB = New SqlDatabase(strConnect)
        objRead = CType(objSQLDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If objRead.Read Then
            strReturn = objRead("AddressID").ToString
        End If
        objRead.Close()
        objRead = Nothing
        Return strReturn

    End Function

    ''' <summary>
    ''' For each checked grid row, creates a correspondence record and then an invitation tied to
    ''' it, both for the function in hdnFunctionID. The two saves must stay in this order, because
    ''' the invitation needs the CorrespondenceID that SaveCorrespondence returns.
    ''' </summary>
    Public Sub InviteSelectedContacts()
        Dim objDGItem As DataGridItem
        Dim lblFullName As Label
        Dim chkInvite As CheckBox
        Dim lblOrganization As Label
        Dim intI As Integer = 0
        Dim strContactID As String
        Dim strOrganizationID As String
        Dim strCorrespondenceID As String
        Dim strAddressID As String
        Dim str_array() As String
        Dim strFullName As String


        ' intI advances with the loop, so Items(intI) is always the row the loop is currently on.
        For Each objDGItem In dgContacts.Items
            chkInvite = CType(dgContacts.Items(intI).FindControl("chkInvite"), CheckBox)
            lblFullName = CType(dgContacts.Items(intI).FindControl("lblFullName"), Label)
            lblOrganization = CType(dgContacts.Items(intI).FindControl("lblOrganization"), Label)

            If chkInvite.Checked Then
                ' The grid shows names as "Last, Given names", so the label must contain a comma.
                ' For example, "Smith, John Paul" splits into "Smith" and " John Paul", which
                ' become "John Paul Smith".
                str_array = Split(lblFullName.Text, ",")
                strFullName = Trim(str_array(1)) & " " & Trim(str_array(0))

                If lblOrganization.Text <> "" Then
                    strOrganizationID = GetOrganizationID(lblOrganization.Text)
                Else
                    strOrganizationID = ""
                End If

                ' More than one word in the given-name part (UBound > 0, as with "John Paul")
                ' selects the lookup that includes MiddleName.
                If UBound(Split(Trim(str_array(1)), " ")) > 0 Then
                    strContactID = GetContactID(True, strFullName)
                Else
                    strContactID = GetContactID(False, strFullName)
                End If

                ' When no contact matched, strContactID is "". The address lookup then returns "",
                ' and the saved records are left without a contact or address ID.
                strAddressID = GetAddressID(strContactID)
                strCorrespondenceID = SaveCorrespondence(strFullName, strContactID, strOrganizationID)
                SaveInvitation(strCorrespondenceID, strAddressID, strOrganizationID)

            End If
            intI = intI + 1
        Next
        ' Clearing hdnFunctionID stops the next postback from sending the same invitations again.
        hdnFunction.Value = ""
        hdnFunctionID.Value = ""
    End Sub

    ''' <summary>
    ''' Builds and saves a correspondence record for one invitee and returns its CorrespondenceID as
    ''' a string. ContactID and OrganizationID are left unset when their strings are empty.
    ''' Non-empty ID strings and hdnFunctionID must be in GUID format, or New Guid throws
    ''' FormatException. When the function is not found, the subject is just "Invitation - ".
    ''' </summary>
    Public Function SaveCorrespondence(ByVal strFullName As String, ByVal strContactID As String, ByVal strOrganizationID As String) As String
        Dim objCorrespondenceDetails As New AlreRen.VelveRex.Library.CorrespondenceDetails

        Dim strHolder As String

        objCorrespondenceDetails.ConnectionString = strConnect
        If strContactID <> "" Then
            objCorrespondenceDetails.ContactID = (New System.Guid(strContactID))

        End If
        If strOrganizationID <> "" Then
            objCorrespondenceDetails.OrganizationID = (New System.Guid(strOrganizationID))
        End If

        objCorrespondenceDetails.ParentID = (New System.Guid(hdnFunctionID.Value))
        objCorrespondenceDetails.CorrespondenceTypeID = 1  'Invitation
        objCorrespondenceDetails.PerformedOn = Date.Now

        objCorrespondenceDetails.CreatedBy = objUserDetails.UserID
        objCorrespondenceDetails.LastUpdatedBy = objUserDetails.UserID
        objCorrespondenceDetails.DateEntered = Date.Now
        objCorrespondenceDetails.LastUpdated = Date.Now

        objCorrespondenceDetails.MailTo = strFullName

        objCorrespondenceDetails.Subject = "Invitation - " & GetFunctionName(hdnFunctionID.Value)
        objCorrespondenceDetails.SetCorrepondenceDetails()
        ' The ID is read only after SetCorrepondenceDetails, so the returned value is whatever
        ' that call leaves in the object.
        strHolder = objCorrespondenceDetails.CorrespondenceID.ToString
        Return strHolder


    End Function

    ''' <summary>
    ''' Saves one invitation that links the correspondence and the function, plus the mailing
    ''' address and organization when their strings are non-empty. A new invitation starts with
    ''' Replied False, Attendance 0, an empty AttendingWith and InvitationSent set to the current
    ''' time.
    ''' </summary>
    Public Sub SaveInvitation(ByVal strCorrespondenceID As String, ByVal strAddressID As String, ByVal strOrganizationID As String)
        Dim objInvitationDetails As New AlreRen.VelveRex.Library.InvitationDetails

        objInvitationDetails.ConnectionString = strConnect
        objInvitationDetails.CorrespondenceID = (New System.Guid(strCorrespondenceID))
        objInvitationDetails.FunctionID = (New System.Guid(hdnFunctionID.Value))
        If strAddressID <> "" Then
            objInvitationDetails.AddressID = (New System.Guid(strAddressID))
        End If
        If strOrganizationID <> "" Then
            objInvitationDetails.OrganizationID = (New System.Guid(strOrganizationID))
        End If

        objInvitationDetails.UseSalutation = True
        objInvitationDetails.UsePostnominals = False
        objInvitationDetails.UseTitle = True
        objInvitationDetails.InvitationSent = Date.Now
        objInvitationDetails.Replied = False
        objInvitationDetails.Attendance = 0
        objInvitationDetails.AttendingWith = ""

        objInvitationDetails.CreatedBy = objUserDetails.UserID
        objInvitationDetails.LastUpdatedBy = objUserDetails.UserID

        objInvitationDetails.SetInvitationDetails()

    End Sub

    ''' <summary>
    ''' Returns FunctionName for the given FunctionID, or "" when no row matches; the subject line
    ''' in SaveCorrespondence depends on this.
    ''' </summary>
    Public Function GetFunctionName(ByVal FunctionID As String) As String
        Dim objRead As SqlDataReader
        Dim objSQLDB As SqlDatabase
        Dim strReturn As String = ""

        strSQL = "Select FunctionName From tbl_VCRMFunction  Where FunctionID = '" & Replace(FunctionID, "'", "''") & "'"
        objSQLDB = New SqlDatabase(strConnect)
        objRead = CType(objSQLDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If objRead.Read Then
            strReturn = objRead("FunctionName").ToString
        End If
        objRead.Close()
        objRead = Nothing
        Return strReturn

    End Function

    ''' <summary>
    ''' Applies the delete check boxes of the rows currently in the grid. With an organization in
    ''' hdnOrganizationID, each checked row runs sp_DeleteContactFromOrganization and unchecked rows
    ''' are left alone. Without one, every row on the page is written: checked sets ToBeDeleted = 1
    ''' and unchecked sets it to 0, so clearing a box un-archives that contact.
    ''' </summary>
    Public Sub MarkAsDelete()
        Dim objDGItem As DataGridItem
        Dim intI As Integer = 0
        Dim sqlDB As New SqlDatabase(strConnect)
        Dim sqlCMD As DbCommand
        Dim intReturn As Integer

        For Each objDGItem In dgContacts.Items
            Dim chkDelete As CheckBox
            Dim hdnContactID As HtmlControls.HtmlInputHidden

            chkDelete = CType(dgContacts.Items(intI).FindControl("chkDelete"), CheckBox)
            ' This per-row hidden value is the ContactID written by Bound_Contacts; New Guid needs
            ' it in GUID format.
            hdnContactID = CType(dgContacts.Items(intI).FindControl("hdnContactID"), HtmlControls.HtmlInputHidden)

            If hdnOrganizationID.Value <> "" Then

                If chkDelete.Checked Then
                    sqlCMD = sqlDB.GetStoredProcCommand("sp_DeleteContactFromOrganization")
                    sqlDB.AddInParameter(sqlCMD, "ContactID", SqlDbType.UniqueIdentifier, (New System.Guid(hdnContactID.Value)))
                    sqlDB.AddInParameter(sqlCMD, "OrganizationID", SqlDbType.UniqueIdentifier, (New System.Guid(hdnOrganizationID.Value)))
                    intReturn = sqlDB.ExecuteNonQuery(sqlCMD)
                End If
            Else

                If chkDelete.Checked Then
                    strSQL = "Update tbl_VCRMContact Set ToBeDeleted = 1 Where ContactID = '" & Replace(hdnContactID.Value, "'", "''") & "'"
                Else
                    strSQL = "Update tbl_VCRMContact Set ToBeDeleted = 0 Where ContactID = '" & Replace(hdnContactID.Value, "'", "''") & "'"
                End If
                intReturn = sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
            End If
            intI = intI + 1
        Next

        ' Reset so that a later postback does not repeat the delete pass.
        hdnDelete.Value = "0"
    End Sub

    ''' <summary>
    ''' Builds a SQL WHERE clause from the search values, or returns "" when hdnUsing is not
    ''' numeric, which Show_Contacts_ByPage treats as no search. Conditions are added in a fixed
    ''' order: date range, primary category, secondary category, then either keywords or
    ''' AddressNumber = 1. The first condition starts with " Where " and each later one is joined
    ''' with And.
    ''' </summary>
    Public Function Get_SearchCriteria() As String

        Dim searchCriteria As String

        searchCriteria = ""

        Dim oDateFormat As New AlreRen.VelveRex.Library.DateFormatTools
        oDateFormat.Region = intRegion

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'When paging the post data is lost, so we need to re-populate it, and we check if 
        'the TotalBytes is 0 because we dont want to use it if we haven't done a search.
        'This assumes we havent done a search if all post data is 0 - Hence the brackets at the end.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Request.TotalBytes <> 0 Then
            hdnKeywords.Value = Request.Form("hdnKeywords")
            hdnUsing.Value = Request.Form("hdnUsing")
            hdnSearchWithin.Value = Request.Form("hdnSearchWithin")
            hdnDateField.Value = Request.Form("hdnDateField")
            hdnSDate.Value = Request.Form("hdnSDate")
            hdnEDate.Value = Request.Form("hdnEDate")
            hdnCategory1.Value = Request.Form("hdnCategory1")
            hdnCategory2.Value = Request.Form("hdnCategory2")
        End If

        If IsNumeric(hdnUsing.Value) Then   'If an option is selected.

            ' Date filtering only happens for a positive hdnDateField. That value selects which
            ' date column to test, through the tbl_VCRMSearchableFields row with FieldTypeID 2 and
            ' a matching SearchWithinID; if no row matches, no date condition is added.
            If IsNumeric(hdnDateField.Value) AndAlso CInt(hdnDateField.Value) > 0 Then

                Dim objRead1 As SqlDataReader
                Dim objSQLDB1 As SqlDatabase

                'Builds the relevant SearchWithin datefield, ie, Created On
                strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID = 2 " & _
                    " AND SearchWithinID = " & CInt(hdnDateField.Value) & " Order By SearchWithinID"

                objSQLDB1 = New SqlDatabase(strConnect)
                objRead1 = CType(objSQLDB1.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

                If objRead1.Read Then

                    ' DateDiff(d, start, field) >= 0 keeps rows on or after the start day, and
                    ' DateDiff(d, end, field) <= 0 keeps rows on or before the end day, so both
                    ' limits are inclusive. Each entered date is first passed through
                    ' CorrectFormat for intRegion.
                    If hdnSDate.Value <> "" And hdnEDate.Value <> "" Then

                        searchCriteria = " Where (DateDiff(d, '" & Replace(oDateFormat.CorrectFormat(hdnSDate.Value), "'", "''") & "', " & _
                        objRead1("FieldName") & ") >=0 And DateDiff(d, '" & Replace(oDateFormat.CorrectFormat(hdnEDate.Value), "'", "''") & "', " & _
                        objRead1("FieldName") & ") <=0 ) "

                    ElseIf hdnSDate.Value <> "" Then

                        searchCriteria = " Where (DateDiff(d, '" & Replace(oDateFormat.CorrectFormat(hdnSDate.Value), "'", "''") & "', " & _
                        objRead1("FieldName") & ") >=0) "

                    ElseIf hdnEDate.Value <> "" Then

                        searchCriteria = " Where (DateDiff(d, '" & Replace(oDateFormat.CorrectFormat(hdnEDate.Value), "'", "''") & "', " & _
                        objRead1("FieldName") & ") <=0 ) "

                    End If

                End If

                objRead1.Close()
                objRead1 = Nothing
            End If

            ' Category1
            If IsNumeric(hdnCategory1.Value) Then
                If searchCriteria <> "" Then
                    searchCriteria = searchCriteria & " And tbl_VCRMContactCategory.PrimaryCategoryID = " & CInt(hdnCategory1.Value)
                Else
                    searchCriteria = " Where tbl_VCRMContactCategory.PrimaryCategoryID = " & CInt(hdnCategory1.Value)
                End If
            End If

            ' Category2
            If IsNumeric(hdnCategory2.Value) Then
                If searchCriteria <> "" Then
                    searchCriteria = searchCriteria & " And tbl_VCRMContactCategory.SecondaryCategoryID = " & CInt(hdnCategory2.Value)
                Else
                    searchCriteria = " Where tbl_VCRMContactCategory.SecondaryCategoryID = " & CInt(hdnCategory2.Value)
                End If
            End If

            ' With keywords, no AddressNumber = 1 restriction is added, so a contact can appear
            ' once per address. Bound_Contacts then bolds the first-address row and hides the
            ' delete box on the others.
            If hdnKeywords.Value <> "" Then

                If searchCriteria <> "" Then searchCriteria = searchCriteria & "And " & GetKeywords(hdnKeywords.Value)
                If searchCriteria = "" Then searchCriteria = " Where " & GetKeywords(hdnKeywords.Value)

            ElseIf searchCriteria <> "" Then

                searchCriteria = searchCriteria & " And AddressNumber = 1"
            Else

                searchCriteria = " Where AddressNumber = 1"

            End If

        End If

        Return searchCriteria

    End Function

    ''' <summary>
    ''' Turns keywords into a parenthesized OR list of LIKE tests over the text fields listed in
    ''' tbl_VCRMSearchableFields with FieldTypeID 1. hdnUsing 0 matches any single word anywhere in
    ''' a field; other values match the whole keyword text as one pattern. hdnSearchWithin 0 tests
    ''' every listed field; otherwise only fields whose SearchWithinID equals it are tested. Both
    ''' values must be numeric, or CInt throws.
    ''' </summary>
    Public Function GetKeywords(ByVal Keywords As String) As String
        Dim strCriteria As String
        Dim strUsing As String = hdnUsing.Value
        Dim strSearchWithin As String = hdnSearchWithin.Value
        Dim intWithinID As Integer
        Dim intFieldType As Integer
        Dim intIDCount As Integer
        Dim intCurrentOrder As Integer

        Dim intKeywordCount As Integer = 0
        Dim strInputSing As String = Replace(Keywords, "'", "''")
        Dim str_array() As String = Split(strInputSing, " ")
        Dim dsSearchables As DataSet
        Dim i As Integer = 0
        Dim h As Integer
        Dim intSearchableCount As Integer
        Dim intLastOrder As Integer = 1
        Dim strFirstPart As String
        Dim strSearchAdd As String

        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID = 1 ORDER BY SearchWithinID"
        Dim objSQLDB As New SqlDatabase(strConnect)

        'Fills Searchables table
        dsSearchables = objSQLDB.ExecuteDataSet(CommandType.Text, strSQL)
        intIDCount = dsSearchables.Tables(0).Rows.Count
        ' UBound gives the last index, not the count. For example, "red car" gives 1, so the loops
        ' run h = 0 To 1.
        intKeywordCount = UBound(str_array)
        intCurrentOrder = 1

        If intIDCount > 0 Then
            If CInt(strUsing) = 0 Then                             'If Searching using 'All'
                If CInt(strSearchWithin) = 0 Then                  'If using 'All'
                    ' For example, with fields F1 and F2 and the keywords "red car", this builds
                    ' F1 Like '%red%' Or F1 Like '%car%' Or F2 Like '%red%' Or F2 Like '%car%'.
                    For i = 0 To intIDCount - 1
                        strSearchAdd = dsSearchables.Tables(0).Rows(i).Item("FieldName")

                        For h = 0 To intKeywordCount
                            strCriteria = strCriteria & strSearchAdd & " Like '%" & str_array(h) & "%' "
                            If h <> intKeywordCount And intKeywordCount <> 0 Then
                                strCriteria = strCriteria & " Or "
                            End If
                        Next
                        If i < intIDCount - 1 Then
                            strCriteria = strCriteria & " Or "
                        End If

                    Next

                Else

                    strFirstPart = ""
                    ' Only the text before the first "/" supplies the words for the selected
                    ' fields in the branch below. Empty words left by repeated spaces are skipped
                    ' there.
                    Dim str_input() As String = Split(strInputSing, "/")
                    str_array = Split(str_input(0), " ")
                    intKeywordCount = UBound(str_array)

                    For i = 0 To intIDCount - 1
                        intWithinID = dsSearchables.Tables(0).Rows(i).Item("SearchWithinID")
                        strSearchAdd = dsSearchables.Tables(0).Rows(i).Item("FieldName")
                        intCurrentOrder = dsSearchables.Tables(0).Rows(i).Item("SearchOrder")
                        intFieldType = dsSearchables.Tables(0).Rows(i).Item("FieldTypeID")

                        If intFieldType = 3 Then
                            If CInt(strSearchWithin) = intWithinID Then
                                If intCurrentOrder <> intLastOrder Then
                                    strFirstPart = strFirstPart & ") AND"
                                    If str_input.Length > 0 Then
                                        str_array = Split(str_input(1), " ")
                                        intKeywordCount = UBound(str_array)
                                    End If
                                End If
                                For h = 0 To intKeywordCount

                                    If str_array(h) <> "" Then
                                        If strFirstPart = "" Then

                                            strFirstPart = strSearchAdd & " Like '%" & str_array(h) & "%' "

                                        ElseIf String.Compare(Right(strFirstPart, 3), "AND", False) = 0 Then
                                            strFirstPart = strFirstPart & " (" & strSearchAdd & " Like '%" & str_array(h) & "%' "
                                        Else
                                            strFirstPart = strFirstPart & " Or " & strSearchAdd & " Like '%" & str_array(h) & "%' "
                                        End If
                                    End If

                                Next

                                intLastOrder = intCurrentOrder
                            End If
                        Else
                            ' Each listed field whose SearchWithinID equals the selection adds one
                            ' LIKE test per non-empty word, all joined with Or.
                            If CInt(strSearchWithin) = intWithinID Then
                                For h = 0 To intKeywordCount

                                    If str_array(h) <> "" Then

                                        If strFirstPart = "" Then
                                            strFirstPart = strSearchAdd & " Like '%" & str_array(h) & "%' "
                                        Else
                                            strFirstPart = strFirstPart & " Or " & strSearchAdd & " Like '%" & str_array(h) & "%' "
                                        End If
                                    End If

                                Next

                            End If
                        End If

                    Next

                    strCriteria = strCriteria & strFirstPart

                End If

            Else                                                    'Searching Exact Phrase

                If CInt(strSearchWithin) = 0 Then                  'Searching using 'All'
                    For i = 0 To intIDCount - 1

                        strSearchAdd = dsSearchables.Tables(0).Rows(i).Item("FieldName")
                        ' For an exact phrase no % wildcards are added, so the field must match
                        ' the whole keyword text as a LIKE pattern. Any % or _ typed in the
                        ' keywords still acts as a LIKE wildcard.
                        strCriteria = strCriteria & strSearchAdd & " LIKE '" & strInputSing & "' "
                        If i < intIDCount - 1 Then
                            strCriteria = strCriteria & " Or "
                        End If

                    Next
                Else

                    Dim strSecondPart As String = ""

                    For i = 0 To intIDCount - 1
                        intWithinID = dsSearchables.Tables(0).Rows(i).Item("SearchWithinID")
                        strSearchAdd = dsSearchables.Tables(0).Rows(i).Item("FieldName")

                        If CInt(strSearchWithin) = intWithinID Then

                            If strSecondPart = "" Then
                                strSecondPart = strSearchAdd & " LIKE '" & strInputSing & "' "
                            Else
                                strSecondPart = strSecondPart & " Or " & strSearchAdd & " LIKE '" & strInputSing & "' "
                            End If

                        End If

                    Next
                    strCriteria = strCriteria & strSecondPart
                End If
            End If

        End If

        dsSearchables = Nothing

        ' When nothing was built, for example because no searchable fields exist or none matches
        ' hdnSearchWithin, "1=0" makes the search return no rows rather than leaving empty
        ' brackets in the SQL.
        If strCriteria = "" Then strCriteria = "1=0"
        strCriteria = "(" & strCriteria & ") "

        Return strCriteria

    End Function


    ''' <summary>
    ''' Combines the search criteria with security and filter conditions and passes them, along with
    ''' sort and paging values, to sp_Get_Contacts_By_Page. It binds the first result table to
    ''' dgContacts, stores the total count in intTotalRecords and rebuilds the sortable column
    ''' headers. intPageNum and intCRMPageSize must already be set, as Page_Load does before calling
    ''' it.
    ''' </summary>
    Public Sub Show_Contacts_ByPage(ByVal SortBy As Integer)
        Dim intCounter As Integer
        Dim intCounter1 As Integer

        Dim strCriteria As String = ""
        Dim dsResults As DataSet
        Dim objSQLDB As SqlDatabase
        Dim sqlCMD As DbCommand

        'Gets the requried search criteria
        strCriteria = Get_SearchCriteria()

        objSQLDB = New SqlDatabase(strConnect)
        sqlCMD = objSQLDB.GetStoredProcCommand("sp_Get_Contacts_By_Page")

        'NoSearchDone
        If strCriteria = "" Then
            objSQLDB.AddInParameter(sqlCMD, "Search", SqlDbType.Bit, False)
            ' With no search, the list shows contacts with a first name, using each contact's
            ' first address and first organization. When an organization is selected, the
            ' first-organization test is replaced by that organization's ID.
            strCriteria = " Where FirstName <> '' And AddressNumber = 1 AND OrganizationNumber = 1"
            If hdnOrganizationID.Value <> "" Then
                strCriteria = " Where FirstName <> '' And AddressNumber = 1  AND tbl_VCRMContactOrganization.OrganizationID = '" & _
                            Replace(hdnOrganizationID.Value, "'", "''") & "'"
            End If
            blnDoSearch = False
            'Change column width of empty column to illustrate different column usage
            dgContacts.Columns(0).HeaderStyle.Width = System.Web.UI.WebControls.Unit.Pixel(30)
        Else
            objSQLDB.AddInParameter(sqlCMD, "Search", SqlDbType.Bit, True)
            blnDoSearch = True
            'Change column width of empty column to illustrate different column usage
            dgContacts.Columns(0).HeaderStyle.Width = System.Web.UI.WebControls.Unit.Pixel(50)
        End If

        ' Non-administrators never see archived contacts or the archive column. Administrators
        ' viewing an organization see all of its contacts, and the column becomes Remove, handled
        ' by the organization branch of MarkAsDelete. Otherwise, archived rows and the Archive
        ' column appear only when chkShowArchive is checked.
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.UserID = objUserDetails.UserID
        If Not oSecurityCheck.IsAdministrator Then
            ' Joined with " And", which relies on strCriteria already starting with a Where
            ' clause; both the default criteria and the search criteria do at this point.
            strCriteria = strCriteria & " And tbl_VCRMContact.ToBeDeleted <> 1"
            chkShowArchive.Visible = False
            lblShowArchive.Visible = False
            dgContacts.Columns(6).Visible = False  'Archive Column Operator does not want to see based on security
        Else
            If hdnOrganizationID.Value <> "" Then
                chkShowArchive.Visible = False
                lblShowArchive.Visible = False
                dgContacts.Columns(6).HeaderText = "<a href=""javascript:CmdDelete();"" style=""text-decoration:none"">Remove</a>"
            Else
                If chkShowArchive.Checked = False Then
                    strCriteria = strCriteria & " And tbl_VCRMContact.ToBeDeleted <> 1"
                    dgContacts.Columns(6).Visible = False
                Else
                    dgContacts.Columns(6).Visible = True
                End If
                dgContacts.Columns(6).HeaderText = "<a href=""javascript:CmdDelete();"" style=""text-decoration:none"">Archive</a>"
            End If
        End If


        If hdnAFilter.Value <> "" Then
            ' Applies a last-name prefix match; for example, "S" gives LastName LIKE 'S%'.
            strCriteria = strCriteria & " AND LastName LIKE '" & Replace(hdnAFilter.Value, "'", "''") & "%'"
        End If

        'Adds the parameters to the query
        objSQLDB.AddInParameter(sqlCMD, "ReqCriteria", SqlDbType.NVarChar, strCriteria)
        ' The sign of SortBy carries the direction. For example, -2 passes SortBy 2 with SortOrder
        ' -1, and 3 passes SortBy 3 with SortOrder 1. A value of 0 would give SortOrder -1.
        objSQLDB.AddInParameter(sqlCMD, "SortBy", SqlDbType.Int, System.Math.Abs(SortBy))
        hdnSortBy.Value = CStr(SortBy)
        If SortBy < 1 Then
            objSQLDB.AddInParameter(sqlCMD, "SortOrder", SqlDbType.Int, -1)
        Else
            objSQLDB.AddInParameter(sqlCMD, "SortOrder", SqlDbType.Int, 1)
        End If
        objSQLDB.AddInParameter(sqlCMD, "CurrentPage", SqlDbType.Int, intPageNum)
        objSQLDB.AddInParameter(sqlCMD, "PageSize", SqlDbType.Int, intCRMPageSize)
        objSQLDB.AddOutParameter(sqlCMD, "TotalRecords", SqlDbType.Int, 4)

        'Fills the data set
        dsResults = objSQLDB.ExecuteDataSet(sqlCMD)
        ' The output value is read only after ExecuteDataSet has completed the command; Page_Load
        ' uses it to compute the page count.
        intTotalRecords = objSQLDB.GetParameterValue(sqlCMD, "TotalRecords")

        'Binds the data set to the datagrid, and then databinds
        dgContacts.DataSource = dsResults.Tables(0).DefaultView
        dgContacts.DataBind()
        If intTotalRecords = 0 Then
            ' With no rows, the page is reset to 1 so Page_Load shows "1 of 1" and stores 1 in
            ' txtPageNum.
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        'Checks if wants to sort by ascending or descending, and will add the correct images
        Dim strHeading(4) As String
        Dim intSortHelper(4) As Integer
        Dim strImage As String
        Dim strHeadings(6) As String
        Dim strImages(4) As String

        ' Works out the sort value each header link will post. The active column's link flips the
        ' sign (SortBy 2 gives CmdSort(-2), and -2 gives CmdSort(2)); every other column links to
        ' its own positive index for ascending order. Only indices 1 to 4 of these arrays are
        ' used.
        For intCounter = 1 To 4
            If intCounter = System.Math.Abs(SortBy) Then
                intSortHelper(intCounter) = SortBy * -1
                If SortBy < 1 Then
                    strImage = "<img src=""images/descending.gif"">"
                Else
                    strImage = "<img src=""images/ascending.gif"">"
                End If
            Else
                intSortHelper(intCounter) = intCounter
                strImage = ""
            End If
            strHeading(intCounter) = intSortHelper(intCounter)
            strImages(intCounter) = strImage
        Next

        strHeadings(1) = "Full Name"
        ' Titles for columns 2 to 4 come from the system labels held in GlobalSettings, so their
        ' wording is set there rather than here.
        strHeadings(2) = oVelveRexGlobalSettings.SysLabels.Item("SysLabel1")
        strHeadings(3) = oVelveRexGlobalSettings.SysLabels.Item("SysLabel30")
        strHeadings(4) = oVelveRexGlobalSettings.SysLabels.Item("SysLabel35")

        For intCounter1 = 1 To 4
            ' Each header becomes raw HTML: a link to the client-side CmdSort with the value
            ' computed above, followed by the direction image, if any.
            dgContacts.Columns(intCounter1).HeaderText = "<a  href=""javascript:CmdSort(" & strHeading(intCounter1) & ");"" style=""text-decoration:none""title=""Click to sort"">" & strHeadings(intCounter1) & "</a>&nbsp;" & strImages(intCounter1)
        Next


    End Sub


    ''' <summary>
    ''' Configures one grid row from its DataRowView. It sets client-side click, double-click and
    ''' context-menu handlers carrying the ContactID, the archive, lock and search icons, and the
    ''' name, organization, phone and email cells. The ItemType test skips header, footer and pager
    ''' rows.
    ''' </summary>
    Public Sub Bound_Contacts(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim strEmail As String
        Dim imgLock As System.Web.UI.WebControls.Image
        Dim imgSearch As System.Web.UI.WebControls.Image
        Dim chkDelete As CheckBox
        Dim hdnContactID As HtmlControls.HtmlInputHidden
        Dim bolMadeSearch As Boolean
        Dim hypEmail As System.Web.UI.WebControls.HyperLink
        Dim lblPhone As Label
        Dim lblFullName As Label
        Dim lblOrganization As Label

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvResult As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            lblPhone = CType(objArgs.Item.FindControl("lblPhone"), Label)
            lblFullName = CType(objArgs.Item.FindControl("lblFullname"), Label)
            lblOrganization = CType(objArgs.Item.FindControl("lblOrganization"), Label)

            hypEmail = CType(objArgs.Item.FindControl("hypEmail"), System.Web.UI.WebControls.HyperLink)

            hdnContactID = CType(objArgs.Item.FindControl("hdnContactID"), HtmlControls.HtmlInputHidden)
            chkDelete = CType(objArgs.Item.FindControl("chkDelete"), CheckBox)
            imgLock = CType(objArgs.Item.FindControl("imgLock"), System.Web.UI.WebControls.Image)
            imgSearch = CType(objArgs.Item.FindControl("imgSearch"), System.Web.UI.WebControls.Image)
            bolMadeSearch = False
            ' The row style is built up in steps. It starts as a default cursor; archived rows
            ' replace it with highlight colours; bold and italic are appended later. The
            ' replacement must therefore come before those appends.
            objArgs.Item.Attributes("style") = "cursor:default;"

            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this, '" & drvResult("ContactID").ToString & "', '" & drvResult("OrganizationID").ToString & "');"

            objArgs.Item.Attributes("title") = "Double Click To Edit Contact"
            objArgs.Item.Attributes("ondblclick") = "CmdEditContact('" & drvResult("ContactID").ToString & "');"

            ' blnDoSearch comes from Show_Contacts_ByPage. When it is set, each row runs one query
            ' through GetLastSearchDate to fill the icon's tooltip.
            If blnDoSearch Then

                imgSearch.Attributes("onmouseover") = "this.style.cursor='hand'"
                imgSearch.Attributes("onclick") = "CmdRecordSearchTime('" & drvResult("ContactID").ToString & "');"

                imgSearch.ImageUrl = "images/time.gif"
                imgSearch.ImageAlign = ImageAlign.AbsMiddle
                imgSearch.Visible = True
                imgSearch.AlternateText = GetLastSearchDate(drvResult("ContactID").ToString)

            End If

            If hdnOrganizationID.Value <> "" Then
                ' The context menu handler is attached only when the list is scoped to an
                ' organization.
                objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & drvResult("ContactID").ToString & "'); return false;"
            End If

            ' A null ToBeDeleted counts as not archived. Pre-checking the box matters because,
            ' outside organization view, MarkAsDelete rewrites every row's flag from its box.
            If Not IsDBNull(drvResult("ToBeDeleted")) AndAlso drvResult("ToBeDeleted") Then
                chkDelete.Checked = True
                objArgs.Item.Attributes("style") = "color: #FFFFFF; background-color: #A9054A;"
            End If

            ' Display record locked icon if locked
            If Not IsDBNull(drvResult("RecordLockedBy")) AndAlso (IsNumeric(drvResult("RecordLockedBy"))) AndAlso (Not (CInt(drvResult("RecordLockedBy")) = 0)) Then
                imgLock.Attributes("onmouseover") = "this.style.cursor='hand'"
                imgLock.Attributes("onclick") = "CmdUnlockRecord('" & drvResult("ContactID").ToString & "', " & CInt(drvResult("RecordLockedBy")) & ");"
                imgLock.ImageUrl = "images/lock1.gif"
                imgLock.ImageAlign = ImageAlign.AbsMiddle
                imgLock.Visible = True
                If Not IsDBNull(drvResult("LockedFN")) Then imgLock.AlternateText = CStr(drvResult("LockedFN")) & " "
                If Not IsDBNull(drvResult("LockedLN")) Then imgLock.AlternateText = imgLock.AlternateText & CStr(drvResult("LockedLN"))

            End If

            lblFullName.Text = drvResult("FullName").ToString
            If Not IsDBNull(drvResult("Name1")) Then lblOrganization.Text = drvResult("Name1").ToString
            ' MarkAsDelete later reads this hidden value to know which contact the row's check box
            ' belongs to.
            hdnContactID.Value = drvResult("ContactID").ToString

            If Not IsDBNull(drvResult("Telephone1")) Then lblPhone.Text = CType(drvResult("Telephone1"), String)


            If Not IsDBNull(drvResult("EmailAddress1")) Then
                strEmail = CStr(drvResult("EmailAddress1"))
                hypEmail.Text = strEmail
                hypEmail.NavigateUrl = "mailto:" & CType(drvResult("EmailAddress1"), String)
            End If

            ' A posted hdnUsing value means a search was submitted. Rows for a contact's first
            ' address are then bolded, and rows for other addresses lose their delete box.
            If Request.Form("hdnUsing") <> "" Then
                If Not IsDBNull(drvResult("AddressNumber")) Then
                    If CInt(drvResult("AddressNumber")) = 1 Then
                        objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & "font-weight:bold;"
                    Else
                        chkDelete.Visible = False
                    End If
                End If
            End If

            If Not IsDBNull(drvResult("OrganizationID")) Then
                ' Rows with a linked organization are shown in italics, on top of any earlier
                ' style.
                objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & "font-style: italic;"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds a tooltip: the heading "Search timestamp" followed by up to five of the contact's
    ''' most recent search dates, newest first, one per line, each with its keywords. With no
    ''' history, only the heading is returned. Dates are formatted for intRegion.
    ''' </summary>
    Public Function GetLastSearchDate(ByVal ContactID As String) As String
        Dim objRead2 As SqlDataReader
        Dim objSQLDB2 As SqlDatabase
        Dim strReturn As String
        Dim oDateFormat As New AlreRen.VelveRex.Library.DateFormatTools
        oDateFormat.Region = intRegion

        strReturn = "Search timestamp"

        strSQL = "Select Top 5 * From tbl_VCRMSearchDates Where ParentID = '" & Replace(ContactID, "'", "''") & "' And ParentTypeID = 2 " & _
            " Order By SearchDate DESC"

        objSQLDB2 = New SqlDatabase(strConnect)
        objRead2 = CType(objSQLDB2.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        Do While objRead2.Read
            strReturn = strReturn & System.Environment.NewLine & _
            oDateFormat.DisplayFormat(CDate(objRead2("SearchDate"))) & " - " & objRead2("SearchKeywords")

        Loop

        objRead2.Close()
        objRead2 = Nothing

        Return strReturn

    End Function

End Class
