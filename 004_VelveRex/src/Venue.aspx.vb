Option Compare Text
Option Explicit On

Imports System.Data.SqlTypes
Imports AlreRen.velveRex.Library
Imports AlreRen.belroLor.Library
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.IO
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Public Class Venue
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    'Page Variables
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim intDefaultOwnerID As Integer = oVelveRexGlobalSettings.DefaultOwnerID
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Dim objVenueDetails As New VenueDetails
    Dim objAddressDetails As New AddressDetails
    Dim objUserDetails As Object
    Dim strSelectedState As String = oVelveRexGlobalSettings.DefaultStateName
    Dim strSelectedCountry As String = oVelveRexGlobalSettings.DefaultCountryName

    'Public Page Variables
    Public strGroupOwner As String
    Public intReadonly As Integer

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Security Check - Assign to this Page 
        'which returns the user's account details as an object
        Dim oSecurityCheck As New SecurityCheck
        If oSecurityCheck.RunCheck(objUserDetails) = False Then
            'Kick the user out if they dont have access to this page
            Response.Redirect("Denied.aspx?ErrorID=1001")
        Else
            If Not objUserDetails.ManageFunctions Then
                'Not Autherised to manage cases
                Response.Redirect("Denied.aspx")
            End If

        End If

        'Check to see if page is NOT being loaded due to a Postback
        If Not Page.IsPostBack Then

            If Request.QueryString("VenueID") <> "" Then

                'Set the client-side hidden variables
                hdnVenueID.Value = Request.QueryString("VenueID")

                'Get the Venue Information from the database for the passed venue id
                GetVenueInformation()

                'We have run "GetVenueInformation" and we have the owner id so lets get its group details
                GetGroupOwner()

                'Next we build the Address Fields
                Get_VenueAddress()

            End If

            'Just in case we have no owning group defined (ie we are creating a NEW record 
            'or there was no default owning group defined for the old records) lets get the default group
            If CInt(hdnGroupOwnerID.Value) = 0 Then
                hdnGroupOwnerID.Value = intDefaultOwnerID
                GetGroupOwner()
            End If

            ' Here we check the User's group membership to see if they have edit rights for
            'the given account id (this will be used in the permissions block in the modules)
            If objUserDetails.UserType <> 1 Then
                CheckSecurityProfile()
            End If
        Else

            'We have posted back - check the User's edit rights for the stored record and
            'if we are in save mode then get the information off the form
            If objUserDetails.UserType <> 1 Then
                CheckSecurityProfile()
            End If
            strSelectedCountry = selCountries.Items(selCountries.SelectedIndex).Value
            strSelectedState = selStates.Items(selStates.SelectedIndex).Value
            If intReadonly <> 1 Then
                SaveVenueInformation()
                'Refresh the group as it may have changed during the save process
                GetGroupOwner()
                Save_VenueAddress()
            End If

            'Save mode 2 = return to the home screen
            If IsNumeric(hdnSave.Value) Then
                If CInt(hdnSave.Value) = 2 Then
                    Response.Redirect("close.htm")
                End If
            End If

        End If
        Setup_Countries()
        Setup_States()
        BuildMenu()
        ' build the menu from the XML file
        Page.DataBind()
    End Sub

