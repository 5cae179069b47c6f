Option Compare Text
Option Strict Off
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' Loads one organization, its primary contact and the first address of each for display through
''' public fields read by the markup.
''' </summary>
Public Class OrganizationSummary
    Inherits System.Web.UI.Page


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

    Dim oVelveRexGlobalSettings As New GlobalSettings
    Public hshSystemLabels As New Hashtable
    ''' <summary>
    ''' This initializer depends on oVelveRexGlobalSettings, which works only because field
    ''' initializers run in declaration order.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Public oOrganizationDetails As New OrganizationDetails
    Public oContactDetails As New ContactDetails
    Public oOrganizationAddress As New AddressDetails()
    Public oContactAddress As New AddressDetails()
    Public oDateFormat As New DateFormatTools
    Private objUserDetails As Object

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Security Check Code
        Dim oSecurityCheck As New SecurityCheck
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            ' The redirect ends the response, so no data is loaded for a user who fails the check.
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If


        ' The labels are reassigned on every request, postbacks included, so the markup always has
        ' them.
        hshSystemLabels = Me.oVelveRexGlobalSettings.SysLabels
        If Not Page.IsPostBack Then
            Dim strOrganizationID As String = Request.QueryString("OrganizationID")
            Dim gCheckOrganizationID As Guid
            ' The TryParse guard keeps New Guid from throwing; a missing or malformed id becomes
            ' "", and the page then binds empty objects.
            If Not Guid.TryParse(strOrganizationID, gCheckOrganizationID) Then strOrganizationID = ""

            If strOrganizationID <> "" Then
                oOrganizationDetails.OrganizationID = New Guid(strOrganizationID)
                oOrganizationDetails.ConnectionString = strConnect
                oOrganizationDetails.Get_OrganizationDetails(1)

                ' PrimaryContactID is filled by Get_OrganizationDetails, so this test must follow
                ' that call; Guid.Empty is treated as having no primary contact.
                If Not oOrganizationDetails.PrimaryContactID.Equals(Guid.Empty) Then
                    oContactDetails.ContactID = oOrganizationDetails.PrimaryContactID
                    oContactDetails.ConnectionString = strConnect
                    oContactDetails.Get_ContactDetails()

                    oContactAddress.ParentID = oOrganizationDetails.PrimaryContactID
                    oContactAddress.ConnectionString = strConnect
                    oContactAddress.ParentTypeID = ParentType.Contact
                    oContactAddress.AddressNumber = 1
                    oContactAddress.AddressTypeID = 1
                    oContactAddress.Get_AddressDetails()
                End If

                ' The organization address is loaded whether or not a primary contact was found,
                ' using the same number and type values as the contact address.
                oOrganizationAddress.ParentID = New Guid(strOrganizationID)
                oOrganizationAddress.ConnectionString = strConnect
                oOrganizationAddress.ParentTypeID = ParentType.Organization
                oOrganizationAddress.AddressNumber = 1
                oOrganizationAddress.AddressTypeID = 1
                oOrganizationAddress.Get_AddressDetails()

            End If
        End If

        ' DataBind runs on postbacks too, when the detail objects are newly created and unloaded.
        Page.DataBind()
    End Sub


End Class
