' Code-behind for an organisation detail page that reads one organisation, with its business
' address, account terms and category classifications, into a form and writes the posted form
' back. Init loads optional custom controls. Load then checks access. A first request fills the
' form and takes an edit lock. A postback saves the organisation first, because every later save
' needs its ID, unless the page is read-only. Every request then rebuilds the drop-down lists, the
' related-record flags, the menu and the data bindings. Hidden inputs carry the IDs between
' requests, class-level fields pass the stored selections from the loaders to the Setup_ methods,
' and intReadonly records whether saving is allowed. Option Compare Text makes every string = and
' <> in this class case-insensitive, including the state and country name matches.
Option Compare Text
Option Strict Off
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.velveRex.Library

''' <summary>
''' Each request builds a new instance, so every field below starts from its initializer. Only
''' hidden inputs and posted control values carry anything from one request to the next.
''' </summary>
Public Class Organization
    Inherits System.Web.UI.Page


#Region "Class level variables..."

    ''' <summary>
    ''' Field initializers run in declaration order, so this settings object must stay above every
    ''' field that reads from it; moved lower, those initializers would run against Nothing.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' The region is later given to objDateFormat and to the custom controls, so date text is shown
    ''' and parsed the same way everywhere on the page.
    ''' </summary>
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String

    ''' <summary>
    ''' Set from the query string on a first load, or from hdnOrganizationID on a postback. It stays
    ''' Guid.Empty for a new organisation until SaveOrganization assigns a fresh Guid.
    ''' </summary>
    Dim guidOrganizationID As Guid
    ''' <summary>
    ''' Stays Guid.Empty unless Create_NewContact has just made a contact, or SaveOrganization
    ''' copies it from hdnContactID; an empty value is written as a NULL PrimaryContactID.
    ''' </summary>
    Dim guidContactID As Guid
    ''' <summary>
    ''' Receives the AddressID reported by Set_AddressDetails in Save_BusinessAddress.
    ''' </summary>
    Dim guidAddressID As Guid
    ''' <summary>
    ''' Page-level detail objects. Get_BusinessAddress and Save_BusinessAddress share
    ''' objAddressDetails, while Create_NewContact declares its own local objects with the same
    ''' names.
    ''' </summary>
    Dim objOrganizationDetails As New AlreRen.velveRex.Library.OrganizationDetails
    Dim objAddressDetails As New AlreRen.velveRex.Library.AddressDetails
    Dim objBusinessDetails As New AlreRen.velveRex.Library.BusinessDetails
    ''' <summary>
    ''' When false, Setup_Additional_Tabs hides the fourth tab and the three custom control fields
    ''' stay Nothing; Page_Load reads the same flag before it touches them.
    ''' </summary>
    Dim blnCustomControlsEnabled As Boolean = oVelveRexGlobalSettings.EnableCustomControls
    Dim intDefaultOwnerID As Integer = oVelveRexGlobalSettings.DefaultOwnerID
    ''' <summary>
    ''' The number of classification levels offered in selClassification, and the size passed to the
    ''' client-side level array.
    ''' </summary>
    Public intMaxClassificationLevel As Integer = oVelveRexGlobalSettings.NumClassificationLevel

    ''' <summary>
    ''' These start as the default state and country names. Get_BusinessAddress and
    ''' Save_BusinessAddress replace them with numeric IDs, so Setup_States and Setup_Countries
    ''' accept either form. A value such as "12" matches by ID; anything else matches by name.
    ''' </summary>
    Dim strSelectedState As String = oVelveRexGlobalSettings.DefaultStateName
    Dim strSelectedCountry As String = oVelveRexGlobalSettings.DefaultCountryName

#End Region


