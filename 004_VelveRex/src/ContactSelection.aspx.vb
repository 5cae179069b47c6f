Option Compare Text
Option Explicit On 

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Resources
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient


''' <summary>
''' Fills the selContacts list with contacts read from the contact, contact-organization, address
''' and organization tables. The query string decides which contacts are listed, how each item's
''' text and value are built, and whether items are styled.
''' </summary>
Public Class ContactSelection
    Inherits System.Web.UI.Page

    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so the settings object already exists when
    ''' Region and ConnectionString are read from it.
    ''' </summary>
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' Shared by Display_Contacts and GetAllOrganizationForContact; each call overwrites it before
    ''' running its own query.
    ''' </summary>
    Dim strSQL As String


    ''' <summary>
    ''' Stays 0 unless selMode is numeric. A value of 3 keeps the organization ID out of each list
    ''' item's value.
    ''' </summary>
    Public intSelectMode As Integer = 0
    ''' <summary>
    ''' Chooses the listing in Page_Load: 1 and 3 take the optional OrganizationID filter, and 2
    ''' derives the organizations from ContactID.
    ''' </summary>
    Public intTypeID As Integer = 0

    ''' <summary>
    ''' When this equals "txtPrimaryContact", items carry only the ContactID and a plain name, with
    ''' no organization suffix or colour.
    ''' </summary>
    Public strUpdateField As String
    Public strHiddenField As String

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
    ''' The query string is read only on the first request. On postbacks these fields keep their
    ''' defaults (mode 0, update field Nothing) and the list is not refilled, but DataBind still
    ''' runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strContactID As String = ""
        Dim strOrganizationID As String = ""

        If Not Page.IsPostBack Then

            ' In VB a missing key (Nothing) compares equal to "", so an absent parameter counts as
            ' empty here.
            If Request.QueryString("updateField") <> "" Then
                strUpdateField = Request.QueryString("updateField")
            End If

            If Request.QueryString("hiddenField") <> "" Then
                strHiddenField = Request.QueryString("hiddenField")
            End If


            ' IsNumeric accepts decimals and CInt rounds them, so selMode=2.6 becomes 3.
            If IsNumeric(Request.QueryString("selMode")) Then
                intSelectMode = CInt(Request.QueryString("selMode"))
            End If


            If IsNumeric(Request.QueryString("TypeID")) Then
                intTypeID = CInt(Request.QueryString("TypeID"))
            Else
                ' Response.Redirect(url) ends the response, so nothing below runs for a
                ' non-numeric TypeID.
                Response.Redirect("Denied.aspx")
            End If

            If Request.QueryString("OrganizationID") <> "" Then
                ' Wraps the ID in single quotes and doubles any embedded quotes, so it becomes one
                ' string literal inside Display_Contacts' IN list, e.g. abc becomes 'abc'.
                strOrganizationID = "'" & Replace(Request.QueryString("OrganizationID"), "'", "''") & "'"
            End If

            If Request.QueryString("ContactID") <> "" Then
                strContactID = Request.QueryString("ContactID")
            End If

            ' Types 1 and 3 behave the same. Type 2 requires ContactID and replaces any
            ' query-string OrganizationID with that contact's organizations; an empty result
            ' leaves an empty list. Any other type fills nothing.
            Select Case intTypeID
                Case 1
                    Display_Contacts(strOrganizationID, strContactID)
                Case 2
                    If strContactID <> "" Then
                        strOrganizationID = GetAllOrganizationForContact(strContactID)
                        If strOrganizationID <> "" Then
                            Display_Contacts(strOrganizationID, strContactID)
                        Else
                            selContacts.Items.Clear()
                        End If
                    Else
                        Response.Redirect("Denied.aspx")
                    End If
                Case 3
                    Display_Contacts(strOrganizationID, strContactID)
            End Select

        End If


        Page.DataBind()

    End Sub
    ''' <summary>
    ''' OrganizationID is either empty, meaning no organization filter, or a comma-separated list of
    ''' quoted IDs as built in Page_Load or GetAllOrganizationForContact.
    ''' </summary>
    Sub Display_Contacts(ByVal OrganizationID As String, ByVal ContactID As String)

        selContacts.Items.Clear()


        ' Name1 comes from the linked organization when OrganizationID is set, otherwise from the
        ' contact-organization row itself. Only contacts not flagged ToBeDeleted and with
        ' OrganizationNumber 1 are returned, and DISTINCT collapses identical rows.
        strSQL = "SELECT DISTINCT (CASE WHEN tbl_VCRMContactOrganization.OrganizationID IS NULL THEN tbl_VCRMContactOrganization.Name1 WHEN tbl_VCRMContactOrganization.OrganizationID IS NOT NULL THEN tbl_VCRMOrganization.Name1 END) AS Name1, tbl_VCRMContactOrganization.OrganizationID, tbl_VCRMContactOrganization.ContactID, FirstName, MiddleName, LastName, tbl_VCRMContactOrganization.OrganizationNumber, tbl_VCRMAddresses.AddressTypeID, tbl_VCRMAddresses.AddressName, tbl_VCRMAddresses.Address1, tbl_VCRMAddresses.Address2, tbl_VCRMAddresses.Address3, tbl_VCRMAddresses.City, tbl_VCRMAddresses.EmailAddress1, tbl_VCRMAddresses.Telephone1, tbl_VCRMAddresses.Fax1, tbl_VCRMAddresses.WebSiteURL, tbl_VCRMAddresses.FTPSiteURL, tbl_VCRMAddresses.IsPrivate, tbl_VCRMAddresses.IsMailingAddress, tbl_VCRMContactOrganization.IsPrimaryOrganization, tbl_VCRMContactOrganization.JobTitle FROM tbl_VCRMAddresses RIGHT OUTER JOIN tbl_VCRMContact LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
                    " WHERE tbl_VCRMContact.ToBeDeleted <> 1 AND tbl_VCRMContactOrganization.OrganizationNumber = 1"

        If OrganizationID <> "" Then
            strSQL = strSQL & " AND tbl_VCRMContactOrganization.OrganizationID IN (" & OrganizationID & ")"
        End If

        strSQL = strSQL & " Order By LastName, MiddleName, FirstName, Name1, OrganizationNumber"

        Dim counter As Integer = 0

        Dim SQLdb As SqlDatabase
        Dim drContacts As SqlDataReader
        Dim strDisplayName As String
        Dim strValue As String

        ' The reader is opened before the Try, so if ExecuteReader fails there is no reader for
        ' Finally to close.
        SQLdb = New SqlDatabase(strConnect)
        drContacts = SQLdb.ExecuteReader(CommandType.Text, strSQL)
        Try

        While drContacts.Read

            Dim strFirstName As String = drContacts("FirstName").ToString
            Dim strMiddleName As String
            ' The middle name carries its own leading space, giving "Smith, John A" or just
            ' "Smith, John".
            If Not IsDBNull(drContacts("MiddleName")) Then
                strMiddleName = " " & CStr(drContacts("MiddleName"))
            Else
                strMiddleName = ""
            End If
            Dim strLastName As String = drContacts("LastName").ToString

            strDisplayName = strLastName & ", " & strFirstName

            If strMiddleName <> "" Then
                strDisplayName = strDisplayName & strMiddleName
            End If

            strValue = drContacts("ContactID").ToString

            ' The value is "contactID,organizationID" unless the update field is
            ' txtPrimaryContact, the mode is 3, or the row has no organization. In those cases it
            ' is the bare ContactID.
            If strUpdateField <> "txtPrimaryContact" And intSelectMode <> 3 Then
                If Not IsDBNull(drContacts("OrganizationID")) Then
                    strValue = strValue & "," & drContacts("OrganizationID").ToString
                End If
            End If

            ' Rebuilds the same plain name, so the organization suffix below is skipped for this
            ' field.
            If strUpdateField = "txtPrimaryContact" Then
                strDisplayName = strLastName & ", " & strFirstName

                If strMiddleName <> "" Then
                    strDisplayName = strDisplayName & strMiddleName
                End If
            ElseIf Not IsDBNull(drContacts("Name1")) AndAlso Not IsDBNull(drContacts("OrganizationID")) Then
                ' With a filter, the suffix is added only when the filter holds several IDs
                ' (contains a comma): "'a', 'b'" gives "Smith, John (Acme)", while a single ID
                ' gives no suffix. Without a filter, the suffix is always added.
                If OrganizationID <> "" Then
                    If InStr(OrganizationID, ",") <> 0 Then
                        strDisplayName = strDisplayName & " (" & CStr(drContacts("Name1")) & ")"
                    Else
                        strDisplayName = strDisplayName
                    End If
                ElseIf intTypeID = 1 Then
                    strDisplayName = strDisplayName & " (" & CStr(drContacts("Name1")) & ")"
                Else
                    strDisplayName = strDisplayName & " (" & CStr(drContacts("Name1")) & ")"
                End If
            End If

            selContacts.Items.Add(New ListItem(strDisplayName, strValue))

            If strUpdateField <> "txtPrimaryContact" Then
                ' Rows whose OrganizationNumber is not 1 get a green inline colour. The item is
                ' addressed by counter, which equals its index because counter rises once per
                ' added item.
                If Not IsDBNull(drContacts("OrganizationNumber")) AndAlso CInt(drContacts("OrganizationNumber")) <> 1 Then
                    selContacts.Items(counter).Attributes("style") = "color:#74B71B"
                End If
            End If

            counter = counter + 1
        End While
        Finally
            ' The reader is closed even if reading or adding a row throws.
            drContacts.Close()
        End Try
        drContacts = Nothing


    End Sub

    ''' <summary>
    ''' Returns the contact's organization IDs as quoted, comma-separated text ready for
    ''' Display_Contacts' IN clause, or "" when there are none. Rows o1 and o2 build "'o1', 'o2', ",
    ''' which is trimmed to "'o1', 'o2'".
    ''' </summary>
    Public Function GetAllOrganizationForContact(ByVal ContactID As String) As String

        Dim drContacts As SqlDataReader
        Dim SQLdb As SqlDatabase
        Dim strOrganizations As String = ""
        ' ContactID is quoted with embedded quotes doubled, and only contacts whose ToBeDeleted is
        ' 0 match.
        strSQL = "SELECT (CASE WHEN tbl_VCRMContactOrganization.OrganizationID IS NULL THEN dbo.tbl_VCRMContactOrganization.Name1 WHEN tbl_VCRMContactOrganization.OrganizationID IS NOT NULL THEN dbo.tbl_VCRMOrganization.Name1 END) AS Name1, dbo.tbl_VCRMContactOrganization.ContactID, CONVERT(nvarchar(300), FirstName + ' ' + MiddleName + ' ' + LastName) AS FullName, dbo.tbl_VCRMContactOrganization.OrganizationID, dbo.tbl_VCRMAddresses.AddressTypeID, dbo.tbl_VCRMAddresses.AddressName, dbo.tbl_VCRMAddresses.Address1, dbo.tbl_VCRMAddresses.Address2, dbo.tbl_VCRMAddresses.Address3, dbo.tbl_VCRMAddresses.City, dbo.tbl_VCRMAddresses.EmailAddress1, dbo.tbl_VCRMAddresses.Telephone1, dbo.tbl_VCRMAddresses.Fax1, dbo.tbl_VCRMAddresses.WebSiteURL, dbo.tbl_VCRMAddresses.FTPSiteURL, dbo.tbl_VCRMAddresses.IsPrivate, dbo.tbl_VCRMAddresses.IsMailingAddress, dbo.tbl_VCRMContactOrganization.IsPrimaryOrganization, dbo.tbl_VCRMContactOrganization.JobTitle " & _
                    "FROM dbo.tbl_VCRMOrganization RIGHT OUTER JOIN dbo.tbl_VCRMAddresses RIGHT OUTER JOIN dbo.tbl_VCRMContactOrganization ON dbo.tbl_VCRMAddresses.AddressID = dbo.tbl_VCRMContactOrganization.AddressID ON dbo.tbl_VCRMOrganization.OrganizationID = dbo.tbl_VCRMContactOrganization.OrganizationID INNER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " & _
                    " Where tbl_VCRMContactOrganization.ContactID = '" & Replace(ContactID, "'", "''") & "' And tbl_VCRMContact.ToBeDeleted = 0"

        SQLdb = New SqlDatabase(strConnect)
        drContacts = SQLdb.ExecuteReader(CommandType.Text, strSQL)
        While drContacts.Read
            ' Rows with no linked organization are skipped, so a contact with none returns "".
            If Not IsDBNull(drContacts("OrganizationID")) Then
                strOrganizations = strOrganizations & "'" & drContacts("OrganizationID").ToString & "', "
            End If
        End While
        drContacts.Close()
        drContacts = Nothing

        ' Strips the trailing ", ". An empty result is left as "".
        If Len(strOrganizations) > 2 Then
            strOrganizations = Left(strOrganizations, Len(strOrganizations) - 2)
        End If


        Return strOrganizations

    End Function

End Class