#Region "This method will get the menu from The XML file and load it into the menu control"
    Sub BuildMenu()

        Dim nodelist As System.Xml.XmlNodeList
        Dim xmlDoc As System.Xml.XmlDocument
        Dim x As System.Web.UI.UserControl = Me.LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        x.ID = "VM1"
        Dim sFullPath As String = Request.PhysicalPath
        Dim strVelveRexURL As String = oVelveRexGlobalSettings.VelveRexURL
        xmlDoc = New System.Xml.XmlDocument

        xmlDoc.Load(Left(sFullPath, InStrRev(sFullPath, "\")) & "menus\general_Menu.xml")

        nodelist = xmlDoc.GetElementsByTagName("MenuItem")
        'Here we are doing a string replace for the Base-Url at run time
        'better than hardcoding it in the xml file (ie when[if] the domain name changes)

        CType(x, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = Replace(xmlDoc.OuterXml, "[BASEURL]", strVelveRexURL)

        x.Visible = True
        plc1.Controls.Add(x)
    End Sub
#End Region


    'SECURITY Subs and Functions

    Sub CheckSecurityProfile()
        'We are assiging the result of "CheckGroupEditRights" to the intReadonly flag which will be used
        'to stop SAVES as well as setting the Save Button Visibility to "FALSE" - however this is not enought
        'The intReadonly flag must be used in the Main Case Record PlaceHolder
        '- however this is done in the Case Permissions Block in Case Options so that this Block
        'can run independantly

        Dim oSecProfile As New SecurityProfile
        oSecProfile.ConnectionString = strConnect
        oSecProfile.UserID = objUserDetails.UserID
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.UserID = objUserDetails.UserID

        If hdnVenueID.Value <> "" Then
            If CBool(oSecProfile.UserInSecurityGroup(StoredOwningGroupID())) = False Then
                intReadonly = 1
            Else
                If CBool(oSecProfile.CanEditRecords) = False Then
                    intReadonly = 1
                ElseIf Page.IsPostBack AndAlso CBool(oSecProfile.UserInSecurityGroup(CInt(hdnGroupOwnerID.Value))) = False Then
                    intReadonly = 1
                End If
            End If
        Else
            If oSecProfile.UserHasSecurityGroup = "" Then
                Response.Redirect("denied.aspx")
            End If
            If Page.IsPostBack AndAlso CInt(hdnGroupOwnerID.Value) <> intDefaultOwnerID AndAlso CBool(oSecProfile.UserInSecurityGroup(CInt(hdnGroupOwnerID.Value))) = False Then
                intReadonly = 1
            End If
        End If

    End Sub

    Private Function StoredOwningGroupID() As Integer
        If Not Page.IsPostBack Then Return CInt(hdnGroupOwnerID.Value)
        Dim objStoredVenue As New VenueDetails
        objStoredVenue.ConnectionString = strConnect
        objStoredVenue.VenueID = New Guid(hdnVenueID.Value)
        objStoredVenue.GetVenueDetails()
        If CInt(objStoredVenue.OwningGroupID) = 0 Then Return intDefaultOwnerID
        Return CInt(objStoredVenue.OwningGroupID)
    End Function

    'VENUE Subs and Functions

    Sub GetVenueInformation()
        Dim dtfConvert As New AlreRen.velveRex.Library.DateFormatTools
        dtfConvert.Region = intRegion

        'Set Class Properties
        objVenueDetails.ConnectionString = strConnect
        objVenueDetails.VenueID = New Guid(hdnVenueID.Value)
        objVenueDetails.GetVenueDetails()

        'Venue Description 
        txtVenueName1.Value = objVenueDetails.Name1
        txtVenueName2.Value = objVenueDetails.Name2
        txtLocation1.Value = objVenueDetails.Location1
        txtLocation2.Value = objVenueDetails.Location2
        txtLocation3.Value = objVenueDetails.Location3
        txtLocation4.Value = objVenueDetails.Location4
        hdnAddressID.Value = objVenueDetails.AddressID.ToString
        If Format(objVenueDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
            txtDate.Value = dtfConvert.DisplayFormat(objVenueDetails.ScheduledMaintenance)
        End If
        txtInstructions.Text = objVenueDetails.MaintenanceNotes
        hdnGroupOwnerID.Value = objVenueDetails.OwningGroupID

    End Sub

    Sub SaveVenueInformation()
        Dim dtfConvert As New AlreRen.velveRex.Library.DateFormatTools
        dtfConvert.Region = intRegion

        'Set Class Properties
        objVenueDetails.ConnectionString = strConnect
        If hdnVenueID.Value <> "" Then
            objVenueDetails.VenueID = New Guid(hdnVenueID.Value)
        End If

        objVenueDetails.CreatedBy = objUserDetails.UserID
        objVenueDetails.LastUpdatedBy = objUserDetails.UserID

        'Venue Description 
        objVenueDetails.Location1 = txtLocation1.Value
        objVenueDetails.Location2 = txtLocation2.Value
        objVenueDetails.Location3 = txtLocation3.Value
        objVenueDetails.Location4 = txtLocation4.Value
        objVenueDetails.MaintenanceNotes = txtInstructions.Text
        objVenueDetails.Name1 = txtVenueName1.Value
        objVenueDetails.Name2 = txtVenueName2.Value
        objVenueDetails.OwningGroupID = CInt(hdnGroupOwnerID.Value)
        If txtDate.Value <> "" Then
            objVenueDetails.ScheduledMaintenance = dtfConvert.CorrectFormat(txtDate.Value)
        End If

        'Run these methods
        objVenueDetails.SetVenueDetails()
        hdnVenueID.Value = objVenueDetails.VenueID.ToString
    End Sub

    'ADDRESS Subs and Functions

    Sub Get_VenueAddress()
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = New Guid(hdnVenueID.Value)
        objAddressDetails.ParentTypeID = ParentType.OrgRegion
        objAddressDetails.AddressNumber = 1

        'Run these methods
        objAddressDetails.Get_AddressDetails()

        'Set Class Properties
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
        txtWebURL.Value = objAddressDetails.WebSiteURL
        txtFTP.Value = objAddressDetails.FTPSiteURL
    End Sub

    Sub Save_VenueAddress()
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = New Guid(hdnVenueID.Value)
        objAddressDetails.ParentTypeID = ParentType.OrgRegion
        objAddressDetails.AddressNumber = 1
        objAddressDetails.AddressTypeID = 1
        objAddressDetails.CreatedBy = objUserDetails.UserID
        objAddressDetails.LastUpdatedBy = CInt(objUserDetails.UserID)

        'Set Class Properties
        objAddressDetails.AddressName = txtVenueName1.Value
        objAddressDetails.Address1 = txtStreet1.Value
        objAddressDetails.Address2 = txtStreet2.Value
        objAddressDetails.Address3 = txtStreet3.Value
        objAddressDetails.City = txtCity.Value
        objAddressDetails.StateID = selStates.Items(selStates.SelectedIndex).Value
        objAddressDetails.Zip = txtPCode.Value
        objAddressDetails.CountryID = selCountries.Items(selCountries.SelectedIndex).Value
        objAddressDetails.Telephone1 = txtPhone1.Value
        objAddressDetails.Telephone2 = txtPhone2.Value
        objAddressDetails.Telephone3 = txtPhone3.Value
        objAddressDetails.Fax1 = txtFax1.Value
        objAddressDetails.Fax2 = txtFax2.Value
        objAddressDetails.EmailAddress1 = txtEmail1.Value
        objAddressDetails.EmailAddress2 = txtEmail2.Value
        objAddressDetails.WebSiteURL = txtWebURL.Value
        objAddressDetails.FTPSiteURL = txtFTP.Value

        'Run these methods
        objAddressDetails.Set_AddressDetails()
    End Sub

    Public Sub Setup_States()
        Dim reader As SqlDataReader
        Dim i As Integer = 0
        selStates.Items.Clear()
        If IsNumeric(strSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
        End If

        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        If Not IsNumeric(strSelectedCountry) Then
            db.AddInParameter(cmd, "@CountryName", DbType.String, strSelectedCountry)
        End If
        reader = CType(db.ExecuteReader(cmd), SqlDataReader)
        While reader.Read()
            selStates.Items.Add(New ListItem(CStr(reader("StateName")), CStr(reader("StateID"))))
            If IsNumeric(strSelectedState) Then
                If CInt(reader("StateID")) = CInt(strSelectedState) Then selStates.Items(i).Selected = True
            Else
                If CStr(reader("StateName")) = strSelectedState Then selStates.Items(i).Selected = True
            End If
            i += 1
        End While

        reader.Close()
        reader = Nothing

        'Insert The Please Choose Option
        selStates.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Public Sub Setup_Countries()
        Dim reader As SqlDataReader
        Dim i As Integer
        selCountries.Items.Clear()
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        Dim db As Database = New SqlDatabase(strConnect)
        reader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        i = 0
        While reader.Read()
            selCountries.Items.Add(New ListItem(CStr(reader("CountryName")), CStr(reader("CountryID"))))
            If IsNumeric(strSelectedCountry) Then
                If CInt(strSelectedCountry) = CInt(reader("CountryID")) Then selCountries.Items(i).Selected = True
            Else
                If strSelectedCountry = Trim(CStr(reader("CountryName"))) Then selCountries.Items(i).Selected = True
            End If
            i += 1
        End While
        reader.Close()
        reader = Nothing

        'Insert The Please Choose Option
        selCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ' GROUP OWNER FUNCTIONS

    Sub GetGroupOwner()

        If IsNumeric(hdnGroupOwnerID.Value) Then
            Dim oGroup As New SecurityProfile
            oGroup.ConnectionString = strConnect
            oGroup.SecProfileID = hdnGroupOwnerID.Value
            oGroup.Get_Profile()
            strGroupOwner = "<u><i>" & Server.HtmlEncode(oGroup.ProfileName) & "</i></u>"

        End If

    End Sub

End Class