#Region "Variablesss"

    ''' <summary>
    ''' Stored lookup IDs that GetOrganization and Get_AccountInfo set on a first load of an
    ''' existing organisation. The Setup_ methods compare each list row with them to preselect an
    ''' item. Otherwise they stay 0 and only a row whose ID is 0 can match.
    ''' </summary>
    Dim intContactMethodID, intRatingID, intLeadSourceID, intOrganizationTypeID, intIndustryID As Integer
    Dim intTaxCodeID, intCreditTermID, intDiscount, intAccountStatusID As Integer

    ''' <summary>
    ''' Each is set to "*" by RecordCount when at least one related row exists, and is otherwise
    ''' left as Nothing. They are public so that page expressions can read them after Page.DataBind.
    ''' </summary>
    Public strAddressCount, strContactCount, strCorrespondenceCount, strNotesCount, strContractCount As String
    Public strGroupOwner As String

#End Region


#Region "WebForm Designer generated code..."

    '''<summary>
    '''btnApply control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApply As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnReadXML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnReadXML As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnOPA control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnOPA As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''lblOPANotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOPANotes As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hdnCreateOPA control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCreateOPA As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Page_Load has no Handles clause, so this AddHandler is what attaches it to the Load event.
    ''' </summary>
    Public Sub New()
        AddHandler Load, AddressOf Page_Load
    End Sub

    'NOTE: The following procedure is required by the WebForm Designer
    'It can be modified using the WebForm Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Init runs before Load and before posted values are applied. Controls added here therefore
    ''' exist when the postback data is processed.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        Setup_Additional_Tabs()
    End Sub

#End Region

    ''' <summary>
    ''' Organization.aspx[?OrganizationID=guid]: the first load shows the organisation (locking it for the user)
    ''' or an empty one; a postback saves it with its primary contact, business address, account and
    ''' classifications unless the page is read-only, and hdnClose=1 then releases the lock and closes.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Response.Redirect ends the response by default, so a failed check stops the page here
        ' and nothing below runs.
        Dim oSecurityCheck As New SecurityCheck
        If Not oSecurityCheck.RunCheck(oUserDetails) Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If
        ' The region must be set before any date is shown by GetOrganization or parsed by
        ' SaveOrganization.
        objDateFormat.Region = intRegion
        hshSystemLabels = oVelveRexGlobalSettings.SysLabels

        If Not Page.IsPostBack Then
            ' A missing key gives Nothing, and Nothing <> "" is False in VB, so with no
            ' OrganizationID the form stays blank for a new record. A value that is not a valid
            ' Guid makes New Guid throw.
            If Request.QueryString("OrganizationID") <> "" Then
                hdnOrganizationID.Value = Request.QueryString("OrganizationID")
                ' GetOrganization and Get_BusinessAddress read guidOrganizationID, so it is set
                ' before they run. The other loaders read hdnOrganizationID, which is set on the
                ' line above.
                guidOrganizationID = New Guid(hdnOrganizationID.Value)
                GetOrganization()
                Get_BusinessAddress()
                Get_AccountInfo()
                ' Runs after the loads, so a locked record is still shown in full; it only sets
                ' intReadonly.
                CheckRecordLocked()
            End If
            ' Covers a new organisation and a stored owner of 0. Either way, the configured
            ' default owner group goes into the hidden field that SaveOrganization writes as
            ' OwningGroupID.
            If Not IsNumeric(hdnGroupOwnerID.Value) OrElse CInt(hdnGroupOwnerID.Value) = 0 Then
                hdnGroupOwnerID.Value = intDefaultOwnerID
            End If
            ' For an existing organisation this may also set intReadonly; a user with no security
            ' group who opens a new organisation is redirected.
            CheckSecurityProfile()
        Else
            ' The ID comes from the hidden input because fields do not survive between requests.
            ' It is still empty on the first save of a new organisation.
            If hdnOrganizationID.Value <> "" Then guidOrganizationID = New Guid(hdnOrganizationID.Value)
            ' Rechecked on every postback, against the owning group stored in the database rather
            ' than the posted one.
            CheckSecurityProfile()
            ' intReadonly is 0 on a fresh instance, so on a postback only CheckSecurityProfile can
            ' block the save. CheckRecordLocked runs only on a first load.
            If intReadonly <> 1 Then
                ' Must come first. It creates the ID for a new organisation and fills
                ' hdnOrganizationID, which Save_AccountInfo and UpdateContactBusinessAddress need.
                SaveOrganization()
                ' Runs only when no primary contact is linked yet. Inside, it calls
                ' SaveOrganization a second time to store the new PrimaryContactID;
                ' hdnOrganizationID is set by then, so that call updates the row instead of
                ' inserting again.
                If hdnContactID.Value = "" Then Create_NewContact()
                Save_BusinessAddress()
                Save_AccountInfo()
                ' Uses guidOrganizationID, so classifications for a new organisation attach to the
                ' ID just created.
                Save_CategoryClassifications()
            End If
            ' The close request is honoured even on a read-only page. UnlockRecord clears the lock
            ' only when this user holds it.
            If IsNumeric(hdnClose.Value) AndAlso CInt(hdnClose.Value) = 1 Then
                UnlockRecord()
                Response.Redirect("close.htm")
            End If
        End If

        ' The controls are given the ID on every request. For a new organisation this is
        ' Guid.Empty until the first save.
        If blnCustomControlsEnabled Then
            ucCustomControl1.OrganizationID = guidOrganizationID
            ucCustomControl2.OrganizationID = guidOrganizationID
            ucCustomControl3.OrganizationID = guidOrganizationID
        End If
        ' Everything from here runs on every request, after any save. This lets
        ' Save_BusinessAddress update the selected state and country before the lists are rebuilt.
        GetGroupOwner()
        Get_CategoryClassifications()
        RecordCount()
        Setup_Rating()
        Setup_PrimaryCategory()
        Setup_SecondaryCategory()
        Setup_ContactMethods()
        Setup_Countries()
        Setup_States()
        Setup_LeadSource()
        Setup_Industry()
        Setup_OrganizationType()
        Setup_TaxCodes()
        Setup_CreditTerms()
        Setup_Discount()
        Setup_AccountStatus()
        Setup_ClassificationLevels()
        ' BuildMenu adds the menu control to plc1 on every request, because dynamically added
        ' controls are not kept between requests.
        BuildMenu()
        ' Evaluates the page's data-binding expressions, so public fields such as intReadonly,
        ' strGroupOwner and the count flags must be set before this call.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' The fourth tab (tabs4, sidetab4) holds 005's custom organisation controls when EnableCustomControls is
    ''' on, and is hidden otherwise. They are loaded in Init so that they take part in the postback; Page_Load
    ''' gives them the OrganizationID before their own Load runs.
    ''' </summary>
    Public Sub Setup_Additional_Tabs()
        ' Under Option Strict Off the Control returned by LoadControl converts to each typed field
        ' at run time; a different control type at that path would throw an InvalidCastException.
        If blnCustomControlsEnabled Then
            ucCustomControl1 = LoadControl("~/modules/jalleVan/CustomOrganization1.ascx")
            ucCustomControl2 = LoadControl("~/modules/jalleVan/CustomOrganization2.ascx")
            ucCustomControl3 = LoadControl("~/modules/jalleVan/CustomOrganization3.ascx")
            ' Walking the controls as Object makes ConnectionString and Region late-bound calls.
            ' Each control must expose both members or the call fails at run time.
            For Each ucCustomControl As Object In New Object() {ucCustomControl1, ucCustomControl2, ucCustomControl3}
                ucCustomControl.ConnectionString = strConnect
                ucCustomControl.Region = intRegion
                sidetab4.Controls.Add(ucCustomControl)
            Next
        Else
            tabs4.Visible = False
            sidetab4.Visible = False
            ' Lowers intMaxTopTabs from 4 to match the tabs still visible.
            intMaxTopTabs = 3
        End If
    End Sub

    ''' <summary>
    ''' Inserts the organisation under a new OrganizationID, or updates it, from the form. The primary contact is
    ''' the one Create_NewContact just made, else hdnContactID. hdnOrganizationID then holds the ID.
    ''' </summary>
    Public Sub SaveOrganization()
        ' An empty hidden ID means the organisation has never been saved. The insert sets
        ' CreatedBy and LastUpdatedBy to the same @UserID and stamps both dates with the server's
        ' GetDate().
        If hdnOrganizationID.Value = "" Then
            guidOrganizationID = Guid.NewGuid()
            strSQL = "Insert Into tbl_VCRMOrganization (OrganizationID, Name1, Name2, Description, OrganizationTypeID, IndustryID, LeadSourceID, RatingID, " _
            & "ContactMethodID, OwningGroupID, AccountManagerID, PrimaryContactID, DoNotPhone, DoNotFax, DoNotMail, DoNotEmail, ScheduledMaintenance, " _
            & "ScheduledMaintenanceNotes, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated) Values (@OrganizationID, @Name1, @Name2, @Description, " _
            & "@OrganizationTypeID, @IndustryID, @LeadSourceID, @RatingID, @ContactMethodID, @OwningGroupID, @AccountManagerID, @PrimaryContactID, " _
            & "@DoNotPhone, @DoNotFax, @DoNotMail, @DoNotEmail, @ScheduledMaintenance, @ScheduledMaintenanceNotes, @UserID, @UserID, GetDate(), GetDate())"
        Else
            ' The update changes neither CreatedBy nor DateEntered.
            guidOrganizationID = New Guid(hdnOrganizationID.Value)
            strSQL = "Update tbl_VCRMOrganization Set Name1 = @Name1, Name2 = @Name2, Description = @Description, OrganizationTypeID = @OrganizationTypeID, " _
            & "IndustryID = @IndustryID, LeadSourceID = @LeadSourceID, RatingID = @RatingID, ContactMethodID = @ContactMethodID, OwningGroupID = @OwningGroupID, " _
            & "AccountManagerID = @AccountManagerID, PrimaryContactID = @PrimaryContactID, DoNotPhone = @DoNotPhone, DoNotFax = @DoNotFax, " _
            & "DoNotMail = @DoNotMail, DoNotEmail = @DoNotEmail, ScheduledMaintenance = @ScheduledMaintenance, " _
            & "ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, LastUpdatedBy = @UserID, LastUpdated = GetDate() Where OrganizationID = @OrganizationID"
        End If
        ' A contact just created by Create_NewContact wins. Otherwise the posted hidden contact is
        ' used, and if both are empty the column is written as NULL.
        If guidContactID.Equals(Guid.Empty) AndAlso hdnContactID.Value <> "" Then guidContactID = New Guid(hdnContactID.Value)

        Dim dbOrganization As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = dbOrganization.GetSqlStringCommand(strSQL)
        dbOrganization.AddInParameter(dbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, guidOrganizationID)
        dbOrganization.AddInParameter(dbCommand, "Name1", SqlDbType.NVarChar, txtOrganization.Value)
        dbOrganization.AddInParameter(dbCommand, "Name2", SqlDbType.NVarChar, txtOrganization1.Value)
        dbOrganization.AddInParameter(dbCommand, "Description", SqlDbType.NText, txtNotes.Text)
        ' Each lookup column stores the Value of the chosen list item. The "{Select Below}" entry
        ' that the Setup_ methods insert has value 0, so leaving it chosen stores 0.
        dbOrganization.AddInParameter(dbCommand, "OrganizationTypeID", SqlDbType.Int, CInt(selOrganizationType.Items(selOrganizationType.SelectedIndex).Value))
        dbOrganization.AddInParameter(dbCommand, "IndustryID", SqlDbType.Int, CInt(selIndustry.Items(selIndustry.SelectedIndex).Value))
        dbOrganization.AddInParameter(dbCommand, "LeadSourceID", SqlDbType.Int, CInt(selLeadSource.Items(selLeadSource.SelectedIndex).Value))
        dbOrganization.AddInParameter(dbCommand, "RatingID", SqlDbType.Int, CInt(selRating.Items(selRating.SelectedIndex).Value))
        dbOrganization.AddInParameter(dbCommand, "ContactMethodID", SqlDbType.Int, CInt(selPreferred.Items(selPreferred.SelectedIndex).Value))
        ' CInt throws here if hdnGroupOwnerID is not numeric. Page_Load fills it with the default
        ' owner on first load, and it then comes back with the post.
        dbOrganization.AddInParameter(dbCommand, "OwningGroupID", SqlDbType.Int, CInt(hdnGroupOwnerID.Value))
        ' Val reads the leading number and returns 0 for empty text, so a blank account manager is
        ' stored as 0 rather than failing: "" gives 0 and "15" gives 15.
        dbOrganization.AddInParameter(dbCommand, "AccountManagerID", SqlDbType.Int, CInt(Val(hdnAccountManagerID.Value)))
        ' Guid.Empty becomes DBNull, so an organisation with no primary contact has NULL rather
        ' than an all-zero Guid.
        dbOrganization.AddInParameter(dbCommand, "PrimaryContactID", SqlDbType.UniqueIdentifier, If(guidContactID.Equals(Guid.Empty), DBNull.Value, CObj(guidContactID)))
        ' Only the "do not" radio of each pair is read. It gives true when checked, and false when
        ' its opposite radio is checked instead.
        dbOrganization.AddInParameter(dbCommand, "DoNotPhone", SqlDbType.Bit, radNPhone.Checked)
        dbOrganization.AddInParameter(dbCommand, "DoNotFax", SqlDbType.Bit, radNFax.Checked)
        dbOrganization.AddInParameter(dbCommand, "DoNotMail", SqlDbType.Bit, radNMail.Checked)
        dbOrganization.AddInParameter(dbCommand, "DoNotEmail", SqlDbType.Bit, radNEmail.Checked)
        ' Blank date text is stored as NULL. Other text goes through CorrectFormat for the page's
        ' region before it reaches the DateTime parameter. GetOrganization treats the year-1 date
        ' as "no date", so an empty field round-trips.
        dbOrganization.AddInParameter(dbCommand, "ScheduledMaintenance", SqlDbType.DateTime, If(txtDate.Value = "", DBNull.Value, CObj(objDateFormat.CorrectFormat(txtDate.Value))))
        dbOrganization.AddInParameter(dbCommand, "ScheduledMaintenanceNotes", SqlDbType.NText, txtInstructions.Text)
        dbOrganization.AddInParameter(dbCommand, "UserID", SqlDbType.Int, CInt(oUserDetails.UserID))
        Dim intResult As Integer = dbOrganization.ExecuteNonQuery(dbCommand)
        ' Writing the ID back means a second SaveOrganization in the same request, and the next
        ' postback, both run as updates.
        hdnOrganizationID.Value = guidOrganizationID.ToString
        If Not guidContactID.Equals(Guid.Empty) Then hdnContactID.Value = guidContactID.ToString
    End Sub

    ''' <summary>
    ''' Builds the page menu from an XML file kept beside the page and hosts it in plc1; it runs on
    ''' every request, after the saves.
    ''' </summary>
    Public Sub BuildMenu()

        Dim oMenuControl As UserControl
        Dim strAppPath As String = Request.PhysicalPath
        Dim strVelveRexURL As String = oVelveRexGlobalSettings.VelveRexURL

        oMenuControl = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        oMenuControl.ID = "VM1"

        Dim xmlDoc As New XmlDocument
        ' The folder comes from the requested page's physical path, cut after its last backslash.
        ' For example, "C:\site\Organization.aspx" gives "C:\site\menus\general_Menu.xml".
        xmlDoc.Load(Left(strAppPath, InStrRev(strAppPath, "\", , CompareMethod.Text)) & "menus\general_Menu.xml")
        Dim xmlMenuNodes As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")

        'Now Populate the Control and add it to the control collection of the place holder
        DirectCast(oMenuControl, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = Replace(xmlDoc.OuterXml, "[BASEURL]", strVelveRexURL, 1, -1, CompareMethod.Text)
        oMenuControl.Visible = True
        plc1.Controls.Add(oMenuControl)
    End Sub

    ''' <summary>
    ''' A non-zero RecordLockedBy of another user makes the page read-only. NULL and 0 both mean
    ''' unlocked, and in that case, as with the user's own lock, the current user takes the lock.
    ''' </summary>
    Public Sub CheckRecordLocked()
        ' A new organisation has nothing to lock, so the page stays editable.
        If hdnOrganizationID.Value <> "" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMOrganization  WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0 AND RecordLockedBy <> @UserID) AND (OrganizationID = @OrganizationID)"
            Dim dbSecProfile As New SqlDatabase(strConnect)
            Dim dbCommand As DbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
            dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
            dbSecProfile.AddInParameter(dbCommand, "UserID", SqlDbType.Int, oUserDetails.UserID)
            ' Finding any row means another user holds the lock. For example, RecordLockedBy 9
            ' with UserID 7 gives read-only, while RecordLockedBy 7 falls through and the user
            ' re-takes their own lock.
            Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(dbCommand)
            If dr.Read Then
                intReadonly = 1
            Else
                ' The WHERE clause repeats the unlocked-or-own test. If another user takes the
                ' lock between the select and this update, no row changes and the page still turns
                ' read-only.
                Dim strUpdate As String = "Update tbl_VCRMOrganization Set RecordLockedBy = @UserID WHERE OrganizationID = @OrganizationID AND (RecordLockedBy IS NULL OR RecordLockedBy = 0 OR RecordLockedBy = @UserID)"
                dbCommand = dbSecProfile.GetSqlStringCommand(strUpdate)
                dbSecProfile.AddInParameter(dbCommand, "UserID", SqlDbType.Int, oUserDetails.UserID)
                dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
                Dim intResult As Integer = dbSecProfile.ExecuteNonQuery(dbCommand)
                ' Zero rows also covers an OrganizationID with no matching row.
                If intResult = 0 Then intReadonly = 1
            End If
            dr.Close()
            dr = Nothing
        End If
    End Sub

    Public Sub UnlockRecord()
        If hdnOrganizationID.Value <> "" Then
            Dim dbSecProfile As New SqlDatabase(strConnect)
            strSQL = "Update tbl_VCRMOrganization Set RecordLockedBy = 0" _
            & " WHERE OrganizationID = @OrganizationID AND RecordLockedBy = @UserID"
            Dim dbCommand As DbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
            dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
            dbSecProfile.AddInParameter(dbCommand, "UserID", SqlDbType.Int, CInt(oUserDetails.UserID))
            Dim intResult As Integer = dbSecProfile.ExecuteNonQuery(dbCommand)
        End If
    End Sub

    ''' <summary>
    ''' Each of the five queries only tests for a first row. Two extra addresses and one extra
    ''' address both give "*", and no row leaves the flag at Nothing.
    ''' </summary>
    Public Sub RecordCount()
        ' AddressNumber 1 is the business address that Get_BusinessAddress and
        ' Save_BusinessAddress use, so only addresses numbered above it set the address flag.
        strSQL = "Select AddressID From tbl_VCRMAddresses  Where ParentID = @ParentID And ParentTypeID = 1 And AddressNumber > 1"
        Dim dbSecProfile As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
        dbSecProfile.AddInParameter(dbCommand, "ParentID", SqlDbType.VarChar, hdnOrganizationID.Value)
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(dbCommand)
        If dr.Read Then
            strAddressCount = "*"
        End If

        dr.Close()
        dr = Nothing

        'Legitimate Point of Contact Addresses..
        strSQL = "SELECT tbl_VCRMContact.ContactID FROM tbl_VCRMContact INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " _
        & " INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID " _
        & " Where OrganizationID = @OrganizationID And AddressNumber = 1"
        dbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
        dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        dr = dbSecProfile.ExecuteReader(dbCommand)
        If dr.Read Then
            strContactCount = "*"
        End If
        dr.Close()
        dr = Nothing

        ' Correspondence and contracts are linked through an OrganizationID column, while notes
        ' and addresses use ParentID with a ParentTypeID.
        strSQL = "Select CorrespondenceID From tbl_VCRMCorrespondence  Where OrganizationID = @OrganizationID"
        dbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
        dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        dr = dbSecProfile.ExecuteReader(dbCommand)
        If dr.Read Then
            strCorrespondenceCount = "*"
        End If
        dr.Close()
        dr = Nothing

        strSQL = "Select NoteID From tbl_VCRMNotes  Where ParentID = @ParentID And ParentTypeID = 1"
        dbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
        dbSecProfile.AddInParameter(dbCommand, "ParentID", SqlDbType.VarChar, hdnOrganizationID.Value)
        dr = dbSecProfile.ExecuteReader(dbCommand)
        If dr.Read Then
            strNotesCount = "*"
        End If
        dr.Close()
        dr = Nothing

        strSQL = "Select ContractID From tbl_VCRMContracts  Where OrganizationID = @OrganizationID"
        dbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
        dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        dr = dbSecProfile.ExecuteReader(dbCommand)
        If dr.Read Then
            strContractCount = "*"
        End If
        dr.Close()
        dr = Nothing
    End Sub

    ''' <summary>
    ''' Administrators skip every check here. For other users an existing organisation becomes
    ''' read-only unless they belong to its stored owning group and their profile can edit records.
    ''' </summary>
    Public Sub CheckSecurityProfile()
        Dim oSecProfile As New AlreRen.velveRex.Library.SecurityProfile
        oSecProfile.ConnectionString = strConnect
        oSecProfile.UserID = oUserDetails.UserID
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.UserID = oUserDetails.UserID
        If oSecurityCheck.IsAdministrator = False Then
            If hdnOrganizationID.Value <> "" Then
                ' The group is read from the database so that a group changed on the form cannot
                ' grant edit rights in the same postback.
                If oSecProfile.UserInSecurityGroup(GetStoredOwningGroupID()) = False Then
                    intReadonly = 1
                Else
                    If oSecProfile.CanEditRecords = False Then
                        intReadonly = 1
                    End If
                End If
            Else
                ' For a new organisation the only test is that the user belongs to some security
                ' group; an empty result redirects to Denied.aspx, which ends the response.
                Dim strSecProfiles As String = oSecProfile.UserHasSecurityGroup
                If strSecProfiles = "" Then Response.Redirect("Denied.aspx")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads a separate details object so that the page-level objOrganizationDetails, whose fields
    ''' fill the form, is left untouched. The ID is returned as text for UserInSecurityGroup.
    ''' </summary>
    Private Function GetStoredOwningGroupID() As String
        Dim objOwnerDetails As New AlreRen.velveRex.Library.OrganizationDetails
        objOwnerDetails.ConnectionString = strConnect
        objOwnerDetails.OrganizationID = New Guid(hdnOrganizationID.Value)
        objOwnerDetails.Get_OrganizationDetails(1)
        Return CStr(objOwnerDetails.OwningGroupID)
    End Function

    Public Sub Setup_Rating()
        ' Every Setup_ list method clears the list first because it runs on every request,
        ' including postbacks after a save.
        selRating.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMRating"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selRating.Items.Add(New ListItem(dr("Rating"), dr("RatingID")))
            ' intCount tracks the position of the row just added. This is correct only because the
            ' placeholder is inserted after the loop; the Insert at index 0 then shifts every
            ' item, and its Selected flag with it, down by one.
            If CInt(dr("RatingID")) = intRatingID Then selRating.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        ' The placeholder value "0" is what SaveOrganization stores when no rating is chosen.
        selRating.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' No item is preselected here. Stored category pairs reach the page through the script array
    ''' that Get_CategoryClassifications writes into ltrLevelArray.
    ''' </summary>
    Public Sub Setup_PrimaryCategory()
        selCategory1.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMOrganizationPrimaryCategory  Order By PrimaryCategory"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Do While dr.Read
            selCategory1.Items.Add(New ListItem(dr("PrimaryCategory"), dr("PrimaryCategoryID")))
        Loop
        dr.Close()
        dr = Nothing
        selCategory1.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Only the placeholder is added on the server.
    ''' </summary>
    Public Sub Setup_SecondaryCategory()
        selCategory2.Items.Clear()
        selCategory2.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' This list gets no placeholder. When intContactMethodID matches no row, nothing is marked
    ''' selected and the list shows its first method, which a save then stores.
    ''' </summary>
    Public Sub Setup_ContactMethods()
        selPreferred.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMContactMethods"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selPreferred.Items.Add(New ListItem(dr("ContactMethod"), dr("ContactMethodID")))
            If CInt(dr("ContactMethodID")) = intContactMethodID Then selPreferred.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
    End Sub

    ''' <summary>
    ''' Returns the result of Get_OrganizationDetails(1) and fills the form and the stored selection
    ''' IDs. Those IDs are only used once the Setup_ methods run later in Page_Load.
    ''' </summary>
    Public Function GetOrganization() As Boolean
        objOrganizationDetails.ConnectionString = strConnect
        objOrganizationDetails.OrganizationID = guidOrganizationID
        GetOrganization = objOrganizationDetails.Get_OrganizationDetails(1)
        txtOrganization.Value = objOrganizationDetails.Name1
        txtOrganization1.Value = objOrganizationDetails.Name2
        txtNotes.Text = objOrganizationDetails.Description
        ' A DateTime with no value holds 1 January of year 1, which formats as "0001-01-01". The
        ' text box is then left empty, and SaveOrganization writes NULL back on save.
        If (Format(objOrganizationDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01") Then
            txtDate.Value = objDateFormat.DisplayFormat(objOrganizationDetails.ScheduledMaintenance)
        End If
        txtInstructions.Text = objOrganizationDetails.ScheduledMaintenanceNotes
        ' hdnContactID is left empty when there is no primary contact, so the next postback calls
        ' Create_NewContact if a name was typed into hdnContactName.
        If Not objOrganizationDetails.PrimaryContactID.Equals(Guid.Empty) Then hdnContactID.Value = objOrganizationDetails.PrimaryContactID.ToString
        hdnContactName.Value = objOrganizationDetails.PrimaryContact
        ' An assigned account manager (ID above 0) is shown in italics.
        If objOrganizationDetails.AccountManagerID > 0 Then
            txtAccountManager.Attributes("style") = "font-style: italic"
        End If
        hdnAccountManagerID.Value = objOrganizationDetails.AccountManagerID
        txtAccountManager.Value = objOrganizationDetails.AccountManager
        hdnGroupOwnerID.Value = objOrganizationDetails.OwningGroupID
        intLeadSourceID = objOrganizationDetails.LeadSourceID
        intOrganizationTypeID = objOrganizationDetails.OrganizationTypeID
        intIndustryID = objOrganizationDetails.IndustryID
        intContactMethodID = objOrganizationDetails.ContactMethodID
        intRatingID = objOrganizationDetails.RatingID
        ' Each preference has a pair of radios, and exactly one of each pair is checked so that
        ' the posted state matches what SaveOrganization reads.
        If objOrganizationDetails.DoNotEMail = True Then
            radNEmail.Checked = True
        Else
            radAEmail.Checked = True
        End If
        If objOrganizationDetails.DoNotMail = True Then
            radNMail.Checked = True
        Else
            radAMail.Checked = True
        End If
        If objOrganizationDetails.DoNotPhone = True Then
            radNPhone.Checked = True
        Else
            radAPhone.Checked = True
        End If
        If objOrganizationDetails.DoNotFax = True Then
            radNFax.Checked = True
        Else
            radAFax.Checked = True
        End If
    End Function

    ''' <summary>
    ''' Creates a contact from the typed name, gives it an address copied from the business address
    ''' fields, links it to the organisation, and saves the organisation again so that
    ''' PrimaryContactID points to it. A blank name does nothing.
    ''' </summary>
    Public Sub Create_NewContact()
        If hdnContactName.Value <> "" Then
            ' Splitting on one space means repeated spaces make empty parts: "Ann  Lee" gives
            ' three parts, so the middle name is "" and Lee becomes the last name.
            Dim strName() As String = Split(hdnContactName.Value, " ")

            Dim objContactDetails As New AlreRen.velveRex.Library.ContactDetails
            objContactDetails.ConnectionString = strConnect
            ' UBound is the part count minus one. For example, "Ann Marie Lee" has UBound 2 and
            ' gives first Ann, middle Marie, last Lee, while "Ann Marie Jo Lee" joins the two
            ' middle parts. Five or more parts match no Case, and no name part is set.
            Select Case UBound(strName)
                Case 0
                    objContactDetails.FirstName = strName(0)
                Case 1
                    objContactDetails.FirstName = strName(0)
                    objContactDetails.LastName = strName(1)
                Case 2
                    objContactDetails.FirstName = strName(0)
                    objContactDetails.MiddleName = strName(1)
                    objContactDetails.LastName = strName(2)
                Case 3
                    objContactDetails.FirstName = strName(0)
                    objContactDetails.MiddleName = strName(1) & " " & strName(2)
                    objContactDetails.LastName = strName(3)
            End Select
            objContactDetails.ContactTypeID = 1
            objContactDetails.CreatedBy = oUserDetails.UserID
            objContactDetails.LastUpdatedBy = oUserDetails.UserID
            objContactDetails.Set_ContactDetails()
            guidContactID = objContactDetails.ContactID

            ' This local object hides the page-level objAddressDetails, so the contact's address
            ' stays separate from the business address that Save_BusinessAddress writes next.
            Dim objAddressDetails As New AlreRen.velveRex.Library.AddressDetails
            objAddressDetails.ConnectionString = strConnect
            objAddressDetails.ParentID = guidContactID
            objAddressDetails.ParentTypeID = ParentType.Contact
            objAddressDetails.AddressNumber = 1
            objAddressDetails.AddressTypeID = 1
            objAddressDetails.Address1 = txtStreet1.Value
            objAddressDetails.Address2 = txtStreet2.Value
            objAddressDetails.Address3 = txtStreet3.Value
            objAddressDetails.City = txtCity.Value
            ' The state comes from the raw posted selStates value. CInt of a missing form value
            ' (Nothing) gives 0.
            objAddressDetails.StateID = CInt(Request.Form("selStates"))
            objAddressDetails.Zip = txtPCode.Value
            objAddressDetails.CountryID = CInt(selCountries.Items(selCountries.SelectedIndex).Value)
            objAddressDetails.CreatedBy = oUserDetails.UserID
            objAddressDetails.LastUpdatedBy = oUserDetails.UserID
            objAddressDetails.AddressName = txtOrganization.Value
            objAddressDetails.IsMailingAddress = True
            objAddressDetails.Set_AddressDetails()

            Dim objBusinessDetails As New AlreRen.velveRex.Library.BusinessDetails
            objBusinessDetails.ConnectionString = strConnect
            objBusinessDetails.ContactID = guidContactID
            objBusinessDetails.OrganizationNumber = 1
            objBusinessDetails.OrganizationID = guidOrganizationID
            ' The link row uses the AddressID that Set_AddressDetails has just reported, so the
            ' two calls must stay in this order.
            objBusinessDetails.AddressID = objAddressDetails.AddressID
            objBusinessDetails.CreatedBy = oUserDetails.UserID
            objBusinessDetails.LastUpdatedBy = oUserDetails.UserID
            objBusinessDetails.SetContactOrganization()

            ' guidContactID is now set, so this call writes the new contact as PrimaryContactID
            ' and stores its ID in hdnContactID.
            SaveOrganization()
        End If
    End Sub

    Public Sub Get_BusinessAddress()
        'Business Address is at level 1
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidOrganizationID
        objAddressDetails.ParentTypeID = ParentType.Organization
        objAddressDetails.AddressNumber = 1
        ' Reads the organisation's address number 1 into the page-level objAddressDetails, then
        ' copies it field by field into the form.
        objAddressDetails.Get_AddressDetails()
        txtStreet1.Value = objAddressDetails.Address1
        txtStreet2.Value = objAddressDetails.Address2
        txtStreet3.Value = objAddressDetails.Address3
        txtCity.Value = objAddressDetails.City
        ' The state and country IDs are stored as numeric text, so Setup_States and
        ' Setup_Countries match them by ID and ignore the default names.
        strSelectedState = objAddressDetails.StateID
        txtPCode.Value = objAddressDetails.Zip
        strSelectedCountry = objAddressDetails.CountryID
        txtPhone1.Value = objAddressDetails.Telephone1
        txtPhone2.Value = objAddressDetails.Telephone2
        txtPhone3.Value = objAddressDetails.Telephone3
        txtFax1.Value = objAddressDetails.Fax1
        txtFax2.Value = objAddressDetails.Fax2
        txtEmail1.Value = objAddressDetails.EmailAddress1
        txtEmail2.Value = objAddressDetails.EmailAddress2
        txtWebURL.Value = objAddressDetails.WebSiteURL
        txtFTP.Value = objAddressDetails.FTPSiteURL
        chkMailingAddress.Checked = objAddressDetails.IsMailingAddress
        chkPrivate.Checked = objAddressDetails.IsPrivate
    End Sub

    ''' <summary>
    ''' Always writes address number 1 for the organisation, from the posted form, whether or not an
    ''' address already exists.
    ''' </summary>
    Public Sub Save_BusinessAddress()
        'Create or save the Business address.
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidOrganizationID
        objAddressDetails.ParentTypeID = ParentType.Organization
        objAddressDetails.AddressNumber = 1
        objAddressDetails.AddressTypeID = 1
        objAddressDetails.CreatedBy = oUserDetails.UserID
        objAddressDetails.LastUpdatedBy = oUserDetails.UserID
        objAddressDetails.IsMailingAddress = chkMailingAddress.Checked
        objAddressDetails.IsPrivate = chkPrivate.Checked
        objAddressDetails.AddressName = txtOrganization.Value
        objAddressDetails.Address1 = txtStreet1.Value
        objAddressDetails.Address2 = txtStreet2.Value
        objAddressDetails.Address3 = txtStreet3.Value
        objAddressDetails.City = txtCity.Value
        ' The state comes from the raw posted form value, as in Create_NewContact.
        objAddressDetails.StateID = CInt(Request.Form("selStates"))
        objAddressDetails.Zip = txtPCode.Value
        objAddressDetails.CountryID = CInt(selCountries.Items(selCountries.SelectedIndex).Value)
        objAddressDetails.Telephone1 = txtPhone1.Value
        objAddressDetails.Telephone2 = txtPhone2.Value
        objAddressDetails.Telephone3 = txtPhone3.Value
        objAddressDetails.Fax1 = txtFax1.Value
        objAddressDetails.Fax2 = txtFax2.Value
        objAddressDetails.EmailAddress1 = txtEmail1.Value
        objAddressDetails.EmailAddress2 = txtEmail2.Value
        objAddressDetails.WebSiteURL = txtWebURL.Value
        objAddressDetails.FTPSiteURL = txtFTP.Value
        objAddressDetails.Set_AddressDetails()
        guidAddressID = objAddressDetails.AddressID
        ' The selected state and country are refreshed from the post so that the lists rebuilt
        ' later in Page_Load show the values just saved.
        strSelectedState = Request.Form("selStates")
        strSelectedCountry = selCountries.Items(selCountries.SelectedIndex).Value
        ' Must run after Set_AddressDetails, because the procedure works from the organisation's
        ' stored address.
        UpdateContactBusinessAddress()
    End Sub

    Public Sub UpdateContactBusinessAddress()
        If hdnOrganizationID.Value <> "" Then
            'update the contacts organization address if 'PrimaryAddress' ="True"...

            Dim dbSecProfile As New SqlDatabase(strConnect)
            Dim dbCommand As DbCommand = dbSecProfile.GetStoredProcCommand("sp_UpdateContactOrganizationAddress")
            ' New Guid throws if the hidden ID is not a valid Guid. Every caller in this class
            ' runs after SaveOrganization, which sets it.
            dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, New Guid(hdnOrganizationID.Value))
            Dim intResult As Integer = dbSecProfile.ExecuteNonQuery(dbCommand)
        End If
    End Sub

    ''' <summary>
    ''' Loads the account terms into the selection fields that Setup_TaxCodes, Setup_CreditTerms,
    ''' Setup_Discount and Setup_AccountStatus use later in the same request.
    ''' </summary>
    Public Sub Get_AccountInfo()
        If hdnOrganizationID.Value <> "" Then
            Dim objAccountDetails As New AlreRen.velveRex.Library.AccountDetails
            objAccountDetails.ConnectionString = strConnect
            objAccountDetails.OrganizationID = New Guid(hdnOrganizationID.Value)
            objAccountDetails.Get_AccountInfo()
            intTaxCodeID = objAccountDetails.TaxCodeID
            intCreditTermID = objAccountDetails.CreditTerms
            intAccountStatusID = objAccountDetails.AccountStatus
            intDiscount = objAccountDetails.Discount
            ' FormatCurrency formats with the server culture, so a limit of 1500 shows as
            ' "$1,500.00" under a dollar culture. Save_AccountInfo strips the "$" before
            ' converting back.
            txtCreditLimit.Value = FormatCurrency(objAccountDetails.CreditLimit)
            txtABN.Value = objAccountDetails.ABN
            objAccountDetails = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Every value is read from the form before checking for an ID, and the account is written only
    ''' when the organisation has one. SaveOrganization provides it earlier in the same postback.
    ''' </summary>
    Public Sub Save_AccountInfo()
        Dim objAccountDetails As New AlreRen.velveRex.Library.AccountDetails
        objAccountDetails.ConnectionString = strConnect
        objAccountDetails.ABN = txtABN.Value
        objAccountDetails.AccountStatus = CInt(selAccountStatus.Items(selAccountStatus.SelectedIndex).Value)
        objAccountDetails.CreditTerms = CInt(selCreditTerms.Items(selCreditTerms.SelectedIndex).Value)
        ' After the "$" is removed, CDbl parses with the current culture, so "$1,500.00" becomes
        ' "1,500.00" and then 1500.
        objAccountDetails.CreditLimit = CDbl(Replace(txtCreditLimit.Value, "$", ""))
        objAccountDetails.Discount = CInt(selDiscount.Items(selDiscount.SelectedIndex).Value)
        objAccountDetails.TaxCodeID = CInt(selTaxCode.Items(selTaxCode.SelectedIndex).Value)
        If hdnOrganizationID.Value <> "" Then
            objAccountDetails.OrganizationID = New Guid(hdnOrganizationID.Value)
            objAccountDetails.Set_AccountInfo()
        End If
        objAccountDetails = Nothing
    End Sub

#Region "Classifications..."

    ''' <summary>
    ''' Removes every classification row of the organisation; Save_CategoryClassifications then
    ''' writes the full posted set back.
    ''' </summary>
    Public Sub Delete_CategoryClassifications()
        strSQL = "Delete From tbl_VCRMOrganizationCategory  Where OrganizationID = @OrganizationID"
        Dim dbsecprofile As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = dbsecprofile.GetSqlStringCommand(strSQL)
        dbsecprofile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        Dim intResult As Integer = dbsecprofile.ExecuteNonQuery(dbCommand)
    End Sub

    Public Sub Save_CategoryClassifications()
        ' An empty list leaves the stored classifications untouched. A non-empty list replaces all
        ' of them.
        If hdnCategoryList.Value <> "" Then
            Delete_CategoryClassifications()

            'Store all the classifications in tbl_VCRMOrganizationCategory...
            'hdnCategoryList as 1,2;3,4;5,6;....
            'Level 1 - PrimaryCategory = 1, SecondaryCategory = 2
            'Level 2 - PrimaryCategory = 3, SecondaryCategory = 4

            Dim strCategoryList() As String = Split(hdnCategoryList.Value, ";")
            ' The level written for each entry is its position in the list plus one, so "7,2;9"
            ' gives level 1 with categories 7 and 2, and level 2 with category 9 and secondary 0.
            Dim intIndex, intResult As Integer
            Dim intPriCategoryID, intSecCategoryID As Integer
            Dim strPriSec() As String

            Dim dbAddresses As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim strSQLFields As String = "(LevelID, OrganizationID, PrimaryCategoryID, SecondaryCategoryID)"
            Dim strSQLValues As String = "(@LevelID, @OrganizationID, @PrimaryCategoryID, @SecondaryCategoryID)"
            strSQL = "Insert Into tbl_VCRMOrganizationCategory " & strSQLFields & " Values " & strSQLValues
            Dim dbCommand As DbCommand = dbAddresses.GetSqlStringCommand(strSQL)
            For intIndex = 0 To UBound(strCategoryList)
                strPriSec = Split(strCategoryList(intIndex), ",")
                intPriCategoryID = CInt(strPriSec(0))
                ' An entry with no comma has UBound 0 and stores secondary category 0.
                If (UBound(strPriSec) > 0) Then
                    intSecCategoryID = CInt(strPriSec(1))
                Else
                    intSecCategoryID = 0
                End If
                ' One command object is reused for each level, so the previous level's parameters
                ' are cleared before the new ones are added.
                dbCommand.Parameters.Clear()
                dbAddresses.AddInParameter(dbCommand, "LevelID", SqlDbType.Int, intIndex + 1)
                dbAddresses.AddInParameter(dbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, guidOrganizationID)
                dbAddresses.AddInParameter(dbCommand, "PrimaryCategoryID", SqlDbType.Int, intPriCategoryID)
                dbAddresses.AddInParameter(dbCommand, "SecondaryCategoryID", SqlDbType.Int, intSecCategoryID)
                intResult = dbAddresses.ExecuteNonQuery(dbCommand)

            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes a script that declares aryClassificationLevels and fills one "primary,secondary"
    ''' string per stored level. This is the same pair format that Save_CategoryClassifications
    ''' reads back from hdnCategoryList.
    ''' </summary>
    Public Sub Get_CategoryClassifications()
        Dim intLevel As Integer = 0
        Dim intPriID, intSecID As Integer
        If hdnOrganizationID.Value <> "" Then

            'Order ascending(as default) and for each add a line to a javascript array.
            strSQL = "Select * From tbl_VCRMOrganizationCategory  Where OrganizationID = @OrganizationID Order By LevelID"
            Dim dbSecProfile As New SqlDatabase(strConnect)
            Dim dbCommand As DbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
            dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
            Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(dbCommand)
            If dr.Read Then
                ' A single numeric argument to new Array sets its initial length. A maximum of 3
                ' levels gives new Array(2), and the entries that follow still extend it as
                ' needed.
                ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & CStr(intMaxClassificationLevel - 1) & ");" & vbCrLf
                ' NULL category columns are written as 0, the same value the save uses for "no
                ' secondary category".
                If Not IsDBNull(dr("PrimaryCategoryID")) Then
                    intPriID = dr("PrimaryCategoryID")
                Else
                    intPriID = 0
                End If
                If Not IsDBNull(dr("SecondaryCategoryID")) Then
                    intSecID = dr("SecondaryCategoryID")
                Else
                    intSecID = 0
                End If
                ' Indexes come from row order, not from the LevelID value. Levels 1 and 3 with no
                ' level 2 are written to indexes 0 and 1.
                ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & CStr(intLevel) & "] = '" & CStr(intPriID) & "," & CStr(intSecID) & "';" & vbCrLf
                Do While dr.Read
                    intLevel = intLevel + 1
                    If Not IsDBNull(dr("PrimaryCategoryID")) Then
                        intPriID = dr("PrimaryCategoryID")
                    Else
                        intPriID = 0
                    End If
                    If Not IsDBNull(dr("SecondaryCategoryID")) Then
                        intSecID = dr("SecondaryCategoryID")
                    Else
                        intSecID = 0
                    End If
                    ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & CStr(intLevel) & "] = '" & CStr(intPriID) & "," & CStr(intSecID) & "';" & vbCrLf
                Loop
            Else
                ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & CStr(intMaxClassificationLevel - 1) & ");"
            End If
            dr.Close()
            dr = Nothing
        Else
            ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & CStr(intMaxClassificationLevel - 1) & ");"
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any stored level of this organisation already holds exactly this primary
    ''' and secondary pair.
    ''' </summary>
    Public Function CategorySetExists(ByVal PrimaryID As Integer, ByVal SecondaryID As Integer) As Boolean
        CategorySetExists = False
        strSQL = "Select LevelID From tbl_VCRMOrganizationCategory " _
        & " Where OrganizationID = @OrganizationID" _
        & " And PrimaryCategoryID = @PrimaryCategoryID" _
        & " And SecondaryCategoryID = @SecondaryCategoryID"
        Dim dbSecProfile As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
        dbSecProfile.AddInParameter(dbCommand, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        dbSecProfile.AddInParameter(dbCommand, "PrimaryCategoryID", SqlDbType.Int, PrimaryID)
        dbSecProfile.AddInParameter(dbCommand, "SecondaryCategoryID", SqlDbType.Int, SecondaryID)
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(dbCommand)
        If dr.Read Then
            CategorySetExists = True
        End If
        dr.Close()
        dr = Nothing
    End Function


#End Region

    ''' <summary>
    ''' Offers one item per level, from "Level 1" up to intMaxClassificationLevel; a maximum of 0 or
    ''' less leaves the list empty.
    ''' </summary>
    Public Sub Setup_ClassificationLevels()
        selClassification.Items.Clear()
        Dim intIndex As Integer
        For intIndex = 1 To intMaxClassificationLevel
            selClassification.Items.Add(New ListItem("Level " & CStr(intIndex), CStr(intIndex)))
        Next
    End Sub

    Public Sub Setup_States()
        Dim intCount As Integer = 0
        selStates.Items.Clear()
        ' A numeric value filters by country ID. CInt makes the embedded value an integer, so "13"
        ' is written as 13. Any other value is matched against the country name through
        ' @CountryName.
        If IsNumeric(strSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince" _
            & " Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " _
            & " Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) _
            & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince" _
            & " Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " _
            & " Where tbl_VCRMCountries.CountryName = @CountryName" _
            & " Order By StateName"
        End If
        Dim dbSecProfile As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = dbSecProfile.GetSqlStringCommand(strSQL)
        ' The parameter is always added, even when the ID form of the query does not use it. If()
        ' with one operand gives "" when the selected country is Nothing.
        dbSecProfile.AddInParameter(dbCommand, "CountryName", SqlDbType.VarChar, If(strSelectedCountry, ""))
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(dbCommand)

        Do While dr.Read
            selStates.Items.Add(New ListItem(dr("StateName"), dr("StateID")))
            ' A numeric selection matches StateID. Otherwise the name match ignores letter case
            ' under Option Compare Text, so a default of "victoria" selects "Victoria".
            If IsNumeric(strSelectedState) Then
                If CInt(dr("StateID")) = CInt(strSelectedState) Then selStates.Items(intCount).Selected = True
            Else
                If CStr(dr("StateName")) = strSelectedState Then selStates.Items(intCount).Selected = True
            End If
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selStates.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Country selection works like the state list: a numeric value matches CountryID, and text is
    ''' compared with the trimmed CountryName, ignoring letter case.
    ''' </summary>
    Public Sub Setup_Countries()
        selCountries.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selCountries.Items.Add(New ListItem(dr("CountryName"), dr("CountryID")))
            If IsNumeric(strSelectedCountry) Then
                If CInt(strSelectedCountry) = CInt(dr("CountryID")) Then selCountries.Items(intCount).Selected = True
            Else
                ' Trim removes padding stored with the name, so "Australia  " in the table still
                ' matches the text setting.
                If strSelectedCountry = Trim(dr("CountryName")) Then selCountries.Items(intCount).Selected = True
            End If
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Public Sub Setup_LeadSource()
        selLeadSource.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMLeadSource Order By LeadSource"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selLeadSource.Items.Add(New ListItem(dr("LeadSource"), dr("LeadSourceID")))
            If intLeadSourceID = CInt(dr("LeadSourceID")) Then selLeadSource.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selLeadSource.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Public Sub Setup_Industry()
        selIndustry.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMIndustry Order By Industry"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selIndustry.Items.Add(New ListItem(dr("Industry"), dr("IndustryID")))
            If intIndustryID = CInt(dr("IndustryID")) Then selIndustry.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selIndustry.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Public Sub Setup_OrganizationType()
        selOrganizationType.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMOrganizationType "
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selOrganizationType.Items.Add(New ListItem(dr("OrganizationType"), dr("OrganizationTypeID")))
            If intOrganizationTypeID = CInt(dr("OrganizationTypeID")) Then selOrganizationType.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selOrganizationType.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Public Sub Setup_TaxCodes()
        selTaxCode.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMTaxCodes  Order By TaxCode"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selTaxCode.Items.Add(New ListItem(dr("TaxCode"), dr("TaxCodeID")))
            If intTaxCodeID = CInt(dr("TaxCodeID")) Then selTaxCode.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selTaxCode.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Public Sub Setup_CreditTerms()
        selCreditTerms.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMCreditTerms  Order By CreditTerms"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selCreditTerms.Items.Add(New ListItem(dr("CreditTerms"), dr("CreditTermID")))
            If intCreditTermID = CInt(dr("CreditTermID")) Then selCreditTerms.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selCreditTerms.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Builds 21 fixed options, 0% to 100% in steps of 5, with no placeholder. A stored 0 selects
    ''' "0%", and a value that is not a multiple of 5, such as 12, selects nothing.
    ''' </summary>
    Public Sub Setup_Discount()
        selDiscount.Items.Clear()
        Dim intCount As Integer = 0
        Dim intLoop As Integer
        For intLoop = 0 To 100 Step 5
            selDiscount.Items.Add(New ListItem(CStr(intLoop) & "%", CStr(intLoop)))
            If intDiscount = intLoop Then selDiscount.Items(intCount).Selected = True
            intCount += 1
        Next
    End Sub

    Public Sub Setup_AccountStatus()
        selAccountStatus.Items.Clear()

        Dim dbSecProfile As New SqlDatabase(strConnect)
        strSQL = "Select * From tbl_VCRMAccountStatus  Order By AccountStatus"
        Dim dr As SqlClient.SqlDataReader = dbSecProfile.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0
        Do While dr.Read
            selAccountStatus.Items.Add(New ListItem(dr("AccountStatus"), dr("AccountStatusID")))
            If intAccountStatusID = CInt(dr("AccountStatusID")) Then selAccountStatus.Items(intCount).Selected = True
            intCount += 1
        Loop
        dr.Close()
        dr = Nothing
        selAccountStatus.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Builds the owner group's name for display. Server.HtmlEncode escapes the profile name before
    ''' the underline and italic tags wrap it. A non-numeric hidden value leaves strGroupOwner as
    ''' Nothing.
    ''' </summary>
    Public Sub GetGroupOwner()
        If IsNumeric(hdnGroupOwnerID.Value) Then
            Dim oSecProfile As New AlreRen.velveRex.Library.SecurityProfile
            oSecProfile.ConnectionString = strConnect
            oSecProfile.SecProfileID = CInt(hdnGroupOwnerID.Value)
            oSecProfile.Get_Profile()
            strGroupOwner = "<u><i>" & Server.HtmlEncode(oSecProfile.ProfileName) & "</i></u>"
        End If
    End Sub

    ''' <summary>
    ''' 1 means read-only. Page_Load skips every save when it is 1, and it is set by
    ''' CheckRecordLocked and CheckSecurityProfile.
    ''' </summary>
    Public intReadonly As Integer
    Public strPageTitle As String = "Organization Details"

    ''' <summary>
    ''' Setup_Additional_Tabs lowers this to 3 when the fourth tab is hidden.
    ''' </summary>
    Public intMaxTopTabs As Integer = 4

    'controls
    Private ucCustomControl1 As jalleVan.CustomOrganization1
    ''' <summary>
    ''' These are assigned only by Setup_Additional_Tabs when custom controls are enabled, and stay
    ''' Nothing otherwise.
    ''' </summary>
    Private ucCustomControl2 As jalleVan.CustomOrganization2
    Private ucCustomControl3 As jalleVan.CustomOrganization3

    ''' <summary>
    ''' Declared with no As clause, so it is an Object, and member access such as UserID is
    ''' late-bound under Option Strict Off.
    ''' </summary>
    Public oUserDetails
    ''' <summary>
    ''' The region is set on this object at the start of Page_Load, before any date is shown or
    ''' parsed.
    ''' </summary>
    Dim objDateFormat As New DateFormatTools
    Public hshSystemLabels As New Hashtable
End Class
