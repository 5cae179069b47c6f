Option Compare Text
Option Explicit On 

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' Shows one contact's summary, including details, photo, organization data and two addresses. It
''' loads them only after a security check passes and only when ContactID is a valid GUID.
''' </summary>
Public Class ContactSummary
    Inherits System.Web.UI.Page


    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' Replaced on every request with the settings' SysLabels once the security check passes.
    ''' </summary>
    Public hshSystemLabels As New Hashtable
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    ''' <summary>
    ''' These detail objects are filled in Page_Load before DataBind, so the page's bindings see
    ''' loaded values.
    ''' </summary>
    Public oContactDetails As New AlreRen.velveRex.Library.ContactDetails
    Public oBusinessDetails As New AlreRen.velveRex.Library.BusinessDetails
    Public oAddressDetails1 As New AlreRen.velveRex.Library.AddressDetails
    Public oAddressDetails2 As New AlreRen.velveRex.Library.AddressDetails
    Public oDateFormat As New AlreRen.velveRex.Library.DateFormatTools
    Private objUserDetails As Object


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The security check runs on every request, postbacks included. A failure redirects with
    ''' ErrorID=1001, which ends the response before anything else loads.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Dim oSecurity As New SecurityCheck
        If Not oSecurity.RunCheck(objUserDetails) Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If
        hshSystemLabels = oVelveRexGlobalSettings.SysLabels


        If Not Page.IsPostBack Then

            Dim strContactID As String = Request.QueryString("ContactID")
            Dim gCheckContactID As Guid
            ' A ContactID that is not a GUID is blanked, which skips all loading below and keeps
            ' the New Guid(strContactID) calls from failing.
            If Not Guid.TryParse(strContactID, gCheckContactID) Then strContactID = ""
            Dim strOrganizationID As String = Request.QueryString("OrganizationID")

            If strContactID <> "" Then


                oContactDetails.ContactID = New Guid(strContactID)
                oContactDetails.ConnectionString = strConnect
                ' GetOrganizationName later writes OrganizationName onto this same object.
                oContactDetails.Get_ContactDetails()

                GetContactPhoto(strContactID)

                oBusinessDetails.ContactID = New Guid(strContactID)
                ' Loads the contact's first organization link. The OrganizationID is set only when
                ' one is supplied.
                oBusinessDetails.OrganizationNumber = 1

                If strOrganizationID <> "" Then
                    GetOrganizationName(strOrganizationID)
                    oBusinessDetails.OrganizationID = New Guid(strOrganizationID)
                End If

                oBusinessDetails.ConnectionString = strConnect
                oBusinessDetails.GetContactOrganization()


                oAddressDetails1.ParentID = New Guid(strContactID)
                ' ParentTypeID 2 ties these addresses to a contact. Address number 1 is loaded
                ' with type 1 and number 2 with type 2, one per object.
                oAddressDetails1.ParentTypeID = 2
                oAddressDetails1.AddressNumber = 1
                oAddressDetails1.AddressTypeID = 1
                oAddressDetails1.ConnectionString = strConnect
                oAddressDetails1.Get_AddressDetails()

                oAddressDetails2.ParentID = New Guid(strContactID)
                oAddressDetails2.ParentTypeID = 2
                oAddressDetails2.AddressNumber = 2
                oAddressDetails2.AddressTypeID = 2
                oAddressDetails2.ConnectionString = strConnect
                oAddressDetails2.Get_AddressDetails()

            End If

        End If


        Page.DataBind()

    End Sub
    ''' <summary>
    ''' Only the existence of a photo row matters. The image itself is served by
    ''' GetContactPhoto.aspx at width 170, and images/photo.gif is used when no row exists.
    ''' </summary>
    Sub GetContactPhoto(ByVal ContactID As String)
        strSQL = "Select ImageFileName1 From tbl_VCRMContactPhoto Where ContactID = '" & Replace(ContactID, "'", "''") & "'"

        Dim SQLdb As SqlDatabase
        Dim drContacts As SqlDataReader

        SQLdb = New SqlDatabase(strConnect)
        drContacts = SQLdb.ExecuteReader(CommandType.Text, strSQL)
        If drContacts.Read Then
            imgContactPhoto.Src = "GetContactPhoto.aspx?ContactID=" & ContactID & "&iWidth=170"
        Else
            imgContactPhoto.Src = "images/photo.gif"
        End If
        drContacts.Close()
        drContacts = Nothing

    End Sub

    ''' <summary>
    ''' Copies the first matching Name1 into oContactDetails.OrganizationName. If no row matches,
    ''' the property is left as it was.
    ''' </summary>
    Sub GetOrganizationName(ByVal OrganizationID As String)

        strSQL = "Select Name1 From tbl_VCRMOrganization Where OrganizationID = '" & Replace(OrganizationID, "'", "''") & "'"


        Dim SQLdb As SqlDatabase
        Dim drContacts As SqlDataReader
        SQLdb = New SqlDatabase(strConnect)
        drContacts = SQLdb.ExecuteReader(CommandType.Text, strSQL)
        Try
            If drContacts.Read Then
                oContactDetails.OrganizationName = CStr(drContacts("Name1"))
            End If
        Finally
            ' Closes the reader even if reading or converting Name1 throws.
            drContacts.Close()
        End Try
        drContacts = Nothing

    End Sub
End Class
