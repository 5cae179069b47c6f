Option Compare Text

Imports System.Xml
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Math
Imports AlreRen.velveRex.Library
Imports System.IO
Partial Public Class Contact
    Inherits Page


    ''' <summary>
    ''' The hidden inputs below carry state between the browser and postbacks: the contact,
    ''' organization and address IDs, the owning group, the category list and the close request.
    ''' Page fields start fresh on each request, so these are what a postback reads back.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnContactMode As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Posted as 1 when the window should close. Page_Load then saves (unless read-only), releases
    ''' the lock and redirects. Any other or non-numeric value is ignored.
    ''' </summary>
    Protected WithEvents hdnClose As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Blank means no organization is linked. Page_Load then skips the name lookup, and
    ''' Save_ContactOrganizationInfo sends the name typed into hdnOrganization instead of an ID.
    ''' </summary>
    Protected WithEvents hdnOrganizationID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnContactID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAddressID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOrganization As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the owning security profile's ID. It is loaded from the contact, or set to
    ''' DefaultOwnerID when blank, non-numeric or 0. CheckSecurityProfile, GetGroupOwner and
    ''' Save_ContactDetails all read it.
    ''' </summary>
    Protected WithEvents hdnGroupOwnerID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Semicolon-separated list of "primary,secondary" category pairs, one per classification level
    ''' in level order; parsed by Save_CategoryClassifications.
    ''' </summary>
    Protected WithEvents hdnCategoryList As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDPhoto As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTabID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' These organization details have no visible input on this page. They go through hidden fields
    ''' so that Save_ContactOrganizationInfo writes back what Get_ContactOrganizationInfo loaded.
    ''' </summary>
    Protected WithEvents hdnEmployeeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOrgLevel1 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOrgLevel2 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOrgLevel3 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOrgLevel4 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAssistantName As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAssistantPhone As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnManagerName As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnManagerPhone As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBelroLorURL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVSRSEnabled As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Receives the menu user control that BuildMenu creates on every request.
    ''' </summary>
    Protected WithEvents plc1 As System.Web.UI.WebControls.PlaceHolder
    ''' <summary>
    ''' Container for the custom contact controls added in Setup_Additional_Tabs.
    ''' </summary>
    Protected WithEvents sidetab4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgContactPhoto As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents tblTopTabs As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents tabs1_1 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tabs1_2 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tabs1_3 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tabs1_4 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents ContentTabs As System.Web.UI.HtmlControls.HtmlTableCell
    'Contact Details
    Protected WithEvents txtSalutation As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selRating As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtFirstName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selContactType As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtMiddleName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selClassification As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtLastName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selCategory1 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtKnownAs As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selCategory2 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtPostnominals As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtJobTitle As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkTrackName As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkTrackJob As System.Web.UI.HtmlControls.HtmlInputCheckBox
    'Contact Address
    Protected WithEvents chkBMailingAddress As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkBPrivate As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtBStreet1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBPhone1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBStreet2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBPhone2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBStreet3 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBPhone3 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBCity As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBFax1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selBStates As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtBFax2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBPCode As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBEmail1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selBCountries As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtBEmail2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBWebURL As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBFTP As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkLinkOrganization As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkHMailingAddress As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkHPrivate As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtHStreet1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHPhone1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHStreet2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHPhone2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHStreet3 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHPhone3 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHCity As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHFax1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selHStates As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtHFax2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHPCode As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHEmail1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selHCountries As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtHEmail2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHWebURL As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtHFTP As System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' Gender and marital status are server DropDownLists and are read through SelectedItem. The
    ''' other lists are HtmlSelect controls and are read through Items(SelectedIndex).
    ''' </summary>
    Protected WithEvents selGender As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtBirthday As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selMaritalStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAnniversary As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSpousesName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtNotes As System.Web.UI.WebControls.TextBox
    Protected WithEvents selPreferred As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents radAEmail As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radNEmail As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radAPhone As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radNPhone As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radAFax As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radNFax As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radAMail As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radNMail As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents txtDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtInstructions As System.Web.UI.WebControls.TextBox
    'Contact Login
    Protected WithEvents txtUsername As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPassword As System.Web.UI.HtmlControls.HtmlInputPassword
    Protected WithEvents txtPassConfirm As System.Web.UI.HtmlControls.HtmlInputPassword
    Protected WithEvents chkLogon As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtManageProfile As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txBFax1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selMartialStatus As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Receives the JavaScript that Get_CategoryClassifications writes to pass the stored
    ''' classification levels to the browser.
    ''' </summary>
    Protected WithEvents ltrLevelArray As System.Web.UI.WebControls.Literal


    'Custom Control
    Private ucCustomControl1 As jalleVan.CustomContact1
    Private ucCustomControl2 As jalleVan.CustomContact2
    Private ucCustomControl3 As jalleVan.CustomContact3

    ''' <summary>
    ''' One settings object per page instance. The field initializers below copy its values when the
    ''' page object is constructed, before Init runs.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' Sets how many levels Setup_ClassificationLevels lists and the size of the JavaScript array
    ''' written by Get_CategoryClassifications.
    ''' </summary>
    Public intMaxClassificationLevel As Integer = oVelveRexGlobalSettings.NumClassificationLevel
    Dim blnCustomControlsEnabled As Boolean = oVelveRexGlobalSettings.EnableCustomControls
    Private intRegion As Integer = oVelveRexGlobalSettings.Region
    Private intDefaultOwnerID As Integer = oVelveRexGlobalSettings.DefaultOwnerID
    ''' <summary>
    ''' Default state and country names, used when nothing else selects them. Get_*Address replaces
    ''' them with stored values and Save_*Address with posted ones. Setup_States and Setup_Countries
    ''' accept either form: a numeric value is matched to the ID, any other value to the name.
    ''' </summary>
    Private strBSelectedState As String = oVelveRexGlobalSettings.DefaultStateName
    Private strHSelectedState As String = oVelveRexGlobalSettings.DefaultStateName
    Private strBSelectedCountry As String = oVelveRexGlobalSettings.DefaultCountryName
    Private strHSelectedCountry As String = oVelveRexGlobalSettings.DefaultCountryName
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' Shared SQL text buffer. Every query method overwrites it, so its value only means something
    ''' inside the method that just set it.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Guid.Empty until Page_Load parses the ID or Save_ContactDetails reads it back after saving.
    ''' The address, organization and category saves key their rows by it.
    ''' </summary>
    Private guidContactID As Guid
    Private guidOrganizationID As Guid
    ''' <summary>
    ''' Set only by Save_BusinessAddress and read by Save_ContactOrganizationInfo on the same
    ''' postback, which is why the business address is saved first. On a first load it stays
    ''' Guid.Empty.
    ''' </summary>
    Private guidAddressID As Guid
    ''' <summary>
    ''' Passed to SecurityCheck.RunCheck at the start of Page_Load. Every lock, ownership and save
    ''' step afterwards reads its UserID through late binding.
    ''' </summary>
    Private objUserDetails As Object
    Private objContactDetails As New AlreRen.velveRex.Library.ContactDetails
    Private objBusinessDetails As New AlreRen.velveRex.Library.BusinessDetails
    Private objDateFormat As New AlreRen.velveRex.Library.DateFormatTools
    ''' <summary>
    ''' Lookup IDs that the Setup_* methods compare against to preselect list items. They stay 0
    ''' unless Get_ContactDetails (first load) or Save_ContactDetails (postback) sets them, and 0 is
    ''' also the value of each "{Select Below}" placeholder.
    ''' </summary>
    Dim intGenderID As Integer
    Dim intMaritalID As Integer
    Dim intRatingID As Integer
    Dim intContactMethodID As Integer
    Dim intContactTypeID As Integer

    ''' <summary>
    ''' These public fields are set during Page_Load, and Page.DataBind at its end runs after all of
    ''' them have their values.
    ''' </summary>
    Public strPageTitle As String = "Contact Details"
    ''' <summary>
    ''' These are not counts. RecordCount sets each one to "*" when at least one matching row exists
    ''' and leaves it Nothing otherwise.
    ''' </summary>
    Public strAddressCount As String
    Public strOrganizationCount As String
    Public strCorrespondenceCount As String
    Public strNotesCount As String
    Public strContractCount As String
    Public strGroupOwner As String
    ''' <summary>
    ''' 1 means read-only, and Page_Load then skips every save on a postback. It is set by
    ''' CheckRecordLocked or CheckSecurityProfile and is 0 otherwise.
    ''' </summary>
    Public intReadonly As Integer
    ''' <summary>
    ''' Setup_Additional_Tabs drops this to 3 when the custom controls tab is hidden.
    ''' </summary>
    Public intMaxTopTabs As Integer = 4
    Public hshSystemLabels As New Hashtable

    Public Sub New()
        MyBase.New()
    End Sub


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()


        ' Runs before Load. Page_Load dereferences the custom controls only under the same
        ' EnableCustomControls flag, so they are never touched while Nothing.
        Setup_Additional_Tabs()
    End Sub

#End Region

    ''' <summary>
    ''' Contact.aspx[?ContactID=guid]: the first load shows the contact (locking it for the user) or an empty one; a
    ''' postback saves the contact, its business and home addresses, its organization and its classifications unless
    ''' the page is read-only, and hdnClose=1 then releases the lock and closes the window.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Response.Redirect with a single argument ends the request, so nothing below runs for a
        ' user who fails the check.
        Dim objSecurityCheck As New SecurityCheck
        If Not objSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If
        ' Set before any Get_ or Save_ method below formats or parses a date with this object.
        objDateFormat.Region = intRegion
        hshSystemLabels = oVelveRexGlobalSettings.SysLabels

        If Not Page.IsPostBack Then
            ' Without a ContactID the form opens blank for a new contact: guidContactID stays
            ' Guid.Empty, nothing is locked and no row is read.
            If Request.QueryString("ContactID") <> "" Then
                hdnContactID.Value = Request.QueryString("ContactID")
                ' New Guid throws FormatException if the query string value is not in GUID form.
                guidContactID = New Guid(hdnContactID.Value)
                ' Order matters. Get_ContactDetails fills hdnGroupOwnerID and the lookup IDs, and
                ' the address loads fill the selected state and country; the Setup_* calls at the
                ' end of Page_Load use all of these. The lock check runs last and can only raise
                ' intReadonly.
                Get_ContactDetails()
                Get_ContactOrganizationInfo()
                Get_BusinessAddress()
                Get_HomeAddress()
                CheckRecordLocked()
            End If
            ' OrElse keeps CInt from seeing a non-numeric value. Example: a new contact has an
            ' empty hidden field, IsNumeric("") is False, so DefaultOwnerID is used. A stored
            ' owner of 0 is replaced the same way.
            If Not IsNumeric(hdnGroupOwnerID.Value) OrElse CInt(hdnGroupOwnerID.Value) = 0 Then
                hdnGroupOwnerID.Value = intDefaultOwnerID
            End If
            ' A contact's creator skips the profile check, so group membership and edit rights
            ' never make the page read-only for them; the record lock still applies. For a new
            ' contact UserCreated returns False, so CheckSecurityProfile decides whether the add
            ' screen is allowed.
            If Not UserCreated() Then CheckSecurityProfile()
        Else
            ' On postback the ID comes from the hidden field. It holds the value loaded on first
            ' display or the one assigned by an earlier save.
            If hdnContactID.Value <> "" Then guidContactID = New Guid(hdnContactID.Value)
            ' CheckRecordLocked runs only on the first load, so on a postback intReadonly is set
            ' only by this profile check.
            If Not UserCreated() Then CheckSecurityProfile()
            If intReadonly <> 1 Then
                ' GetOrganizationName refreshes hdnOrganization from the stored name, so
                ' Save_BusinessAddress names the business address after the linked organization.
                If hdnOrganizationID.Value <> "" Then
                    guidOrganizationID = New Guid(hdnOrganizationID.Value)
                    GetOrganizationName()
                End If
                ' This order is required. Save_ContactDetails puts the contact's ID into
                ' guidContactID and hdnContactID, which the later saves key on.
                ' Save_BusinessAddress sets guidAddressID, which Save_ContactOrganizationInfo
                ' links. The category save deletes and reinserts rows by the same ID.
                Save_ContactDetails()
                Save_BusinessAddress()
                Save_HomeAddress()
                Save_ContactOrganizationInfo()
                Save_CategoryClassifications()
            End If
            ' The close check comes after the saves, so a close request still stores the posted
            ' changes unless the page is read-only.
            If IsNumeric(hdnClose.Value) AndAlso CInt(hdnClose.Value) = 1 Then
                UnlockRecord()
                Response.Redirect("close.htm")
            End If
        End If

        ' Repeated outside the branches because on a first load hdnOrganizationID is filled only
        ' by Get_ContactOrganizationInfo above.
        If hdnOrganizationID.Value <> "" Then guidOrganizationID = New Guid(hdnOrganizationID.Value)
        If blnCustomControlsEnabled Then
            ' For a contact that is still unsaved both values are Guid.Empty; after a save on this
            ' postback they carry the IDs just stored.
            For Each ucCustomControl As Object In New Object() {ucCustomControl1, ucCustomControl2, ucCustomControl3}
                ucCustomControl.ContactID = guidContactID
                ucCustomControl.OrganizationID = guidOrganizationID
            Next
        End If
        ' The photo and tab markers need a stored contact, and a blank ID means none has been
        ' saved yet.
        If hdnContactID.Value <> "" Then
            GetContactPhoto()
            RecordCount()
        End If
        ' Every list is rebuilt on each request, after the saves above, so the preselected items
        ' come from the values just loaded or saved.
        GetGroupOwner()
        Get_CategoryClassifications()
        Setup_Rating()
        Setup_Gender()
        Setup_MaritalStatus()
        Setup_ContactMethods()
        Setup_ContactType()
        Setup_Countries()
        Setup_States()
        Setup_PrimaryCategory()
        Setup_SecondaryCategory()
        Setup_ClassificationLevels()
        BuildMenu()
        ' Evaluates the page's data-binding expressions. It runs last so they see the values set
        ' by everything above.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' The fourth tab (tabs1_4, sidetab4) holds 005's custom contact controls when EnableCustomControls is on,
    ''' and is hidden otherwise. They are loaded in Init so that they take part in the postback; the page's Load
    ''' gives them ContactID and OrganizationID before their own Load runs.
    ''' </summary>
    Sub Setup_Additional_Tabs()
        If blnCustomControlsEnabled Then
            ucCustomControl1 = LoadControl("~/modules/jalleVan/CustomContact1.ascx")
            ucCustomControl2 = LoadControl("~/modules/jalleVan/CustomContact2.ascx")
            ucCustomControl3 = LoadControl("~/modules/jalleVan/CustomContact3.ascx")
            For Each ucCustomControl As Object In New Object() {ucCustomControl1, ucCustomControl2, ucCustomControl3}
                ucCustomControl.ConnectionString = strConnect
                ucCustomControl.Region = intRegion
                sidetab4.Controls.Add(ucCustomControl)
            Next
        Else
            tabs1_4.Visible = False
            sidetab4.Visible = False
            intMaxTopTabs = 3
        End If
    End Sub

    ''' <summary>
    ''' Loads the menu user control, fills it with menu XML read from disk and adds it to plc1 on
    ''' every request.
    ''' </summary>
    Sub BuildMenu()

        Dim oControlLoader As System.Web.UI.UserControl 'Declare a Control Loader
        oControlLoader = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx") 'Load the control
        ' LoadControl returns a new instance on each call; the fixed ID keeps the control's naming
        ' the same from one request to the next.
        oControlLoader.ID = "VM1"


        'Build Menu
        Dim xmlMenu As XmlDocument
        Dim xmlNodeLookup As XmlNodeList
        Dim strVelveRexURL As String
        Dim strPath As String = Request.PhysicalPath

        strVelveRexURL = oVelveRexGlobalSettings.VelveRexURL

        xmlMenu = New XmlDocument
        ' The menu file sits in a menus folder beside the requested page. Example: a PhysicalPath
        ' ending "\site\Contact.aspx" is cut after its last backslash to "...\site\", and
        ' "menus\general_Menu.xml" is appended. A start of -1 makes InStrRev search from the end.
        xmlMenu.Load(Left(strPath, InStrRev(strPath, "\", -1, 1)) & "menus\general_Menu.xml")

        xmlNodeLookup = xmlMenu.GetElementsByTagName("MenuItem")
        ' Every "[BASEURL]" token in the whole document is replaced with the configured
        ' VelveRexURL before the text goes to the control. The cast throws InvalidCastException if
        ' the loaded control is not an ixvadorMenuControl.
        CType(oControlLoader, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = Replace(xmlMenu.OuterXml, "[BASEURL]", strVelveRexURL)
        oControlLoader.Visible = True

        plc1.Controls.Add(oControlLoader)

    End Sub

    Sub CheckRecordLocked()
        Dim objResults As System.Data.SqlClient.SqlDataReader
        Dim SQLcommand As String

        If hdnContactID.Value <> "" Then

            strSQL = "Select RecordLockedBy From tbl_VCRMContact  WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0 AND RecordLockedBy <> @UserID) AND (ContactID = @ContactID)"

            Dim db As New SqlDatabase(strConnect)

            Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
            db.AddInParameter(objDbCommand, "UserID", SqlDbType.Int, objUserDetails.UserID)

            objResults = db.ExecuteReader(objDbCommand)

            If objResults.Read Then


                intReadonly = 1

            Else

                ' The WHERE clause repeats the free-or-mine test. If another user claimed the lock
                ' between the two statements, or no row has this ID, no row changes.
                SQLcommand = "Update tbl_VCRMContact Set RecordLockedBy = @UserID WHERE ContactID = @ContactID AND (RecordLockedBy IS NULL OR RecordLockedBy = 0 OR RecordLockedBy = @UserID)"
                Dim objUpdateCommand As DbCommand = db.GetSqlStringCommand(SQLcommand)
                db.AddInParameter(objUpdateCommand, "UserID", SqlDbType.Int, objUserDetails.UserID)
                db.AddInParameter(objUpdateCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
                Dim intReturnCode As Integer = db.ExecuteNonQuery(objUpdateCommand)
                ' Zero rows affected means the lock could not be taken, so the page opens
                ' read-only.
                If intReturnCode = 0 Then intReadonly = 1

            End If

            objResults.Close()
            objResults = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Releases the lock only if this user holds it; a lock held by another user is left alone.
    ''' Page_Load calls it just before redirecting to close the window.
    ''' </summary>
    Sub UnlockRecord()

        If hdnContactID.Value <> "" Then
            Dim db As New SqlDatabase(strConnect)

            strSQL = "Update tbl_VCRMContact Set RecordLockedBy = 0 WHERE ContactID = @ContactID AND RecordLockedBy = @UserID"

            Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
            db.AddInParameter(objDbCommand, "UserID", SqlDbType.Int, CInt(objUserDetails.UserID))

            Dim intReturnCode As Integer = db.ExecuteNonQuery(objDbCommand)

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the stored CreatedBy equals the current UserID. With a blank contact
    ''' ID it returns False without querying.
    ''' </summary>
    Function UserCreated() As Boolean
        Dim retval As Boolean = False
        Dim objResults As System.Data.SqlClient.SqlDataReader

        If hdnContactID.Value <> "" Then

            strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ContactID"
            strSQL = strSQL & " And CreatedBy = @CreatedBy"
            Dim db As New SqlDatabase(strConnect)
            Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
            db.AddInParameter(objDbCommand, "CreatedBy", SqlDbType.Int, objUserDetails.UserID)
            objResults = db.ExecuteReader(objDbCommand)

            If objResults.Read Then
                retval = True
            End If

            objResults.Close()
            objResults = Nothing
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Sets the tab markers for an existing contact. Each query only checks whether a first row
    ''' exists and sets the matching field to "*" when it does; nothing is actually counted.
    ''' </summary>
    Sub RecordCount()

        'Get Address Count
        Dim objResults As SqlDataReader
        Dim objDbCommand As DbCommand
        Dim db As New SqlDatabase(strConnect)

        ' AddressNumber > 2 leaves out the business (1) and home (2) addresses edited on this
        ' page, so the marker shows only when further addresses exist.
        strSQL = "Select AddressID From tbl_VCRMAddresses " & _
                 " Where ParentID = @ContactID And ParentTypeID = 2 And AddressNumber > 2"

        objDbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
        objResults = db.ExecuteReader(objDbCommand)
        If objResults.Read Then
            strAddressCount = "*"
        End If
        objResults.Close()
        objResults = Nothing

        'Get Organization Count
        strSQL = "Select OrganizationID From tbl_VCRMContactOrganization " & _
                  " INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID " & _
                  " Where ContactID = @ContactID And AddressTypeID = 1 And AddressNumber > 2"
        ' The organization marker follows the same rule: only links whose address has
        ' AddressTypeID 1 and an AddressNumber above 2 set it.
        objDbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
        objResults = db.ExecuteReader(objDbCommand)
        If objResults.Read Then
            strOrganizationCount = "*"
        End If
        objResults.Close()
        objResults = Nothing

        'Get Correspondence Count
        strSQL = "Select CorrespondenceID From tbl_VCRMCorrespondence " & _
                 " Where ContactID = @ContactID"
        objDbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
        objResults = db.ExecuteReader(objDbCommand)
        If objResults.Read Then
            strCorrespondenceCount = "*"
        End If
        objResults.Close()
        objResults = Nothing

        'Get Note Count
        strSQL = "Select NoteID From tbl_VCRMNotes " & _
         " Where ParentID = @ContactID And ParentTypeID = 2"

        objDbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
        objResults = db.ExecuteReader(objDbCommand)
        If objResults.Read Then
            strNotesCount = "*"
        End If
        objResults.Close()
        objResults = Nothing


        'Get Contract Count
        strSQL = "Select ContractID From tbl_VCRMContracts " & _
                 " Where ContactID = @ContactID"

        objDbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
        objResults = db.ExecuteReader(objDbCommand)
        If objResults.Read Then
            strContractCount = "*"
        End If
        objResults.Close()
        objResults = Nothing


    End Sub

    ''' <summary>
    ''' Sets intReadonly for users who did not create the contact; it never clears it.
    ''' Administrators return before any test. For an existing contact, a user outside the owning
    ''' group, or inside it without edit rights, gets a read-only page. Because of ElseIf, edit
    ''' rights are checked only when membership holds. For a new contact, a user whose
    ''' UserHasSecurityGroup is empty is redirected.
    ''' </summary>
    Sub CheckSecurityProfile()
        Dim objSecurityProfile As New AlreRen.velveRex.Library.SecurityProfile
        objSecurityProfile.ConnectionString = strConnect
        objSecurityProfile.UserID = objUserDetails.UserID

        'Get Security Profile
        Dim objSecurity As New SecurityCheck
        objSecurity.UserID = objUserDetails.UserID


        'Allow Administrator Access
        If objSecurity.IsAdministrator Then
            Return
        End If

        If hdnContactID.Value <> "" Then
            'If user is not apart of the owning security group
            'Make readonly
            If objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerID.Value) = False Then
                intReadonly = 1

            ElseIf objSecurityProfile.CanEditRecords = False Then 'Check If user has edit ability
                intReadonly = 1

            End If

        Else
            'Check if user has access to the add contact screen
            If objSecurityProfile.UserHasSecurityGroup = "" Then
                ' The redirect ends the request, so Page_Load never reaches the saves.
                Response.Redirect("Denied.aspx")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Copies the linked organization's Name1 into hdnOrganization. If no row matches, the posted
    ''' value is kept.
    ''' </summary>
    Sub GetOrganizationName()
        Dim objResults As SqlDataReader

        strSQL = "Select Name1 From tbl_VCRMOrganization " & _
                 "Where OrganizationID = @OrganizationID"

        Dim db As New SqlDatabase(strConnect)

        Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "OrganizationID", SqlDbType.NVarChar, hdnOrganizationID.Value)

        objResults = db.ExecuteReader(objDbCommand)

        If objResults.Read Then
            hdnOrganization.Value = objResults.Item("Name1")
        End If

        objResults.Close()
        objResults = Nothing
    End Sub

    ''' <summary>
    ''' Loads the contact through ContactDetails and copies each value into its form control. Lookup
    ''' IDs go into fields instead, because the lists are built later by the Setup_* methods.
    ''' Returns whether the library found the contact.
    ''' </summary>
    Function Get_ContactDetails() As Boolean
        Dim blnFound As Boolean = False
        objContactDetails.ConnectionString = strConnect
        objContactDetails.ContactID = guidContactID

        blnFound = objContactDetails.Get_ContactDetails

        txtUsername.Value = objContactDetails.Username
        ' The stored password is not written to the form; a fixed placeholder fills the box.
        ' Save_ContactDetails assigns a password only when the box and its confirmation match
        ' exactly.
        txtPassword.Value = "dummypassword"
        chkLogon.Checked = objContactDetails.CanLogon

        txtSalutation.Value = objContactDetails.Salutation
        txtFirstName.Value = objContactDetails.FirstName
        txtMiddleName.Value = objContactDetails.MiddleName
        txtLastName.Value = objContactDetails.LastName
        txtKnownAs.Value = objContactDetails.KnownAs
        txtPostnominals.Value = objContactDetails.Postnominals

        ' A year-0001 date is DateTime's default value and means no date is stored, so the box
        ' stays empty. Example: a Birthday of 17 May 1980 formats as "1980-05-17" and is shown in
        ' the region's short format.
        If Format(objContactDetails.Birthday, "yyyy-MM-dd") <> "0001-01-01" Then
            txtBirthday.Value = objDateFormat.DisplayShortFormat(objContactDetails.Birthday)
        End If

        If Format(objContactDetails.Anniversary, "yyyy-MM-dd") <> "0001-01-01" Then
            txtAnniversary.Value = objDateFormat.DisplayShortFormat(objContactDetails.Anniversary)
        End If

        txtNotes.Text = objContactDetails.Notes
        intGenderID = objContactDetails.GenderID
        intMaritalID = objContactDetails.MaritalID
        intRatingID = objContactDetails.RatingID
        txtSpousesName.Value = objContactDetails.SpousesName
        intContactMethodID = objContactDetails.ContactMethodID
        intContactTypeID = objContactDetails.ContactTypeID

        ' The scheduled maintenance date uses DisplayFormat rather than the short format used for
        ' birthday and anniversary.
        If Format(objContactDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
            txtDate.Value = objDateFormat.DisplayFormat(objContactDetails.ScheduledMaintenance)
        End If

        txtInstructions.Text = objContactDetails.ScheduledMaintenanceNotes
        hdnGroupOwnerID.Value = objContactDetails.OwningGroupID

        chkTrackName.Checked = objContactDetails.TrackName
        chkTrackJob.Checked = objContactDetails.TrackJob

        ' Each Do-Not flag checks exactly one radio of its pair: the N radio when True, the A
        ' radio otherwise.
        If objContactDetails.DoNotEMail = True Then
            radNEmail.Checked = True
        Else
            radAEmail.Checked = True
        End If

        If objContactDetails.DoNotMail = True Then
            radNMail.Checked = True
        Else
            radAMail.Checked = True
        End If

        If objContactDetails.DoNotPhone = True Then
            radNPhone.Checked = True
        Else
            radAPhone.Checked = True
        End If

        If objContactDetails.DoNotFax = True Then
            radNFax.Checked = True
        Else
            radAFax.Checked = True
        End If

        Return blnFound
    End Function

    ''' <summary>
    ''' Copies the posted form into a ContactDetails object and saves it. It then adopts the saved
    ''' ID and lookup IDs for the rest of the request and stores any uploaded photo. While
    ''' guidContactID is still Guid.Empty, the library receives a contact with no ID.
    ''' </summary>
    Sub Save_ContactDetails()
        objContactDetails.ConnectionString = strConnect
        objContactDetails.ContactID = guidContactID
        objContactDetails.CreatedBy = objUserDetails.UserID
        objContactDetails.LastUpdatedBy = objUserDetails.UserID
        objContactDetails.Username = txtUsername.Value
        objContactDetails.CanLogon = chkLogon.Checked

        ' String.Compare is a .NET method and stays case-sensitive despite Option Compare Text. If
        ' the two boxes differ, including a blank confirmation, Password is not assigned in this
        ' save.
        If String.Compare(txtPassword.Value, txtPassConfirm.Value) = 0 Then
            objContactDetails.Password = txtPassword.Value
        End If

        objContactDetails.Salutation = txtSalutation.Value
        objContactDetails.FirstName = txtFirstName.Value
        objContactDetails.MiddleName = txtMiddleName.Value
        objContactDetails.LastName = txtLastName.Value
        objContactDetails.KnownAs = txtKnownAs.Value
        objContactDetails.Postnominals = txtPostnominals.Value

        ' For a single-selection HtmlSelect with nothing chosen, SelectedIndex is 0, so the
        ' placeholder's value 0 is saved. The text value is converted to the integer property
        ' implicitly, so a non-numeric value throws.
        objContactDetails.RatingID = selRating.Items(selRating.SelectedIndex).Value
        objContactDetails.GenderID = selGender.SelectedItem.Value
        objContactDetails.MaritalID = selMaritalStatus.SelectedItem.Value

        ' A blank date box leaves the property unassigned. CorrectFormat first rewrites the
        ' region-formatted text, and CDate throws InvalidCastException on text it cannot read as a
        ' date.
        If txtAnniversary.Value <> "" Then
            objContactDetails.Anniversary = CDate(objDateFormat.CorrectFormat(txtAnniversary.Value))
        End If

        If txtBirthday.Value <> "" Then
            objContactDetails.Birthday = CDate(objDateFormat.CorrectFormat(txtBirthday.Value))
        End If

        objContactDetails.SpousesName = txtSpousesName.Value
        objContactDetails.Notes = txtNotes.Text

        objContactDetails.ContactTypeID = selContactType.Items(selContactType.SelectedIndex).Value
        objContactDetails.ContactMethodID = selPreferred.Items(selPreferred.SelectedIndex).Value


        ' Only the N radios are read, and each flag is only ever set to True here. When the A
        ' radio is checked, the flag keeps whatever value the object already held.
        If radNEmail.Checked = True Then
            objContactDetails.DoNotEMail = True
        End If

        If radNMail.Checked = True Then
            objContactDetails.DoNotMail = True
        End If

        If radNFax.Checked = True Then
            objContactDetails.DoNotFax = True
        End If

        If radNPhone.Checked = True Then
            objContactDetails.DoNotPhone = True
        End If

        objContactDetails.TrackName = chkTrackName.Checked
        objContactDetails.TrackJob = chkTrackJob.Checked
        ' Page_Load has already defaulted this value when the hidden field was blank on the first
        ' load.
        objContactDetails.OwningGroupID = hdnGroupOwnerID.Value

        If txtDate.Value <> "" Then
            objContactDetails.ScheduledMaintenance = CDate(objDateFormat.CorrectFormat(txtDate.Value))
        End If

        objContactDetails.ScheduledMaintenanceNotes = txtInstructions.Text

        objContactDetails.Set_ContactDetails()
        ' ContactID is read back after saving so that a contact created on this postback is known
        ' by its new ID. Later saves use guidContactID and the queries use hdnContactID.Value, so
        ' both are updated.
        guidContactID = objContactDetails.ContactID
        hdnContactID.Value = guidContactID.ToString

        ' Copied back so the Setup_* lists preselect what was just saved.
        intRatingID = objContactDetails.RatingID
        intGenderID = objContactDetails.GenderID
        intMaritalID = objContactDetails.MaritalID
        intContactMethodID = objContactDetails.ContactMethodID
        intContactTypeID = objContactDetails.ContactTypeID

        ' Runs after hdnContactID is set, because the photo insert builds its key from that field.
        SaveContactPhoto()

    End Sub

    ''' <summary>
    ''' Saves the contact's primary organization link in slot 1, the slot
    ''' Get_ContactOrganizationInfo reads. It needs guidContactID from Save_ContactDetails and
    ''' guidAddressID from Save_BusinessAddress on the same request.
    ''' </summary>
    Sub Save_ContactOrganizationInfo()
        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = 1
        objBusinessDetails.OrganizationID = guidOrganizationID

        ' With no organization ID, only the name from hdnOrganization is passed. With an ID, Name1
        ' is left unset and the ID identifies the organization.
        If hdnOrganizationID.Value = "" Then
            objBusinessDetails.Name1 = hdnOrganization.Value
        End If

        objBusinessDetails.IsPrimaryOrganization = True
        objBusinessDetails.AddressID = guidAddressID
        objBusinessDetails.CreatedBy = objUserDetails.UserID
        objBusinessDetails.LastUpdatedBy = objUserDetails.UserID
        objBusinessDetails.JobTitle = txtJobTitle.Value

        objBusinessDetails.EmployeeID = hdnEmployeeID.Value
        objBusinessDetails.AssistantName = hdnAssistantName.Value
        objBusinessDetails.AssistantPhone = hdnAssistantPhone.Value
        objBusinessDetails.ManagerName = hdnManagerName.Value
        objBusinessDetails.ManagerPhone = hdnManagerPhone.Value

        objBusinessDetails.OrganizationLevel1 = hdnOrgLevel1.Value
        objBusinessDetails.OrganizationLevel2 = hdnOrgLevel2.Value
        objBusinessDetails.OrganizationLevel3 = hdnOrgLevel3.Value
        objBusinessDetails.OrganizationLevel4 = hdnOrgLevel4.Value

        ' The scheduled maintenance date and notes are also written to the organization link, with
        ' the same values the contact and the addresses receive.
        If txtDate.Value <> "" Then
            objBusinessDetails.ScheduledMaintenance = CDate(objDateFormat.CorrectFormat(txtDate.Value))
        End If

        objBusinessDetails.ScheduledMaintenanceNotes = txtInstructions.Text
        objBusinessDetails.SetContactOrganization()
    End Sub

    ''' <summary>
    ''' Loads organization slot 1 and copies its values into hidden fields and the job title box.
    ''' These are what a later postback sends back to Save_ContactOrganizationInfo.
    ''' </summary>
    Sub Get_ContactOrganizationInfo()
        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = 1
        objBusinessDetails.GetContactOrganization()

        ' The hidden ID is written only for a linked organization, so an unlinked contact keeps a
        ' blank field, which Page_Load and Save_ContactOrganizationInfo read as no organization.
        If Not objBusinessDetails.OrganizationID.Equals(Guid.Empty) Then
            hdnOrganizationID.Value = objBusinessDetails.OrganizationID.ToString
        End If

        hdnOrganization.Value = objBusinessDetails.Name1
        hdnAddressID.Value = objBusinessDetails.AddressID.ToString
        txtJobTitle.Value = objBusinessDetails.JobTitle

        hdnEmployeeID.Value = objBusinessDetails.EmployeeID
        hdnOrgLevel1.Value = objBusinessDetails.OrganizationLevel1
        hdnOrgLevel2.Value = objBusinessDetails.OrganizationLevel2
        hdnOrgLevel3.Value = objBusinessDetails.OrganizationLevel3
        hdnOrgLevel4.Value = objBusinessDetails.OrganizationLevel4

        hdnAssistantName.Value = objBusinessDetails.AssistantName
        hdnAssistantPhone.Value = objBusinessDetails.AssistantPhone
        hdnManagerName.Value = objBusinessDetails.ManagerName
        hdnManagerPhone.Value = objBusinessDetails.ManagerPhone

    End Sub

    ''' <summary>
    ''' The business address is AddressNumber 1 with AddressTypeID 1. Save_BusinessAddress writes
    ''' the same pair, and RecordCount treats numbers above 2 as further addresses.
    ''' </summary>
    Sub Get_BusinessAddress()
        Dim objAddress As New AlreRen.velveRex.Library.AddressDetails
        objAddress.ConnectionString = strConnect
        objAddress.ParentID = guidContactID
        objAddress.ParentTypeID = ParentType.Contact
        objAddress.AddressNumber = 1
        objAddress.AddressTypeID = 1
        objAddress.Get_AddressDetails()

        txtBStreet1.Value = objAddress.Address1
        txtBStreet2.Value = objAddress.Address2
        txtBStreet3.Value = objAddress.Address3
        txtBCity.Value = objAddress.City
        ' State and country go into fields rather than the lists because Setup_States and
        ' Setup_Countries build the lists later in Page_Load and use these values to select an
        ' item.
        strBSelectedState = objAddress.StateID
        txtBPCode.Value = objAddress.Zip
        strBSelectedCountry = objAddress.CountryID
        txtBPhone1.Value = objAddress.Telephone1
        txtBPhone2.Value = objAddress.Telephone2
        txtBPhone3.Value = objAddress.Telephone3
        txtBFax1.Value = objAddress.Fax1
        txtBFax2.Value = objAddress.Fax2
        txtBEmail1.Value = objAddress.EmailAddress1
        txtBEmail2.Value = objAddress.EmailAddress2
        txtBWebURL.Value = objAddress.WebSiteURL
        txtBFTP.Value = objAddress.FTPSiteURL
        chkBMailingAddress.Checked = objAddress.IsMailingAddress
        chkBPrivate.Checked = objAddress.IsPrivate
        ' Only the business address carries the organization link flag.
        chkLinkOrganization.Checked = objAddress.LinkToOrganization


    End Sub

    ''' <summary>
    ''' Same as the business load, but for AddressNumber 2 and AddressTypeID 2, filling the H
    ''' controls and with no organization link flag.
    ''' </summary>
    Sub Get_HomeAddress()
        Dim objAddress As New AlreRen.velveRex.Library.AddressDetails
        objAddress.ConnectionString = strConnect
        objAddress.ParentID = guidContactID
        objAddress.ParentTypeID = ParentType.Contact
        objAddress.AddressNumber = 2
        objAddress.AddressTypeID = 2
        objAddress.Get_AddressDetails()

        txtHStreet1.Value = objAddress.Address1
        txtHStreet2.Value = objAddress.Address2
        txtHStreet3.Value = objAddress.Address3
        txtHCity.Value = objAddress.City
        strHSelectedState = objAddress.StateID
        txtHPCode.Value = objAddress.Zip
        strHSelectedCountry = objAddress.CountryID
        txtHPhone1.Value = objAddress.Telephone1
        txtHPhone2.Value = objAddress.Telephone2
        txtHPhone3.Value = objAddress.Telephone3
        txtHFax1.Value = objAddress.Fax1
        txtHFax2.Value = objAddress.Fax2
        txtHEmail1.Value = objAddress.EmailAddress1
        txtHEmail2.Value = objAddress.EmailAddress2
        txtHWebURL.Value = objAddress.WebSiteURL
        txtHFTP.Value = objAddress.FTPSiteURL
        chkHMailingAddress.Checked = objAddress.IsMailingAddress
        chkHPrivate.Checked = objAddress.IsPrivate

    End Sub

    ''' <summary>
    ''' Writes the posted business address to slot 1 and keeps the resulting AddressID in
    ''' guidAddressID for Save_ContactOrganizationInfo.
    ''' </summary>
    Sub Save_BusinessAddress()
        Dim objAddress As New AlreRen.velveRex.Library.AddressDetails

        objAddress.ConnectionString = strConnect
        objAddress.ParentID = guidContactID
        objAddress.ParentTypeID = ParentType.Contact
        objAddress.AddressNumber = 1
        objAddress.AddressTypeID = 1
        objAddress.CreatedBy = objUserDetails.UserID
        objAddress.LastUpdatedBy = objUserDetails.UserID
        ' The address is named after the organization. On a postback with an organization ID,
        ' GetOrganizationName has just refreshed hdnOrganization.
        objAddress.AddressName = hdnOrganization.Value
        objAddress.IsMailingAddress = chkBMailingAddress.Checked
        objAddress.IsPrivate = chkBPrivate.Checked
        objAddress.Address1 = txtBStreet1.Value
        objAddress.Address2 = txtBStreet2.Value
        objAddress.Address3 = txtBStreet3.Value
        objAddress.City = txtBCity.Value
        ' The state comes from the raw posted value rather than from selBStates' own selection, so
        ' it need not be one of the items the list was rendered with.
        objAddress.StateID = Request.Form("selBStates")
        objAddress.Zip = txtBPCode.Value
        objAddress.CountryID = selBCountries.Items(selBCountries.SelectedIndex).Value
        objAddress.Telephone1 = txtBPhone1.Value
        objAddress.Telephone2 = txtBPhone2.Value
        objAddress.Telephone3 = txtBPhone3.Value
        objAddress.Fax1 = txtBFax1.Value
        objAddress.Fax2 = txtBFax2.Value
        objAddress.EmailAddress1 = txtBEmail1.Value
        objAddress.EmailAddress2 = txtBEmail2.Value
        objAddress.WebSiteURL = txtBWebURL.Value
        objAddress.FTPSiteURL = txtBFTP.Value
        objAddress.LinkToOrganization = chkLinkOrganization.Checked

        If txtDate.Value <> "" Then
            objAddress.ScheduledMaintenance = CDate(objDateFormat.CorrectFormat(txtDate.Value))
        End If

        objAddress.Set_AddressDetails()
        guidAddressID = objAddress.AddressID

        ' Kept so that Setup_States and Setup_Countries reselect the posted state and country when
        ' the lists are rebuilt.
        strBSelectedState = Request.Form("selBStates")
        strBSelectedCountry = selBCountries.Items(selBCountries.SelectedIndex).Value

    End Sub

    ''' <summary>
    ''' Mirrors Save_BusinessAddress for slot 2. The name is fixed, there is no organization link
    ''' flag and the resulting AddressID is not kept.
    ''' </summary>
    Sub Save_HomeAddress()
        Dim objAddress As New AlreRen.velveRex.Library.AddressDetails

        objAddress.ConnectionString = strConnect
        objAddress.ParentID = guidContactID
        objAddress.ParentTypeID = ParentType.Contact
        objAddress.AddressNumber = 2
        objAddress.AddressTypeID = 2
        objAddress.CreatedBy = objUserDetails.UserID
        objAddress.LastUpdatedBy = objUserDetails.UserID
        objAddress.AddressName = "Alternate Primary"
        objAddress.IsMailingAddress = chkHMailingAddress.Checked
        objAddress.IsPrivate = chkHPrivate.Checked
        objAddress.Address1 = txtHStreet1.Value
        objAddress.Address2 = txtHStreet2.Value
        objAddress.Address3 = txtHStreet3.Value
        objAddress.City = txtHCity.Value
        objAddress.StateID = Request.Form("selHStates")
        objAddress.Zip = txtHPCode.Value
        objAddress.CountryID = selHCountries.Items(selHCountries.SelectedIndex).Value
        objAddress.Telephone1 = txtHPhone1.Value
        objAddress.Telephone2 = txtHPhone2.Value
        objAddress.Telephone3 = txtHPhone3.Value
        objAddress.Fax1 = txtHFax1.Value
        objAddress.Fax2 = txtHFax2.Value
        objAddress.EmailAddress1 = txtHEmail1.Value
        objAddress.EmailAddress2 = txtHEmail2.Value
        objAddress.WebSiteURL = txtHWebURL.Value
        objAddress.FTPSiteURL = txtHFTP.Value

        If txtDate.Value <> "" Then
            objAddress.ScheduledMaintenance = CDate(objDateFormat.CorrectFormat(txtDate.Value))
        End If

        objAddress.Set_AddressDetails()
        strHSelectedState = Request.Form("selHStates")
        strHSelectedCountry = selHCountries.Items(selHCountries.SelectedIndex).Value

    End Sub

    ''' <summary>
    ''' Removes every classification row for the contact so that Save_CategoryClassifications can
    ''' write the posted set from scratch.
    ''' </summary>
    Sub Delete_CategoryClassifications()
        Dim intReturnCode As Integer

        strSQL = "Delete From tbl_VCRMContactCategory " & _
                 " Where ContactID = @ContactID"

        Dim db As New SqlDatabase(strConnect)
        Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)

        intReturnCode = db.ExecuteNonQuery(objDbCommand)

    End Sub

    ''' <summary>
    ''' Parses hdnCategoryList and writes one row per level. Example: "4,7;0;9" gives level 1 with
    ''' primary 4 and secondary 7, skips level 2 because its primary is 0, and gives level 3 with
    ''' primary 9 and secondary 0. LevelID is the position in the list, so a skipped level leaves a
    ''' gap instead of shifting later ones.
    ''' </summary>
    Sub Save_CategoryClassifications()
        Dim aryTemp() As String
        Dim aryTemp2() As String
        Dim x As Integer
        Dim intReturnCode As Integer
        Dim strFields As String
        Dim strValues As String
        Dim intPrimaryMemberID, intSecondaryMemberID As Integer

        ' A blank list returns before the delete, so the stored classifications stay unchanged.
        If hdnCategoryList.Value = "" Then
            Exit Sub
        End If

        Delete_CategoryClassifications()

        aryTemp = Split(hdnCategoryList.Value, ";")
        Dim db As New SqlDatabase(strConnect)

        For x = 0 To UBound(aryTemp)
            aryTemp2 = Split(aryTemp(x), ",")
            ' The text is converted to Integer implicitly. A segment that is empty (such as one
            ' after a trailing semicolon) or not numeric throws InvalidCastException.
            intPrimaryMemberID = aryTemp2(0)

            ' A segment without a comma has no secondary category and stores 0.
            If UBound(aryTemp2) > 0 Then
                intSecondaryMemberID = aryTemp2(1)
            Else
                intSecondaryMemberID = 0
            End If

            If intPrimaryMemberID <> 0 Then
                strFields = "(LevelID, ContactID, PrimaryCategoryID, SecondaryCategoryID)"
                strValues = "(@LevelID, @ContactID, @PrimaryCategoryID, @SecondaryCategoryID)"
                strSQL = "Insert Into tbl_VCRMContactCategory " & _
                         strFields & " Values " & strValues

                Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(objDbCommand, "LevelID", SqlDbType.Int, x + 1)
                ' The delete matched the ID as text from hdnContactID. The insert passes
                ' guidContactID, which Save_ContactDetails set to the same contact.
                db.AddInParameter(objDbCommand, "ContactID", SqlDbType.UniqueIdentifier, guidContactID)
                db.AddInParameter(objDbCommand, "PrimaryCategoryID", SqlDbType.Int, intPrimaryMemberID)
                db.AddInParameter(objDbCommand, "SecondaryCategoryID", SqlDbType.Int, intSecondaryMemberID)

                intReturnCode = db.ExecuteNonQuery(objDbCommand)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes the stored levels as JavaScript into ltrLevelArray. The array is declared with
    ''' intMaxClassificationLevel - 1 slots and filled in LevelID order at consecutive indexes from
    ''' 0. Example: with 3 levels and rows for LevelID 1 (4,7) and LevelID 3 (9,NULL), the output is
    ''' "new Array(2)", then [0] = '4,7' and [1] = '9,0'. The index follows row order, not LevelID.
    ''' </summary>
    Sub Get_CategoryClassifications()
        Dim objResults As SqlDataReader
        Dim intPrimaryID, intSecondaryID, x As Integer
        x = 0
        ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & (intMaxClassificationLevel - 1) & ");" & ControlChars.NewLine

        If hdnContactID.Value <> "" Then
            strSQL = "Select * From tbl_VCRMContactCategory " & _
                     " Where ContactID = @ContactID Order By LevelID"

            Dim db As New SqlDatabase(strConnect)
            Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)

            objResults = db.ExecuteReader(objDbCommand)

            If objResults.Read Then

                ' NULL category IDs are written as 0.
                If Not IsDBNull(objResults.Item("PrimaryCategoryID")) Then
                    intPrimaryID = objResults.Item("PrimaryCategoryID")
                Else
                    intPrimaryID = 0
                End If

                If Not IsDBNull(objResults.Item("SecondaryCategoryID")) Then
                    intSecondaryID = objResults.Item("SecondaryCategoryID")
                Else
                    intSecondaryID = 0
                End If

                ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & x & "] = '" & intPrimaryID & "," & intSecondaryID & "';" & ControlChars.NewLine

                ' The If above read the first row; this loop reads the rest.
                Do While objResults.Read
                    x = x + 1

                    If Not IsDBNull(objResults.Item("PrimaryCategoryID")) Then
                        intPrimaryID = objResults.Item("PrimaryCategoryID")
                    Else
                        intPrimaryID = 0
                    End If

                    If Not IsDBNull(objResults.Item("SecondaryCategoryID")) Then
                        intSecondaryID = objResults.Item("SecondaryCategoryID")
                    Else
                        intSecondaryID = 0
                    End If

                    ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & x & "] = '" & intPrimaryID & "," & intSecondaryID & "';" & ControlChars.NewLine


                Loop
            Else
                ' With no rows, the declaration alone is written again, this time without the
                ' trailing newline.
                ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & (intMaxClassificationLevel - 1) & ");"
            End If

            objResults.Close()
            objResults = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the contact already has a row with this exact primary and secondary pair,
    ''' at any level.
    ''' </summary>
    Function CategorySetExists(ByVal PrimaryID As Integer, ByVal SecondaryID As Integer) As Boolean
        Dim retval As Boolean = False
        Dim objResults As System.Data.SqlClient.SqlDataReader


        strSQL = "Select LevelID From tbl_VCRMContactCategory " & _
        " Where ContactID = @ContactID" & _
        " And PrimaryCategoryID = @PrimaryCategoryID" & _
        " And SecondaryCategoryID = @SecondaryCategoryID"
        Dim db As New SqlDatabase(strConnect)

        Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
        db.AddInParameter(objDbCommand, "PrimaryCategoryID", SqlDbType.Int, PrimaryID)
        db.AddInParameter(objDbCommand, "SecondaryCategoryID", SqlDbType.Int, SecondaryID)

        objResults = db.ExecuteReader(objDbCommand)

        If objResults.Read Then
            retval = True
        End If

        objResults.Close()
        objResults = Nothing

        Return retval
    End Function

    ''' <summary>
    ''' Lists "Level 1" to "Level N" with values 1 to N, where N is intMaxClassificationLevel. With
    ''' N of 0 or less the list is empty.
    ''' </summary>
    Sub Setup_ClassificationLevels()
        Dim x As Integer


        selClassification.Items.Clear()

        For x = 1 To intMaxClassificationLevel
            selClassification.Items.Add(New ListItem("Level " & x, x))
        Next
    End Sub

    ''' <summary>
    ''' Fills the rating list and selects the row whose RatingID matches intRatingID. x is the index
    ''' of the item just added. The placeholder is inserted at index 0 only after the loop, which
    ''' shifts the items without losing their Selected flag.
    ''' </summary>
    Sub Setup_Rating()
        Dim x As Integer
        Dim dbr As System.Data.SqlClient.SqlDataReader

        selRating.Items.Clear()
        strSQL = "Select * From tbl_VCRMRating"

        Dim db As New SqlDatabase(strConnect)

        dbr = db.ExecuteReader(CommandType.Text, strSQL)

        x = 0

        Do While dbr.Read
            selRating.Items.Add(New ListItem(dbr.Item("Rating"), dbr.Item("RatingID")))

            If CInt(dbr.Item("RatingID")) = intRatingID Then
                selRating.Items(x).Selected = True
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        selRating.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Same pattern as Setup_Rating for genders, matched against intGenderID.
    ''' </summary>
    Sub Setup_Gender()
        Dim x As Integer
        Dim dbr As System.Data.SqlClient.SqlDataReader

        selGender.Items.Clear()
        strSQL = "Select * From tbl_VCRMGender"

        Dim db As New SqlDatabase(strConnect)

        dbr = db.ExecuteReader(CommandType.Text, strSQL)

        x = 0

        Do While dbr.Read
            selGender.Items.Add(New ListItem(dbr.Item("Gender"), dbr.Item("GenderID")))

            If CInt(dbr.Item("GenderID")) = intGenderID Then
                selGender.Items(x).Selected = True
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        selGender.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Same pattern as Setup_Rating for marital status, matched against intMaritalID.
    ''' </summary>
    Sub Setup_MaritalStatus()
        Dim x As Integer
        Dim dbr As System.Data.SqlClient.SqlDataReader

        selMaritalStatus.Items.Clear()
        strSQL = "Select * From tbl_VCRMMaritalStatus"

        Dim db As New SqlDatabase(strConnect)

        dbr = db.ExecuteReader(CommandType.Text, strSQL)

        x = 0

        Do While dbr.Read
            selMaritalStatus.Items.Add(New ListItem(dbr.Item("MaritalStatus"), dbr.Item("MaritalID")))

            If CInt(dbr.Item("MaritalID")) = intMaritalID Then
                selMaritalStatus.Items(x).Selected = True
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        selMaritalStatus.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Lists primary categories alphabetically; no item is preselected here.
    ''' </summary>
    Sub Setup_PrimaryCategory()
        Dim dbr As System.Data.SqlClient.SqlDataReader

        selCategory1.Items.Clear()
        strSQL = "Select * From tbl_VCRMContactPrimaryCategory Order By PrimaryCategory"

        Dim db As New SqlDatabase(strConnect)

        dbr = db.ExecuteReader(CommandType.Text, strSQL)

        Do While dbr.Read
            selCategory1.Items.Add(New ListItem(dbr.Item("PrimaryCategory"), dbr.Item("PrimaryCategoryID")))
        Loop

        dbr.Close()
        dbr = Nothing

        selCategory1.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Only the placeholder is rendered from the server.
    ''' </summary>
    Sub Setup_SecondaryCategory()
        selCategory2.Items.Clear()
        selCategory2.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Same pattern as Setup_Rating with intContactMethodID, but with no placeholder. When nothing
    ''' matches, the single-selection list shows and posts its first method.
    ''' </summary>
    Sub Setup_ContactMethods()
        Dim x As Integer
        Dim dbr As System.Data.SqlClient.SqlDataReader

        selPreferred.Items.Clear()
        strSQL = "Select * From tbl_VCRMContactMethods"

        Dim db As New SqlDatabase(strConnect)

        dbr = db.ExecuteReader(CommandType.Text, strSQL)

        x = 0

        Do While dbr.Read
            selPreferred.Items.Add(New ListItem(dbr.Item("ContactMethod"), dbr.Item("ContactMethodID")))

            If CInt(dbr.Item("ContactMethodID")) = intContactMethodID Then
                selPreferred.Items(x).Selected = True
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

    End Sub

    ''' <summary>
    ''' Builds both state lists, each limited to the states of the selected country. A numeric
    ''' country is treated as a CountryID and written into the SQL as a number through CInt; any
    ''' other value is matched as a CountryName parameter. Example: "12" gives WHERE CountryID = 12,
    ''' while a default name from settings is matched by name.
    ''' </summary>
    Sub Setup_States()
        Dim dbr As System.Data.SqlClient.SqlDataReader
        Dim x As Integer = 0

        selBStates.Items.Clear()

        If IsNumeric(strBSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince" & _
                     " Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                     " Where tbl_VCRMStateProvince.CountryID = " & CInt(strBSelectedCountry) & _
                     " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince" & _
                                 " Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                                 " Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
        End If

        Dim db As New SqlDatabase(strConnect)

        Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        ' Added in both branches; the ID query simply does not reference it. Appending "" turns
        ' Nothing into an empty string.
        db.AddInParameter(objDbCommand, "CountryName", SqlDbType.NVarChar, strBSelectedCountry & "")

        dbr = db.ExecuteReader(objDbCommand)


        Do While dbr.Read
            selBStates.Items.Add(New ListItem(dbr.Item("StateName"), dbr.Item("StateID")))

            ' A numeric selected state is matched by StateID, any other value by StateName. Under
            ' Option Compare Text the name match ignores case.
            If IsNumeric(strBSelectedState) Then
                If CInt(dbr.Item("StateID")) = CInt(strBSelectedState) Then
                    selBStates.Items(x).Selected = True
                End If
            Else
                If CStr(dbr.Item("StateName")) = strBSelectedState Then
                    selBStates.Items(x).Selected = True
                End If
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        ' The placeholder is inserted after the loop so the indexes used for selection above line
        ' up with the rows.
        selBStates.Items.Insert(0, New ListItem("{Select Below}", 0))

        ' The home list repeats the same steps with the H values, reusing the database object and
        ' resetting x.
        selHStates.Items.Clear()

        If IsNumeric(strHSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince" & _
                     " Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                     " Where tbl_VCRMStateProvince.CountryID = " & CInt(strHSelectedCountry) & _
                     " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince" & _
                               " Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                               " Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
        End If

        objDbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "CountryName", SqlDbType.NVarChar, strHSelectedCountry & "")

        dbr = db.ExecuteReader(objDbCommand)

        x = 0

        Do While dbr.Read
            selHStates.Items.Add(New ListItem(dbr.Item("StateName"), dbr.Item("StateID")))

            If IsNumeric(strHSelectedState) Then
                If CInt(dbr.Item("StateID")) = CInt(strHSelectedState) Then
                    selHStates.Items(x).Selected = True
                End If
            Else
                If CStr(dbr.Item("StateName")) = strHSelectedState Then
                    selHStates.Items(x).Selected = True
                End If
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        selHStates.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Same pattern as Setup_Rating, sorted by name and matched against intContactTypeID.
    ''' </summary>
    Sub Setup_ContactType()
        Dim x As Integer
        Dim dbr As System.Data.SqlClient.SqlDataReader

        selContactType.Items.Clear()
        strSQL = "Select * From tbl_VCRMContactType Order By ContactType"

        Dim db As New SqlDatabase(strConnect)

        dbr = db.ExecuteReader(CommandType.Text, strSQL)

        x = 0

        Do While dbr.Read
            selContactType.Items.Add(New ListItem(dbr.Item("ContactType"), dbr.Item("ContactTypeID")))

            If intContactTypeID = CInt(dbr.Item("ContactTypeID")) Then
                selContactType.Items(x).Selected = True
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        selContactType.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Fills both country lists from the same table. As with states, a numeric selected value
    ''' matches CountryID and any other value matches the trimmed CountryName, ignoring case under
    ''' Option Compare Text.
    ''' </summary>
    Sub Setup_Countries()
        Dim dbr As System.Data.SqlClient.SqlDataReader
        Dim x As Integer

        selBCountries.Items.Clear()

        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        Dim db As New SqlDatabase(strConnect)
        dbr = db.ExecuteReader(CommandType.Text, strSQL)
        x = 0

        Do While dbr.Read
            selBCountries.Items.Add(New ListItem(dbr.Item("CountryName"), dbr.Item("CountryID")))

            If IsNumeric(strBSelectedCountry) Then
                If CInt(strBSelectedCountry) = CInt(dbr.Item("CountryID")) Then
                    selBCountries.Items(x).Selected = True
                End If
            Else
                If strBSelectedCountry = Trim(dbr.Item("CountryName")) Then
                    selBCountries.Items(x).Selected = True
                End If
            End If

            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        selBCountries.Items.Insert(0, New ListItem("{Select Below}", 0))


        selHCountries.Items.Clear()
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"

        dbr = db.ExecuteReader(CommandType.Text, strSQL)
        x = 0

        Do While dbr.Read
            selHCountries.Items.Add(New ListItem(dbr.Item("CountryName"), dbr.Item("CountryID")))

            If IsNumeric(strHSelectedCountry) Then
                If CInt(strHSelectedCountry) = CInt(dbr.Item("CountryID")) Then
                    selHCountries.Items(x).Selected = True
                End If
            Else
                If strHSelectedCountry = Trim(dbr.Item("CountryName")) Then
                    selHCountries.Items(x).Selected = True
                End If
            End If
            x = x + 1
        Loop

        dbr.Close()
        dbr = Nothing

        selHCountries.Items.Insert(0, New ListItem("{Select Below}", 0))
    End Sub

    ''' <summary>
    ''' Renders the owning profile's name for display, HTML-encoded and wrapped in underline and
    ''' italic tags. With a non-numeric owner ID, strGroupOwner stays Nothing.
    ''' </summary>
    Sub GetGroupOwner()
        If IsNumeric(hdnGroupOwnerID.Value) Then
            Dim objSecurityProfile As New AlreRen.velveRex.Library.SecurityProfile
            objSecurityProfile.ConnectionString = strConnect
            objSecurityProfile.SecProfileID = hdnGroupOwnerID.Value
            objSecurityProfile.Get_Profile()

            strGroupOwner = "<u><i>" & Server.HtmlEncode(objSecurityProfile.ProfileName) & "</i></u>"
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the contact's owning group appears in at least one user-profile row and
    ''' that profile has CanEditRecords = 1. The result depends only on the contact and its owning
    ''' group.
    ''' </summary>
    Function CanEditRecord() As Boolean
        Dim retval As Boolean = False
        Dim objResults As SqlDataReader

        strSQL = "SELECT tbl_VCRMContact.FirstName, tbl_VCRMContact.MiddleName, " & _
                 "tbl_VCRMContact.LastName, tbl_VCRMSecurityProfiles.ProfileName, " & _
                 "tbl_VCRMSecurityProfiles.CanEditRecords, tbl_VCRMSecurityProfiles.CantEditPrivate, " & _
                 "dbo.tbl_VCRMSecurityProfiles.CantViewPrivate " & _
                 "FROM tbl_VCRMUserSecurityProfiles INNER JOIN " & _
                 "tbl_VCRMContact ON tbl_VCRMUserSecurityProfiles.SecProfileID = tbl_VCRMContact.OwningGroupID INNER JOIN " & _
                 "tbl_VCRMSecurityProfiles ON tbl_VCRMUserSecurityProfiles.SecProfileID = tbl_VCRMSecurityProfiles.SecProfileID " & _
                 " Where ContactID = @ContactID And CanEditRecords = 1"
        Dim db As New SqlDatabase(strConnect)

        Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)

        objResults = db.ExecuteReader(objDbCommand)

        If objResults.Read Then
            retval = True
        End If

        objResults.Close()
        objResults = Nothing

        Return retval
    End Function

    ''' <summary>
    ''' Removes every stored photo for the contact. SaveContactPhoto calls it before each insert, so
    ''' the contact keeps only the last image inserted.
    ''' </summary>
    Sub DeleteContactPhoto()
        Dim intReturnCode As Integer
        strSQL = "Delete From tbl_VCRMContactPhoto" & _
                 " Where ContactID = @ContactID"

        Dim db As New SqlDatabase(strConnect)
        Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)

        intReturnCode = db.ExecuteNonQuery(objDbCommand)
    End Sub

    ''' <summary>
    ''' A stored photo row points the image at GetContactPhoto.aspx with a width of 170. Otherwise a
    ''' generic placeholder image is shown.
    ''' </summary>
    Sub GetContactPhoto()
        Dim objResults As SqlDataReader

        strSQL = "Select ImageFileName1 From tbl_VCRMContactPhoto" & _
                 " Where ContactID = @ContactID"

        Dim db As New SqlDatabase(strConnect)

        Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(objDbCommand, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)

        objResults = db.ExecuteReader(objDbCommand)

        If objResults.Read Then
            imgContactPhoto.Src = "GetContactPhoto.aspx?ContactID=" & hdnContactID.Value & "&iWidth=170"
        Else
            imgContactPhoto.Src = "images/photo.gif"
        End If

        objResults.Close()
        objResults = Nothing
    End Sub

    ''' <summary>
    ''' Stores each uploaded file whose content type is one of the image types listed below; other
    ''' files are ignored, and with no upload nothing changes. Each accepted file first deletes the
    ''' stored photo, so the last accepted file in the request is the one kept.
    ''' </summary>
    Sub SaveContactPhoto()
        Dim intNumBytes As Integer
        Dim intHeight As Integer
        Dim intWidth As Integer
        Dim uploadedFiles As HttpFileCollection = Request.Files
        Dim i As Integer
        Dim mFileStream As Stream
        Dim strFileName As String
        Dim mContentType As String
        Dim mFileByte() As Byte
        Dim intReturnCode As Integer
        Dim mIndex As Integer
        Dim intFileNameLength As Integer

        For i = 0 To uploadedFiles.Count - 1
            Dim userPostedFile As HttpPostedFile = uploadedFiles(i)

            mContentType = userPostedFile.ContentType

            ' Under Option Compare Text these comparisons ignore case. The type is the one the
            ' browser reported, not one read from the file.
            If mContentType = "image/gif" _
            Or mContentType = "image/pjpeg" _
            Or mContentType = "image/jpeg" _
            Or mContentType = "image/png" _
            Or mContentType = "image/x-png" Then
                DeleteContactPhoto()
                intNumBytes = userPostedFile.ContentLength
                ' The buffer is sized from ContentLength, so an empty file gives an array with no
                ' elements.
                ReDim mFileByte(intNumBytes - 1)
                strFileName = userPostedFile.FileName
                intFileNameLength = Len(strFileName)
                ' Strips any client path. Example: "C:\pics\me.jpg" has its last backslash at
                ' position 8, so Mid takes 6 characters from position 9, giving "me.jpg". Without
                ' a backslash mIndex is 0 and the whole name is kept.
                mIndex = InStrRev(strFileName, "\")
                strFileName = Mid(strFileName, mIndex + 1, intFileNameLength - mIndex)
                mFileStream = userPostedFile.InputStream

                ' A single Read call fills the buffer from the upload stream.
                mFileStream.Read(mFileByte, 0, intNumBytes)

                Try
                    ' Rewound because the Read above left the stream at its end, and the image
                    ' decoder must start from the first byte.
                    mFileStream.Position = 0
                    With Drawing.Image.FromStream(mFileStream)
                        intWidth = .Width
                        intHeight = .Height
                    End With
                Catch err As Exception
                    ' If decoding fails, the message is written into the response and the insert
                    ' still runs, with intWidth and intHeight as they were before this file (0 for
                    ' the first one).
                    Response.Write(err.Message)
                End Try

                strSQL = "INSERT INTO tbl_VCRMContactPhoto " & _
                    "(ImageFileName1, ImageWidth1, ImageHeight1, ImageSize1, " & _
                    "ImageBinary1, ContentType1, ShowPhoto1, ContactID) " & _
                    "Values (@ImageFileName1, @ImageWidth1, @ImageHeight1, @ImageSize1, " & _
                    "@ImageBinary1, @ContentType1, @ShowPhoto1, @ContactID)"

                Dim db As New SqlDatabase(strConnect)

                Dim objDbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(objDbCommand, "ImageFileName1", SqlDbType.NVarChar, strFileName)
                db.AddInParameter(objDbCommand, "ImageWidth1", SqlDbType.Int, intWidth)
                db.AddInParameter(objDbCommand, "ImageHeight1", SqlDbType.Int, intHeight)
                db.AddInParameter(objDbCommand, "ImageSize1", SqlDbType.Int, intNumBytes)
                db.AddInParameter(objDbCommand, "ContentType1", SqlDbType.NVarChar, mContentType)
                db.AddInParameter(objDbCommand, "ImageBinary1", SqlDbType.Image, mFileByte)
                db.AddInParameter(objDbCommand, "ShowPhoto1", SqlDbType.Bit, True)
                ' The key comes from hdnContactID, which Save_ContactDetails set before calling
                ' this method.
                db.AddInParameter(objDbCommand, "ContactID", SqlDbType.UniqueIdentifier, New Guid(hdnContactID.Value))

                intReturnCode = db.ExecuteNonQuery(objDbCommand)
            End If
        Next
    End Sub

End Class
