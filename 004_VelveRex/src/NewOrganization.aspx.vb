Option Compare Text

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.Xsl

Imports AlreRen
''' <summary>
''' Form state that must survive postbacks (contact, organisation and address IDs, organisation
''' number, save flag) is kept in hidden fields. The page-level fields below are created again on
''' every request and rebuilt from those fields in Page_Load.
''' </summary>
Public Class NewOrganization
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Region, connection string and the default state and country names are read from this
    ''' settings object while the fields initialise, before Page_Load runs.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString

    ''' <summary>
    ''' Scratch SQL text that UserCreated, CheckValidContact, Setup_States and Setup_Countries each
    ''' overwrite. None of them reads a value left by another.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' These GUIDs are rebuilt on each request from the hidden fields. guidOrganizationID and
    ''' guidAddressID stay Guid.Empty when their hidden field is empty, and that is the value the
    ''' save methods pass on for a new link.
    ''' </summary>
    Dim guidContactID As Guid
    Dim guidOrganizationID As Guid
    Dim guidAddressID As Guid
    ''' <summary>
    ''' The same detail objects are filled by the Get_ methods and by the Save_ methods within one
    ''' request.
    ''' </summary>
    Dim objAddressDetails As New AlreRen.velveRex.Library.AddressDetails
    Dim objBusinessDetails As New AlreRen.velveRex.Library.BusinessDetails

    ''' <summary>
    ''' These hold either a name (the defaults from settings) or a numeric ID (after an address is
    ''' loaded or saved). Setup_States and Setup_Countries test IsNumeric to choose between matching
    ''' by ID and matching by name.
    ''' </summary>
    Dim strSelectedState As String = oVelveRexGlobalSettings.DefaultStateName
    Dim strSelectedCountry As String = oVelveRexGlobalSettings.DefaultCountryName

    ''' <summary>
    ''' Page_Load changes this to "Edit Organization" before Page.DataBind runs at its end.
    ''' </summary>
    Public strPageTitle As String = "New Organization"

    Protected WithEvents tblAddress As System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' SecurityChecking sets this to 1 when the user may view but not change the record. A value of
    ''' 1 stops Page_Load from saving.
    ''' </summary>
    Public intReadonly As Integer
    Dim objDateFormat As New AlreRen.velveRex.Library.DateFormatTools

    ''' <summary>
    ''' Declared without a type, so members such as UserID are resolved at run time. It is passed to
    ''' RunCheck before any other use.
    ''' </summary>
    Dim objUserDetails

    Public Sub New()
        ' Load is wired here with AddHandler instead of a Handles clause.
        AddHandler Load, AddressOf Page_Load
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
    ''' NewOrganization.aspx?ContactID=guid[&amp;OrganizationNumber=n]: links the contact to an organisation, with the
    ''' contact's address there, or with an OrganizationNumber edits that link. A numeric hdnSave saves it (unless
    ''' read-only); 2 then closes the window.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Response.Redirect(url) ends the response, so nothing below runs for a user who fails the
        ' check.
        Dim oSecurityCheck As New SecurityCheck
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If
        ' The region must be set before any date is displayed or parsed.
        objDateFormat.Region = intRegion

        If Not Page.IsPostBack Then
            ' A missing ContactID is turned away. A value that is not a GUID makes New Guid throw
            ' on the next lines.
            If Request.QueryString("ContactID") = "" Then Response.Redirect("Denied.aspx")
            hdnContactID.Value = Request.QueryString("ContactID")
            guidContactID = New Guid(hdnContactID.Value)
            hdnOrganizationNumber.Value = "0"
            ' OrganizationNumber is used only when numeric. For example, "3" opens edit mode,
            ' while an absent or "abc" value leaves "0", which means a new link.
            If IsNumeric(Request.QueryString("OrganizationNumber")) Then hdnOrganizationNumber.Value = Request.QueryString("OrganizationNumber")
            ' AndAlso queries CheckValidContact only when a number was given. If the contact has
            ' no link with that number, the page falls back to new mode.
            If CInt(hdnOrganizationNumber.Value) > 0 AndAlso CheckValidContact() Then
                strPageTitle = "Edit Organization"
                ' The order matters: this call fills hdnAddressID, which is parsed next.
                ' Get_AddressDetails then sets chkPrivate, which SecurityChecking reads.
                Get_ContactOrganizationInfo()
                guidAddressID = New Guid(hdnAddressID.Value)
                Get_AddressDetails()
            Else
                hdnOrganizationNumber.Value = "0"
            End If
            ' The user who created the contact skips the group checks entirely.
            If Not UserCreated() Then SecurityChecking()
        Else
            guidContactID = New Guid(hdnContactID.Value)
            If hdnOrganizationID.Value <> "" Then guidOrganizationID = New Guid(hdnOrganizationID.Value)
            If hdnAddressID.Value <> "" Then guidAddressID = New Guid(hdnAddressID.Value)
            ' On postback chkPrivate comes from the posted form, so intReadonly is recomputed
            ' before the save decision below.
            If Not UserCreated() Then SecurityChecking()
            ' Any numeric hdnSave triggers a save. A value of 2 also redirects to close.htm, even
            ' when the save was skipped as read-only.
            If IsNumeric(hdnSave.Value) Then
                If intReadonly <> 1 Then
                    ' The address is saved first so that guidAddressID holds its ID, new or
                    ' existing, when Save_ContactOrganizationInfo copies it onto the link.
                    Save_AddressDetails()
                    Save_ContactOrganizationInfo()
                End If
                If CInt(hdnSave.Value) = 2 Then Response.Redirect("close.htm")
            End If
        End If

        ' Both lists are cleared and refilled on every request, after any save has read their
        ' posted selection. Without a save in this request, the selection is rebuilt from the
        ' settings defaults.
        Setup_Countries()
        Setup_States()
        BuildMenu()
        ' Binding runs last, after strPageTitle and intReadonly have their final values.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' The menu XML is loaded from a "menus" folder beside the requested page's physical file. For
    ''' example, "C:\site\NewOrganization.aspx" has its last "\" at position 8, so the file read is
    ''' "C:\site\menus\general_Menu.xml".
    ''' </summary>
    Public Sub BuildMenu()
        Dim vMenu As UserControl
        Dim xmlDoc As XmlDocument

        Dim strXMLPath As String = Request.PhysicalPath
        Dim strBase As String

        vMenu = CType(LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx"), UserControl)

        vMenu.ID = "VM1"

        strBase = oVelveRexGlobalSettings.VelveRexURL

        xmlDoc = New XmlDocument

        xmlDoc.Load(Left(strXMLPath, InStrRev(strXMLPath, "\", -1, CompareMethod.Text)) + "menus\" + "general_Menu.xml")

        Dim oElementList As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")

        ' Every [BASEURL] token in the XML text is replaced with the configured site URL before
        ' the text is handed to the menu control.
        CType(vMenu, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = Replace(xmlDoc.OuterXml, "[BASEURL]", strBase)

        vMenu.Visible = True
        ' The ID "VM1" is given before the control joins the placeholder.
        plc1.Controls.Add(vMenu)

    End Sub
    ''' <summary>
    ''' Returns True only when tbl_VCRMContact has a row for this contact whose CreatedBy equals the
    ''' current user's ID. With an empty hdnContactID no query runs and the result is False.
    ''' </summary>
    Public Function UserCreated() As Boolean
        Dim blnReturn As Boolean = False

        strSQL = ""

        If hdnContactID.Value <> "" Then
            strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ContactID"
            strSQL &= " And CreatedBy = " & objUserDetails.UserID
        End If

        If strSQL <> "" Then
            Dim dbSQL As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim cmd As Common.DbCommand = dbSQL.GetSqlStringCommand(strSQL)
            dbSQL.AddInParameter(cmd, "@ContactID", DbType.String, hdnContactID.Value)
            Dim dr As SqlClient.SqlDataReader = CType(dbSQL.ExecuteReader(cmd), SqlClient.SqlDataReader)
            ' Only the presence of a row matters. The reader is closed straight after.
            If dr.Read = True Then
                blnReturn = True
            End If
            dr.Close()
            dr = Nothing
        End If

        Return blnReturn

    End Function
    ''' <summary>
    ''' Administrators return at once with intReadonly left at 0. In edit mode, a user outside the
    ''' contact's owning group is denied for a private address and gets read-only otherwise. Inside
    ''' the group, a private address needs CanViewPrivate (else denied) and CanEditPrivate (else
    ''' read-only), and a non-private one needs CanEditRecords (else read-only). In new mode the
    ''' user must have a group, belong to the owning group and have CanEditRecords, or be denied.
    ''' </summary>
    Public Sub SecurityChecking()
        Dim objSecurity As New AlreRen.velveRex.Library.SecurityProfile
        Dim objSC As SecurityCheck

        objSecurity.ConnectionString = strConnect
        objSecurity.UserID = objUserDetails.UserID

        objSC = New SecurityCheck
        objSC.UserID = objUserDetails.UserID
        If objSC.IsAdministrator = True Then
            Exit Sub
        End If

        If CInt(Me.hdnOrganizationNumber.Value) > 0 Then
            If Not objSecurity.UserInSecurityGroup(DetermineParentGroupID) Then
                ' On the first request chkPrivate was set from the stored address. On postback it
                ' holds the posted value.
                If chkPrivate.Checked = True Then
                    Response.Redirect("Denied.aspx")
                Else
                    intReadonly = 1
                End If
            Else
                If Me.chkPrivate.Checked = True Then
                    If Not objSecurity.CanViewPrivate Then
                        Response.Redirect("Denied.aspx")
                    ElseIf Not objSecurity.CanEditPrivate Then
                        intReadonly = 1
                    End If
                Else
                    If Not objSecurity.CanEditRecords Then
                        intReadonly = 1
                    End If
                End If
            End If
        Else
            ' An empty string from UserHasSecurityGroup means the user has no group.
            If objSecurity.UserHasSecurityGroup = "" Then
                Response.Redirect("Denied.aspx")
            ElseIf Not objSecurity.UserInSecurityGroup(DetermineParentGroupID) Then
                Response.Redirect("Denied.aspx")
            Else
                If Not objSecurity.CanEditRecords Then
                    Response.Redirect("Denied.aspx")
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Checks that tbl_VCRMContactOrganization has a row for this contact and organisation number.
    ''' The text is built from a parsed Guid and a CInt value.
    ''' </summary>
    Public Function CheckValidContact() As Boolean
        Dim blnReturn As Boolean = False

        strSQL = "Select ContactID From tbl_VCRMContactOrganization Where ContactID = " & "'" & guidContactID.ToString & "' And OrganizationNumber = " & CInt(Me.hdnOrganizationNumber.Value)

        Dim dbSQL As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader = CType(dbSQL.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        If dr.Read = True Then
            blnReturn = True
        End If
        dr.Close()
        dr = Nothing

        Return blnReturn
    End Function
    ''' <summary>
    ''' Copies the stored link into the controls. hdnAddressID is what Page_Load parses next.
    ''' </summary>
    Public Sub Get_ContactOrganizationInfo()
        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = CInt(Me.hdnOrganizationNumber.Value)
        objBusinessDetails.GetContactOrganization()

        Me.hdnOrganizationID.Value = objBusinessDetails.OrganizationID.ToString
        Me.hdnOrganization.Value = objBusinessDetails.Name1

        Me.hdnAddressID.Value = objBusinessDetails.AddressID.ToString

        Me.txtJobTitle.Value = objBusinessDetails.JobTitle
        Me.hdnEmployeeID.Value = objBusinessDetails.EmployeeID
        Me.hdnOrgLevel1.Value = objBusinessDetails.OrganizationLevel1
        Me.hdnOrgLevel2.Value = objBusinessDetails.OrganizationLevel2
        Me.hdnOrgLevel3.Value = objBusinessDetails.OrganizationLevel3
        Me.hdnOrgLevel4.Value = objBusinessDetails.OrganizationLevel4

        Me.hdnAssistantName.Value = objBusinessDetails.AssistantName
        Me.hdnAssistantPhone.Value = objBusinessDetails.AssistantPhone

        Me.hdnManagerName.Value = objBusinessDetails.ManagerName
        Me.hdnManagerPhone.Value = objBusinessDetails.ManagerPhone

        Me.txtNotes.Text = objBusinessDetails.Notes
        ' A Date holding 0001-01-01 means no date is stored, so txtDate stays empty.
        If Format(objBusinessDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
            Me.txtDate.Value = objDateFormat.DisplayFormat(objBusinessDetails.ScheduledMaintenance)
        End If
        Me.txtInstructions.Text = objBusinessDetails.ScheduledMaintenanceNotes
    End Sub
    ''' <summary>
    ''' Name1 is sent only when no existing organisation ID is held. The number returned after
    ''' SetContactOrganization is written back, so later saves from this page update the same link.
    ''' </summary>
    Public Sub Save_ContactOrganizationInfo()
        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = CInt(Me.hdnOrganizationNumber.Value)
        objBusinessDetails.OrganizationID = guidOrganizationID
        If Me.hdnOrganizationID.Value = "" Then objBusinessDetails.Name1 = Me.hdnOrganization.Value
        objBusinessDetails.AddressID = guidAddressID
        objBusinessDetails.CreatedBy = objUserDetails.UserID
        objBusinessDetails.LastUpdatedBy = objUserDetails.UserID
        objBusinessDetails.JobTitle = Me.txtJobTitle.Value
        objBusinessDetails.EmployeeID = Me.hdnEmployeeID.Value
        objBusinessDetails.AssistantName = Me.hdnAssistantName.Value
        objBusinessDetails.AssistantPhone = Me.hdnAssistantPhone.Value
        objBusinessDetails.ManagerName = Me.hdnManagerName.Value
        objBusinessDetails.ManagerPhone = Me.hdnManagerPhone.Value
        objBusinessDetails.OrganizationLevel1 = Me.hdnOrgLevel1.Value
        objBusinessDetails.OrganizationLevel2 = Me.hdnOrgLevel2.Value
        objBusinessDetails.OrganizationLevel3 = Me.hdnOrgLevel3.Value
        objBusinessDetails.OrganizationLevel4 = Me.hdnOrgLevel4.Value
        objBusinessDetails.Notes = Me.txtNotes.Text
        ' An empty date box leaves ScheduledMaintenance as the object already holds it. Otherwise
        ' the entered text is converted through CorrectFormat before CDate.
        If Me.txtDate.Value <> "" Then
            objBusinessDetails.ScheduledMaintenance = CDate(objDateFormat.CorrectFormat(Me.txtDate.Value))
        End If
        objBusinessDetails.ScheduledMaintenanceNotes = objDateFormat.CorrectFormat(Me.txtInstructions.Text)
        objBusinessDetails.SetContactOrganization()

        Me.hdnOrganizationNumber.Value = CStr(objBusinessDetails.OrganizationNumber)
    End Sub
    ''' <summary>
    ''' Loads the address under the contact as parent. The state and country IDs replace the default
    ''' names, so the lists then select by ID.
    ''' </summary>
    Public Sub Get_AddressDetails()
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = AlreRen.velveRex.Library.ParentType.Contact
        objAddressDetails.AddressID = guidAddressID
        objAddressDetails.Get_AddressDetails()
        Me.txtStreet1.Value = objAddressDetails.Address1
        Me.txtStreet2.Value = objAddressDetails.Address2
        Me.txtStreet3.Value = objAddressDetails.Address3
        Me.txtCity.Value = objAddressDetails.City
        strSelectedState = objAddressDetails.StateID 'SETUP STATE VARIABLE FOR CACHING
        Me.txtPCode.Value = objAddressDetails.Zip
        strSelectedCountry = objAddressDetails.CountryID 'SETUP COUNTRY VARIABLE FOR CACHING
        Me.txtPhone1.Value = objAddressDetails.Telephone1
        Me.txtPhone2.Value = objAddressDetails.Telephone2
        Me.txtPhone3.Value = objAddressDetails.Telephone3
        Me.txtFax1.Value = objAddressDetails.Fax1
        Me.txtFax2.Value = objAddressDetails.Fax2
        Me.txtEmail1.Value = objAddressDetails.EmailAddress1
        Me.txtEmail2.Value = objAddressDetails.EmailAddress2
        Me.txtWebSiteURL.Value = objAddressDetails.WebSiteURL
        Me.txtFTPSiteURL.Value = objAddressDetails.FTPSiteURL
        Me.chkMailingAddress.Checked = objAddressDetails.IsMailingAddress
        Me.chkPrivate.Checked = objAddressDetails.IsPrivate
    End Sub
    Public Sub Save_AddressDetails()
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = AlreRen.velveRex.Library.ParentType.Contact
        ' Type 1 and number 0 are fixed for every save. The address is named after the
        ' organisation.
        objAddressDetails.AddressTypeID = 1
        objAddressDetails.AddressNumber = 0
        objAddressDetails.AddressID = guidAddressID
        objAddressDetails.CreatedBy = objUserDetails.UserID
        objAddressDetails.LastUpdatedBy = objUserDetails.UserID
        objAddressDetails.AddressName = Me.hdnOrganization.Value
        objAddressDetails.IsMailingAddress = Me.chkMailingAddress.Checked
        objAddressDetails.IsPrivate = Me.chkPrivate.Checked
        objAddressDetails.Address1 = Me.txtStreet1.Value
        objAddressDetails.Address2 = Me.txtStreet2.Value
        objAddressDetails.Address3 = Me.txtStreet3.Value
        objAddressDetails.City = Me.txtCity.Value
        ' The "{Select Below}" item has value 0, so choosing it stores 0 as the ID.
        objAddressDetails.StateID = CInt(selStates.Items(selStates.SelectedIndex).Value)
        objAddressDetails.Zip = Me.txtPCode.Value
        objAddressDetails.CountryID = CInt(selCountries.Items(selCountries.SelectedIndex).Value)
        objAddressDetails.Telephone1 = Me.txtPhone1.Value
        objAddressDetails.Telephone2 = Me.txtPhone2.Value
        objAddressDetails.Telephone3 = Me.txtPhone3.Value
        objAddressDetails.Fax1 = Me.txtFax1.Value
        objAddressDetails.Fax2 = Me.txtFax2.Value
        objAddressDetails.EmailAddress1 = Me.txtEmail1.Value
        objAddressDetails.EmailAddress2 = Me.txtEmail2.Value
        objAddressDetails.WebSiteURL = Me.txtWebSiteURL.Value
        objAddressDetails.FTPSiteURL = Me.txtFTPSiteURL.Value
        objAddressDetails.Set_AddressDetails()

        ' The ID is read back after Set_AddressDetails and kept in hdnAddressID, so the next
        ' postback carries it instead of an empty ID.
        guidAddressID = objAddressDetails.AddressID
        hdnAddressID.Value = guidAddressID.ToString
        strSelectedState = objAddressDetails.StateID 'SETUP STATE VARIABLE FOR CACHING
        strSelectedCountry = objAddressDetails.CountryID 'SETUP COUNTRY VARIABLE FOR CACHING
    End Sub
    Public Sub Setup_States()
        Dim intCounter As Integer = 0
        Me.selStates.Items.Clear()
        ' A numeric strSelectedCountry filters by CountryID. Anything else filters by CountryName
        ' through the parameter.
        If IsNumeric(Me.strSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                      " Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) & _
                      " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                      " Where tbl_VCRMCountries.CountryName = @CountryName" & _
                      " Order By StateName"
        End If

        Dim dbSQL As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim cmd As Common.DbCommand = dbSQL.GetSqlStringCommand(strSQL)
        ' The parameter is added in both branches. If() turns Nothing into "".
        dbSQL.AddInParameter(cmd, "@CountryName", DbType.String, If(strSelectedCountry, ""))
        Dim dr As SqlClient.SqlDataReader = CType(dbSQL.ExecuteReader(cmd), SqlClient.SqlDataReader)
        While dr.Read = True
            Me.selStates.Items.Add(New ListItem(CStr(dr("StateName")), CStr(dr("StateID"))))
            ' intCounter tracks the index of the item just added, because items are appended in
            ' reader order. Name matching is case-insensitive under Option Compare Text.
            If IsNumeric(strSelectedState) Then
                If CInt(dr("StateID")) = CInt(strSelectedState) Then
                    selStates.Items(intCounter).Selected = True
                End If
            Else
                If CStr(dr("StateName")) = strSelectedState Then
                    selStates.Items(intCounter).Selected = True
                End If
            End If
            intCounter += 1
        End While
        dr.Close()
        dr = Nothing
        ' The placeholder is inserted after selection, so it shifts every item by one. For
        ' example, with A, B and C and "B" selected, B is marked at index 1 and ends up at index
        ' 2, still selected.
        Me.selStates.Items.Insert(0, New ListItem("{Select Below}", CStr(0)))
    End Sub
    Public Sub Setup_Countries()
        Dim intCounter As Integer
        Me.selCountries.Items.Clear()
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        Dim dbSQL As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader = CType(dbSQL.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        intCounter = 0
        While dr.Read = True
            Me.selCountries.Items.Add(New ListItem(CStr(dr("CountryName")), CStr(dr("CountryID"))))
            If IsNumeric(strSelectedCountry) Then
                If CInt(strSelectedCountry) = CInt(dr("CountryID")) Then
                    selCountries.Items(intCounter).Selected = True
                End If
            Else
                ' The stored country name is trimmed before the name comparison.
                If strSelectedCountry = Trim(CStr(dr("CountryName"))) Then
                    selCountries.Items(intCounter).Selected = True
                End If
            End If
            intCounter += 1
        End While
        dr.Close()
        dr = Nothing
        Me.selCountries.Items.Insert(0, New ListItem("{Select Below}", CStr(0)))
    End Sub
    ''' <summary>
    ''' Reloads the contact by hdnContactID on each call and returns its owning group, which
    ''' SecurityChecking compares with the user's groups.
    ''' </summary>
    Public Function DetermineParentGroupID() As Integer

        Dim objContact As New AlreRen.velveRex.Library.ContactDetails

        objContact.ConnectionString = strConnect
        objContact.ContactID = New Guid(hdnContactID.Value)
        objContact.Get_ContactDetails()

        Return objContact.OwningGroupID

    End Function
End Class
