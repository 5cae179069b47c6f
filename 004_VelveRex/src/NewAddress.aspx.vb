Option Compare Text

Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Public Class NewAddress
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' The hidden inputs carry the parent ID, parent type, address number and save request across
    ''' postbacks, because the page's private fields are rebuilt on every request and only these
    ''' values come back from the browser.
    ''' </summary>
    Protected WithEvents hdnSave As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnParentID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnParentTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAddressNumber As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTabID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents plc1 As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents chkMailingAddress As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkPrivate As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtAddressName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selAddressType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtStreet1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStreet2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStreet3 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone3 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCity As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFax1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selStates As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtFax2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPCode As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtEmail1 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selCountries As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtEmail2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtWebSiteURL As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFTPSiteURL As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtInstructions As System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Field initializers run in declaration order, so this instance must stay declared before the
    ''' fields below that read the default state, default country, region and connection string from
    ''' it.
    ''' </summary>
    Private oVelveRexGlobalSettings As New GlobalSettings
    Private guidAddressID, guidParentID As Guid
    ''' <summary>
    ''' State and country start as default names and are replaced by numeric IDs when an address is
    ''' loaded or saved; Setup_States and Setup_Countries match list items by ID when the value is
    ''' numeric and by name otherwise.
    ''' </summary>
    Private strSelectedState As String = oVelveRexGlobalSettings.DefaultStateName
    Private strSelectedCountry As String = oVelveRexGlobalSettings.DefaultCountryName
    Private intSelectedAddressType As Integer
    Private intRegion As Integer = oVelveRexGlobalSettings.Region
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Private strSQL As String
    ''' <summary>
    ''' Typed Object, so the UserID reads elsewhere are late-bound; Page_Load passes it to RunCheck
    ''' before any other method reads it.
    ''' </summary>
    Private objUserDetails As Object
    Private objAddressDetails As New AddressDetails
    Public strPageTitle As String = "Add New Address"
    ''' <summary>
    ''' SecurityChecking sets this to 1 to block saving; Page_Load then skips Save_AddressDetails.
    ''' It is public, like strPageTitle, so the page markup can reach it.
    ''' </summary>
    Public intReadonly As Integer
    Dim objDateFormat As New AlreRen.velveRex.Library.DateFormatTools

    ''' <summary>
    ''' Page_Load has no Handles clause, so it is attached to the Load event here.
    ''' </summary>
    Public Sub New()
        AddHandler Me.Load, AddressOf Page_Load
    End Sub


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
    ''' NewAddress.aspx?ParentTypeID=1|2|3&amp;ParentID=guid[&amp;AddressNumber=n&amp;AddressTypeID=n]: adds an address to
    ''' the organisation, contact or venue, or with an AddressNumber edits that one. A numeric hdnSave saves it
    ''' (unless read-only); 2 then closes the window.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Every request, first load or postback, passes this check before anything else; a failed
        ' check redirects to the denied page.
        Dim oSecurityCheck As New SecurityCheck
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If
        ' The region must be set before CorrectFormat or DisplayFormat is called in the save and
        ' load methods.
        objDateFormat.Region = intRegion

        If Not Page.IsPostBack Then
            ' On the first request the query string must carry a numeric ParentTypeID and a
            ' non-empty ParentID. They are copied into hidden fields so postbacks can read them
            ' without the query string.
            If IsNumeric(Request.QueryString("ParentTypeID")) And Request.QueryString("ParentID") <> "" Then
                hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                hdnParentID.Value = Request.QueryString("ParentID")
            Else
                Response.Redirect("Denied.aspx")
            End If
            ' The Guid constructor throws if ParentID is not in GUID form.
            guidParentID = New Guid(hdnParentID.Value)
            ' Only parent types 1 and 2 are looked up for existence; type 3 skips this lookup.
            If CInt(hdnParentTypeID.Value) < 3 AndAlso Not CheckValidContactOrg() Then
                Response.Redirect("Denied.aspx")
            End If
            ' "0" marks add mode, which SecurityChecking and Save_AddressDetails read. For
            ' example, AddressNumber=3 in the query string switches to editing address 3.
            hdnAddressNumber.Value = "0"
            If IsNumeric(Request.QueryString("AddressNumber")) Then
                hdnAddressNumber.Value = Request.QueryString("AddressNumber")
                strPageTitle = "Edit Address"
                ' Val turns a missing AddressTypeID into 0, which is passed on unchanged.
                Get_AddressDetails(CInt(Val(Request.QueryString("AddressTypeID"))))
            End If
            ' The creator of the parent organisation or contact skips the group checks.
            ' Get_AddressDetails runs first so that chkPrivate holds the stored value when
            ' SecurityChecking reads it.
            If Not UserCreated() Then SecurityChecking()
        Else
            ' On a postback the parent GUID comes from the hidden field, and chkPrivate holds the
            ' posted value for the checks.
            guidParentID = New Guid(hdnParentID.Value)
            If Not UserCreated() Then SecurityChecking()
            ' An empty hdnSave is not numeric, so nothing is saved. For example, "1" saves and
            ' redisplays the page, and "2" saves and then goes to close.htm.
            If IsNumeric(hdnSave.Value) Then
                If intReadonly <> 1 Then Save_AddressDetails()
                If CInt(hdnSave.Value) = 2 Then Response.Redirect("close.htm")
            End If
        End If

        ' The lists are cleared and refilled on every request, so the item each list ends with
        ' selected comes from intSelectedAddressType, strSelectedCountry and strSelectedState as
        ' set earlier in this request.
        Setup_AddressTypes()
        Setup_Countries()
        Setup_States()
        BuildMenu()
        ' DataBind evaluates the markup's binding expressions, such as those that can read
        ' strPageTitle and intReadonly.
        Page.DataBind()
    End Sub
    ''' <summary>
    ''' Loads the menu user control, feeds it the general menu XML with the [BASEURL] token replaced
    ''' by the configured site URL, and places it in plc1.
    ''' </summary>
    Public Sub BuildMenu()

        Dim objIxvadorMenu As System.Web.UI.UserControl

        objIxvadorMenu = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        objIxvadorMenu.ID = "VM1"

        Dim strRequestPath, strVelveRexURL As String
        strRequestPath = Request.PhysicalPath
        strVelveRexURL = oVelveRexGlobalSettings.VelveRexURL

        Dim oMenuXML As New System.Xml.XmlDocument
        ' Left up to the last backslash keeps the folder of the requested page. For example,
        ' C:\site\NewAddress.aspx gives C:\site\, and the path becomes
        ' C:\site\menus\general_Menu.xml.
        oMenuXML.Load(Left(strRequestPath, InStrRev(strRequestPath, "\", -1, CompareMethod.Text)) & "menus\general_Menu.xml")
        Dim oNodes As System.Xml.XmlNodeList = oMenuXML.GetElementsByTagName("MenuItem")
        CType(objIxvadorMenu, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = Replace(oMenuXML.OuterXml, "[BASEURL]", strVelveRexURL)
        objIxvadorMenu.Visible = True
        plc1.Controls.Add(objIxvadorMenu)

    End Sub


    ''' <summary>
    ''' Returns True only for parent types 1 and 2, when the parent row's CreatedBy equals the
    ''' current user. Other types run no query and return False.
    ''' </summary>
    Public Function UserCreated() As Boolean

        Dim blnCreator As Boolean = False
        Dim sqlDR As SqlDataReader
        Dim db As Database
        Dim cmd As System.Data.Common.DbCommand

        ' strSQL is a shared field that other methods also set, so it is cleared here; without
        ' this, a type other than 1 or 2 would run whatever query was left in it.
        strSQL = ""

        If hdnParentID.Value <> "" Then

            If CInt(hdnParentTypeID.Value) = 1 Then
                strSQL = "Select CreatedBy From tbl_VCRMOrganization Where OrganizationID = @ParentID And CreatedBy = " & objUserDetails.UserID
            ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ParentID And CreatedBy = " & objUserDetails.UserID
            End If

            If strSQL <> "" Then

                db = New SqlDatabase(strConnect)
                cmd = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmd, "@ParentID", DbType.String, hdnParentID.Value)
                sqlDR = db.ExecuteReader(cmd)

                ' One matching row is enough to prove the user created the parent.
                If sqlDR.Read Then
                    blnCreator = True
                End If

                sqlDR.Close()
                sqlDR = Nothing

            End If

        End If

        Return blnCreator

    End Function


    ''' <summary>
    ''' Administrators pass unchecked. In edit mode, a user outside the parent's owning group is
    ''' denied for a private address and made read-only otherwise; a group member is denied a
    ''' private address without CanViewPrivate, and is made read-only without CanEditPrivate
    ''' whatever chkPrivate holds. In add mode the user needs some security group, membership in the
    ''' parent's group, and CanEditRecords.
    ''' </summary>
    Public Sub SecurityChecking()

        Dim oSecurity As New SecurityProfile

        oSecurity.ConnectionString = strConnect
        oSecurity.UserID = objUserDetails.UserID
        Dim objSecurity As New SecurityCheck
        objSecurity.UserID = objUserDetails.UserID

        If objSecurity.IsAdministrator = False Then

            ' Address numbers above 0 come from the query string or from a previous save; "0"
            ' means a new address.
            If CInt(hdnAddressNumber.Value) > 0 Then
                'Update Record Mode
                If oSecurity.UserInSecurityGroup(DetermineParentGroupID) = False Then
                    If chkPrivate.Checked = True Then
                        Response.Redirect("Denied.aspx")
                    Else
                        intReadonly = 1
                    End If
                ElseIf chkPrivate.Checked = True AndAlso oSecurity.CanViewPrivate = False Then
                    Response.Redirect("Denied.aspx")
                ElseIf oSecurity.CanEditPrivate = False Then
                    intReadonly = 1
                End If
            Else
                'Add Mode
                If oSecurity.UserHasSecurityGroup = "" Then
                    Response.Redirect("Denied.aspx")
                ElseIf oSecurity.UserInSecurityGroup(DetermineParentGroupID) = False Then
                    Response.Redirect("Denied.aspx")
                ElseIf oSecurity.CanEditRecords = False Then
                    Response.Redirect("Denied.aspx")
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns True when a row with the parent ID exists in the organisation table (type 1) or the
    ''' contact table (type 2). Page_Load calls it only for types below 3.
    ''' </summary>
    Public Function CheckValidContactOrg() As Boolean

        Dim blnValid As Boolean = False
        Dim sqlDR As SqlDataReader
        Dim db As Database
        Dim cmd As System.Data.Common.DbCommand
        Select Case CInt(hdnParentTypeID.Value)
            Case 1
                strSQL = "Select Top 1 * From tbl_VCRMOrganization Where OrganizationID = @ParentID"
            Case 2
                strSQL = "Select Top 1 * From tbl_VCRMContact Where ContactID = @ParentID"
        End Select
        db = New SqlDatabase(strConnect)
        cmd = db.GetSqlStringCommand(strSQL)
        ' The ID is sent as a string parameter rather than a GUID, and the server converts it when
        ' comparing.
        db.AddInParameter(cmd, "@ParentID", DbType.String, hdnParentID.Value)
        sqlDR = db.ExecuteReader(cmd)

        If sqlDR.Read Then
            blnValid = True
        End If
        sqlDR.Close()
        sqlDR = Nothing
        Return blnValid

    End Function


    ''' <summary>
    ''' Copies the form into the AddressDetails object and persists it with Set_AddressDetails. It
    ''' then reads back the ID, type, state, country and number so the lists reselect them and the
    ''' next postback sends the number the object holds.
    ''' </summary>
    Public Sub Save_AddressDetails()

        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidParentID
        objAddressDetails.ParentTypeID = CInt(hdnParentTypeID.Value)
        objAddressDetails.CreatedBy = objUserDetails.UserID
        objAddressDetails.LastUpdatedBy = objUserDetails.UserID
        objAddressDetails.AddressName = txtAddressName.Value
        objAddressDetails.AddressNumber = CInt(hdnAddressNumber.Value)
        ' Index 0 is the "{Select Below}" item with value "0", so a list left unchosen saves ID 0.
        objAddressDetails.AddressTypeID = CInt(selAddressType.Items(selAddressType.SelectedIndex).Value)
        objAddressDetails.IsMailingAddress = chkMailingAddress.Checked
        objAddressDetails.IsPrivate = chkPrivate.Checked
        objAddressDetails.Address1 = txtStreet1.Value
        objAddressDetails.Address2 = txtStreet2.Value
        objAddressDetails.Address3 = txtStreet3.Value
        objAddressDetails.City = txtCity.Value
        objAddressDetails.StateID = CInt(selStates.Items(selStates.SelectedIndex).Value)
        objAddressDetails.Zip = txtPCode.Value
        objAddressDetails.CountryID = CInt(selCountries.Items(selCountries.SelectedIndex).Value)
        objAddressDetails.Telephone1 = txtPhone1.Value
        objAddressDetails.Telephone2 = txtPhone2.Value
        objAddressDetails.Telephone3 = txtPhone3.Value
        objAddressDetails.Fax1 = txtFax1.Value
        objAddressDetails.Fax2 = txtFax2.Value
        objAddressDetails.EmailAddress1 = txtEmail1.Value
        objAddressDetails.EmailAddress2 = txtEmail2.Value
        objAddressDetails.WebSiteURL = txtWebSiteURL.Value
        objAddressDetails.FTPSiteURL = txtFTPSiteURL.Value
        ' An empty date leaves ScheduledMaintenance unset; a filled date is converted using the
        ' region set in Page_Load.
        If txtDate.Value <> "" Then

            objAddressDetails.ScheduledMaintenance = objDateFormat.CorrectFormat(txtDate.Value)
        End If

        objAddressDetails.MaintenanceNotes = txtInstructions.Text
        objAddressDetails.Set_AddressDetails()
        guidAddressID = objAddressDetails.AddressID
        intSelectedAddressType = objAddressDetails.AddressTypeID
        ' The integer IDs are stored as numeric strings, so Setup_States and Setup_Countries match
        ' on ID rather than on name.
        strSelectedState = objAddressDetails.StateID
        strSelectedCountry = objAddressDetails.CountryID
        hdnAddressNumber.Value = objAddressDetails.AddressNumber

    End Sub


    ''' <summary>
    ''' Loads the address identified by parent, parent type, address number and address type, and
    ''' then fills the form. The selected type, state and country go into fields that the Setup
    ''' methods read later.
    ''' </summary>
    Public Sub Get_AddressDetails(ByVal AddressType As Integer)

        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidParentID
        objAddressDetails.ParentTypeID = CInt(hdnParentTypeID.Value)
        objAddressDetails.AddressNumber = CInt(hdnAddressNumber.Value)
        objAddressDetails.AddressTypeID = AddressType
        objAddressDetails.Get_AddressDetails()

        txtAddressName.Value = objAddressDetails.AddressName

        intSelectedAddressType = objAddressDetails.AddressTypeID

        txtStreet1.Value = objAddressDetails.Address1
        txtStreet2.Value = objAddressDetails.Address2
        txtStreet3.Value = objAddressDetails.Address3
        txtCity.Value = objAddressDetails.City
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
        txtWebSiteURL.Value = objAddressDetails.WebSiteURL
        txtFTPSiteURL.Value = objAddressDetails.FTPSiteURL

        ' An unset Date holds 0001-01-01, so that value leaves the date box blank instead of
        ' showing a year-one date.
        If Format(objAddressDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then

            txtDate.Value = objDateFormat.DisplayFormat(objAddressDetails.ScheduledMaintenance)
        End If

        txtInstructions.Text = objAddressDetails.MaintenanceNotes
        chkMailingAddress.Checked = objAddressDetails.IsMailingAddress
        chkPrivate.Checked = objAddressDetails.IsPrivate

    End Sub
    ''' <summary>
    ''' intIndex tracks the item just added, so its Selected flag is set while the indexes still
    ''' match the reader rows. The placeholder is inserted at 0 only afterwards. For example, a
    ''' match on the third row selects Items(2), which then moves to Items(3).
    ''' </summary>
    Public Sub Setup_AddressTypes()

        Dim sqlDR As SqlDataReader
        Dim db As Database
        Dim intIndex As Integer
        selAddressType.Items.Clear()
        intIndex = 0
        strSQL = "Select * From tbl_VCRMAddressTypes "
        db = New SqlDatabase(strConnect)
        sqlDR = db.ExecuteReader(CommandType.Text, strSQL)
        While sqlDR.Read
            selAddressType.Items.Add(New ListItem(sqlDR("AddressType"), sqlDR("AddressTypeID")))
            If CInt(sqlDR("AddressTypeID")) = intSelectedAddressType Then
                selAddressType.Items(intIndex).Selected = True
            End If
            intIndex = intIndex + 1
        End While
        sqlDR.Close()
        sqlDR = Nothing
        ' The placeholder's value "0" is what Save_AddressDetails stores when nothing is chosen.
        selAddressType.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub
    ''' <summary>
    ''' Lists the states of the selected country, filtered by ID when strSelectedCountry is numeric
    ''' and by country name otherwise, as on a first load that still holds the default name.
    ''' </summary>
    Public Sub Setup_States()

        Dim db As Database
        Dim sqlDR As SqlDataReader
        Dim cmd As System.Data.Common.DbCommand
        Dim intIndex As Integer = 0
        selStates.Items.Clear()
        If IsNumeric(strSelectedCountry) Then
            ' CInt converts the value to a number before it is placed in the SQL text.
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
        End If

        db = New SqlDatabase(strConnect)
        cmd = db.GetSqlStringCommand(strSQL)
        ' The parameter is added in both branches even though only the name query uses it; If()
        ' passes "" when the country is Nothing.
        db.AddInParameter(cmd, "@CountryName", DbType.String, If(strSelectedCountry, ""))
        sqlDR = db.ExecuteReader(cmd)
        While sqlDR.Read
            selStates.Items.Add(New ListItem(sqlDR("StateName"), sqlDR("StateID")))
            If IsNumeric(strSelectedState) Then
                If CInt(sqlDR("StateID")) = CInt(strSelectedState) Then
                    selStates.Items(intIndex).Selected = True
                End If
            Else
                ' Option Compare Text makes this name match case-insensitive, so the default state
                ' name can differ in case from the stored name.
                If CStr(sqlDR("StateName")) = strSelectedState Then
                    selStates.Items(intIndex).Selected = True
                End If
            End If
            intIndex = intIndex + 1
        End While
        sqlDR.Close()
        sqlDR = Nothing
        selStates.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub
    Public Sub Setup_Countries()

        Dim db As Database
        Dim sqlDR As SqlDataReader
        Dim intIndex As Integer
        selCountries.Items.Clear()
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        db = New SqlDatabase(strConnect)
        sqlDR = db.ExecuteReader(CommandType.Text, strSQL)
        intIndex = 0
        While sqlDR.Read
            selCountries.Items.Add(New ListItem(sqlDR("CountryName"), sqlDR("CountryID")))
            If IsNumeric(strSelectedCountry) Then
                If CInt(strSelectedCountry) = CInt(sqlDR("CountryID")) Then
                    selCountries.Items(intIndex).Selected = True
                End If
            Else
                ' The stored name is trimmed, and the comparison is case-insensitive under Option
                ' Compare Text.
                If strSelectedCountry = Trim(sqlDR("CountryName")) Then
                    selCountries.Items(intIndex).Selected = True
                End If
            End If
            intIndex = intIndex + 1
        End While
        sqlDR.Close()
        sqlDR = Nothing
        selCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub


    ''' <summary>
    ''' Loads the parent organisation (1), contact (2) or venue (3) to read its owning group. A
    ''' non-numeric or other type returns the Integer default of 0. Each call reads the parent
    ''' again, and SecurityChecking can call it twice.
    ''' </summary>
    Public Function DetermineParentGroupID() As Integer

        Dim intParentGroupID As Integer

        If IsNumeric(hdnParentTypeID.Value) Then

            Select Case CInt(hdnParentTypeID.Value)

                Case 1
                    'Organization
                    Dim objOrganization As New OrganizationDetails
                    objOrganization.ConnectionString = strConnect
                    objOrganization.OrganizationID = guidParentID
                    objOrganization.Get_OrganizationDetails(1)
                    intParentGroupID = objOrganization.OwningGroupID

                Case 2
                    'Contact
                    Dim objContact As New ContactDetails
                    objContact.ConnectionString = strConnect
                    objContact.ContactID = guidParentID
                    objContact.Get_ContactDetails()
                    intParentGroupID = objContact.OwningGroupID

                Case 3
                    'Venue
                    Dim objVenue As New VenueDetails
                    objVenue.ConnectionString = strConnect
                    objVenue.VenueID = guidParentID
                    objVenue.GetVenueDetails()
                    intParentGroupID = objVenue.OwningGroupID

            End Select

        End If

        Return (intParentGroupID)

    End Function

End Class
