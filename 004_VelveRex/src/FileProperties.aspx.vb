' Shows a properties panel for one stored record (an organization, contact, address,
' contact-organization entry, correspondence, note, function, venue or contract) with its title,
' an icon, who created and last changed it, and when. On the first request Page_Load copies the
' query-string keys into page fields, then picks exactly one getter by a fixed order of
' precedence. Each getter reads the first matching row and fills the shared image and label
' controls. It resolves the creator and updater ids to names through GetUserFullName, which runs a
' separate query per id. The getters read their inputs only from the fields Page_Load sets, so
' they must run after it, and string comparisons here are case-insensitive under Option Compare
' Text.
Option Compare Text

Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.velveRex.Library


Public Class FileProperties
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Supplies the connection string and the system label used in organization titles; it must be
    ''' declared before strConnect because field initializers run in declaration order.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' Shared by the getters: each overwrites it with its own statement before running, so no text
    ''' carries over between them; GetUserFullName declares a local of the same name, so its lookup
    ''' leaves the caller's text alone.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' The key fields below are filled only by Page_Load from the query string and read by the
    ''' getters; an absent or empty key leaves a string field as Nothing and a numeric field at 0.
    ''' </summary>
    Dim strOrganizationID As String
    Dim strContactID As String
    Dim strCorrespondenceID As String
    Dim strFunctionID As String
    Dim strVenueID As String
    Dim strNoteID As String
    ''' <summary>
    ''' Zero means no address number was given; Page_Load tests it against Nothing, which for an
    ''' Integer is 0.
    ''' </summary>
    Dim intAddressNum As Integer
    Dim intOrganizationNum As Integer
    ''' <summary>
    ''' Only a positive value selects the contract view.
    ''' </summary>
    Dim intContractID As Integer

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents imgIcon As System.Web.UI.WebControls.Image
    Protected WithEvents lblFileName As System.Web.UI.WebControls.Label
    Protected WithEvents lblCreatedBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblModifiedBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblDateEntered As System.Web.UI.WebControls.Label
    Protected WithEvents lblLastUpdated As System.Web.UI.WebControls.Label
    Protected WithEvents btnClose As System.Web.UI.HtmlControls.HtmlInputButton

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
        'Put user code to initialize the page here

        If Not (Page.IsPostBack) Then

            ' QueryString returns Nothing for an absent key, and VB compares Nothing as equal to
            ' "", so absent and empty keys both skip the assignment.
            If Request.QueryString("OrganizationID") <> "" Then
                strOrganizationID = Request.QueryString("OrganizationID")
            End If

            If Request.QueryString("ContactID") <> "" Then
                strContactID = Request.QueryString("ContactID")
            End If

            If Request.QueryString("CorrespondenceID") <> "" Then
                strCorrespondenceID = Request.QueryString("CorrespondenceID")
            End If

            ' IsNumeric guards CInt: a value such as "3.6" passes and CInt rounds it to 4, while
            ' text such as "abc" leaves the field at 0.
            If IsNumeric(Request.QueryString("AddressNum")) = True Then
                intAddressNum = CInt(Request.QueryString("AddressNum"))
            End If

            If IsNumeric(Request.QueryString("OrgNum")) = True Then
                intOrganizationNum = CInt(Request.QueryString("OrgNum"))
            End If

            If Request.QueryString("FunctionID") <> "" Then
                strFunctionID = Request.QueryString("FunctionID")
            End If

            If Request.QueryString("VenueID") <> "" Then
                strVenueID = Request.QueryString("VenueID")
            End If

            If Request.QueryString("NoteID") <> "" Then
                strNoteID = Request.QueryString("NoteID")
            End If
            If IsNumeric(Request.QueryString("ContractID")) = True Then
                intContractID = CInt(Request.QueryString("ContractID"))
            End If

            ' Exactly one view is chosen, in this precedence: organization, contact,
            ' correspondence, note, function, venue, contract. For example,
            ' ?OrganizationID=X&NoteID=Y shows the organization and ignores the note.
            If strOrganizationID <> "" Then
                'ORGANIZATION PROPERTIES

                If intAddressNum <> Nothing Then
                    'VIEW ADDRESS PROPERTIES
                    GetAddressProperties()
                Else
                    'VIEW ORGANIZATION PROPERTIES
                    GetOrganizationProperties()
                End If
                '******************************************************************

            ElseIf strContactID <> "" Then
                'VIEW CONTACT PROPERTIES

                If intAddressNum <> Nothing Then
                    'VIEW ADDRESS PROPERTIES
                    GetAddressProperties()
                ElseIf intOrganizationNum <> Nothing Then
                    'VIEW CONTACT/ORGANIZATION PROPERTIES
                    GetContactOrgProperties()
                Else
                    GetContactProperties()
                End If
                '******************************************************************

            ElseIf strCorrespondenceID <> "" Then
                'VIEW CORRESPONDENCE PROPERTIES
                GetCorrespondenceProperties()
                '******************************************************************

            ElseIf strNoteID <> "" Then
                'VIEW NOTES PROPERTIES
                GetNotesProperties()
                '******************************************************************

            ElseIf strFunctionID <> "" Then
                'VIEW CONVENTION PROPERTIES
                GetFunctionProperties()
                '******************************************************************

            ElseIf strVenueID <> "" Then
                'VIEW VENUE PROPERTIES
                GetVenueProperties()
                '******************************************************************

            ElseIf intContractID > 0 Then
                'VIEW CONTRACT PROPERTIES
                GetContractProperties()
                '******************************************************************

            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the panel for the venue in strVenueID from the first matching row; if no row matches,
    ''' every control is left as it was.
    ''' </summary>
    Public Sub GetVenueProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date

        strSQL = "Select CreatedBy, LastUpdatedBy, VenueName1, DateEntered, LastUpdated " & _
         "From tbl_VCRMVenue  Where VenueID = @VenueID"

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' The id is passed as a string parameter, so it is matched exactly as it arrived in the
        ' query string.
        db.AddInParameter(cmd, "@VenueID", DbType.String, strVenueID)

        Dim dr As SqlDataReader
        dr = db.ExecuteReader(cmd)
        ' The Finally block closes the reader even if a field read or conversion below throws.
        Try

        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/function.gif"
            Me.lblFileName.Text = Server.HtmlEncode("Venue - " & dr("VenueName1"))
            ' GetUserFullName takes an Integer, so CreatedBy and LastUpdatedBy must hold values
            ' convertible to a user id; each call runs its own query while this reader is still
            ' open.
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))


            ' Assigning to Date requires both columns to hold date values; a null cannot be
            ' converted.
            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            ' The label joins the long date and the long time with a space, both formatted for the
            ' current culture.
            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        Finally
        dr.Close()
        dr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the venue view, keyed by strFunctionID, titled by FunctionName and sharing
    ''' the function icon.
    ''' </summary>
    Public Sub GetFunctionProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date

        strSQL = "Select CreatedBy, LastUpdatedBy, FunctionName, DateEntered, LastUpdated " & _
         "From tbl_VCRMFunction  Where FunctionID = @FunctionID"

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@FunctionID", DbType.String, strFunctionID)

        Dim dr As SqlDataReader
        dr = db.ExecuteReader(cmd)

        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/function.gif"
            Me.lblFileName.Text = Server.HtmlEncode("Function - " & dr("FunctionName"))
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))

            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        dr.Close()
        dr = Nothing

    End Sub

    ''' <summary>
    ''' Shows the organization entry numbered intOrganizationNum for the contact in strContactID, as
    ''' listed on that contact.
    ''' </summary>
    Public Sub GetContactOrgProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date

        ' The CASE takes the linked organization's Name1 when the row references an organization,
        ' and otherwise the Name1 stored on the contact-organization row itself; the LEFT OUTER
        ' JOIN keeps rows with no linked organization. The number is appended as text, e.g. 2
        ' gives "OrganizationNumber = 2".
        strSQL = "Select " + _
                "(Case When tbl_VCRMContactOrganization.OrganizationID Is Null Then dbo.tbl_VCRMContactOrganization.Name1 " + _
                "When tbl_VCRMContactOrganization.OrganizationID Is Not Null Then dbo.tbl_VCRMOrganization.Name1 End) As Name1, " + _
                "tbl_VCRMContactOrganization.CreatedBy, tbl_VCRMContactOrganization.LastUpdatedBy, tbl_VCRMContactOrganization.DateEntered, " + _
                "tbl_VCRMContactOrganization.LastUpdated " + _
                "From tbl_VCRMContactOrganization LEFT OUTER JOIN tbl_VCRMOrganization " + _
                "ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID " + _
                " Where ContactID = @ContactID And OrganizationNumber = " & intOrganizationNum


        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ContactID", DbType.String, strContactID)

        Dim dr As SqlDataReader
        dr = db.ExecuteReader(cmd)

        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/building.gif"
            ' The prefix comes from the global settings and is added without encoding; only the
            ' database name is HTML-encoded, and CStr needs it to be non-null.
            Me.lblFileName.Text = oVelveRexGlobalSettings.SysLabels("SysLabel1") & " - " & Server.HtmlEncode(CStr(dr("Name1")))
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))


            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        dr.Close()
        dr = Nothing

    End Sub
    ''' <summary>
    ''' Shows the note in strNoteID, titled by its Subject, with the same date and user handling as
    ''' the other views.
    ''' </summary>
    Public Sub GetNotesProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date

        strSQL = "Select CreatedBy, LastUpdatedBy, Subject, DateEntered, LastUpdated " & _
         "From tbl_VCRMNotes  Where NoteID = @NoteID"

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@NoteID", DbType.String, strNoteID)

        Dim dr As SqlDataReader
        dr = db.ExecuteReader(cmd)

        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/notes2.gif"
            Me.lblFileName.Text = Server.HtmlEncode("Notes - " & dr("Subject"))
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))


            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        dr.Close()
        dr = Nothing

    End Sub

    ''' <summary>
    ''' Shows the correspondence item in strCorrespondenceID, titled by its Subject and marked with
    ''' the editor icon.
    ''' </summary>
    Public Sub GetCorrespondenceProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date

        strSQL = "Select CreatedBy, LastUpdatedBy, Subject, DateEntered, LastUpdated " & _
         "From tbl_VCRMCorrespondence  Where CorrespondenceID = @CorrespondenceID"

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@CorrespondenceID", DbType.String, strCorrespondenceID)

        Dim dr As SqlDataReader
        dr = db.ExecuteReader(cmd)

        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/editor1.gif"
            Me.lblFileName.Text = Server.HtmlEncode("Correspondence - " & dr("Subject"))
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))


            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        dr.Close()
        dr = Nothing

    End Sub

    ''' <summary>
    ''' Shows address number intAddressNum belonging to the organization or contact given; addresses
    ''' of both kinds share one table and are told apart by ParentID.
    ''' </summary>
    Public Sub GetAddressProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date
        Dim strParentID As String = ""

        strSQL = "Select AddressName, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated " + _
         "From tbl_VCRMAddresses "


        ' The organization is preferred over the contact, matching Page_Load's order; since
        ' Page_Load calls this only when one of the two ids is set, the Where clause is appended
        ' on every call it makes.
        If strOrganizationID <> "" Then
            strParentID = strOrganizationID
            strSQL = strSQL & " Where ParentID = @ParentID And AddressNumber = " & intAddressNum
        ElseIf strContactID <> "" Then
            strParentID = strContactID
            strSQL = strSQL & " Where ParentID = @ParentID And AddressNumber = " & intAddressNum

        End If

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' The parameter is added in every case; strParentID stays "" only when neither id is set.
        db.AddInParameter(cmd, "@ParentID", DbType.String, strParentID)

        Dim dr As SqlDataReader
        dr = db.ExecuteReader(cmd)

        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/contacts1.gif"
            Me.lblFileName.Text = Server.HtmlEncode("Address - " & dr("AddressName"))
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))


            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        dr.Close()
        dr = Nothing

    End Sub

    ''' <summary>
    ''' Shows the organization in strOrganizationID; its title uses the same system-label prefix as
    ''' the contact-organization view.
    ''' </summary>
    Public Sub GetOrganizationProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date

        strSQL = "Select CreatedBy, LastUpdatedBy, Name1, DateEntered, LastUpdated" + _
         " From tbl_VCRMOrganization  Where OrganizationID = @OrganizationID"

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@OrganizationID", DbType.String, strOrganizationID)

        Dim dr As SqlDataReader

        dr = db.ExecuteReader(cmd)
        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/building.gif"
            Me.lblFileName.Text = oVelveRexGlobalSettings.SysLabels("SysLabel1") & " - " & Server.HtmlEncode(CStr(dr("Name1")))

            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))

            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        dr.Close()
        dr = Nothing

    End Sub

    ''' <summary>
    ''' Shows the contact in strContactID, titled by a name assembled from its stored parts.
    ''' </summary>
    Public Sub GetContactProperties()

        Dim dtDateEntered As Date
        dtDateEntered = Nothing
        Dim dtLastUpdated As Date
        dtLastUpdated = Nothing
        Dim strFullName As String
        strFullName = ""

        strSQL = "Select CreatedBy, LastUpdatedBy, FirstName, MiddleName, LastName, DateEntered, LastUpdated" + _
         " From tbl_VCRMContact  Where ContactID = @ContactID"

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ContactID", DbType.String, strContactID)
        Dim dr As SqlDataReader
        dr = db.ExecuteReader(cmd)


        If dr.Read() Then


            ' The name is built from the non-null parts, each later part preceded by a space:
            ' First "A", Middle null, Last "B" gives "A B"; with FirstName null the result starts
            ' with a space, " B".
            If IsDBNull(dr("FirstName")) = False Then
                strFullName = dr("FirstName")
            End If

            If IsDBNull(dr("MiddleName")) = False Then
                strFullName = strFullName & " " & dr("MiddleName")
            End If

            If IsDBNull(dr("LastName")) = False Then
                strFullName = strFullName & " " & dr("LastName")
            End If

            Me.imgIcon.ImageUrl = "images/people2.gif"
            Me.lblFileName.Text = Server.HtmlEncode("Contact - " & strFullName)
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))


            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        dr.Close()
        dr = Nothing

    End Sub

    ''' <summary>
    ''' Returns "First Last" for the user id, "" when no user matches, and only the first name when
    ''' LastName is null; a null FirstName leaves a leading space before the last name.
    ''' </summary>
    Function GetUserFullName(ByVal UserID As Integer) As String

        Dim dr As SqlDataReader
        Dim strFullName As String
        strFullName = ""
        Dim strSQL As String
        strSQL = ""

        ' The id is an Integer, so the statement is built by appending its digits, e.g. 12 gives
        ' "Where UserID = 12".
        strSQL = "Select FirstName, LastName From tbl_Users " & _
         " Where UserID = " & UserID

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        dr = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read() Then

            If IsDBNull(dr("FirstName")) = False Then
                strFullName = dr("FirstName")
            End If

            If IsDBNull(dr("LastName")) = False Then
                strFullName = strFullName & " " & dr("LastName")
            End If

        End If

        dr.Close()
        dr = Nothing

        Return strFullName

    End Function

    ''' <summary>
    ''' Shows the contract in intContractID, which Page_Load only reaches with a positive value; the
    ''' id is appended to the statement text rather than passed as a parameter.
    ''' </summary>
    Public Sub GetContractProperties()

        Dim dtDateEntered As Date
        Dim dtLastUpdated As Date

        strSQL = "Select CreatedBy, LastUpdatedBy, ContractTitle, DateEntered, LastUpdated " & _
         "From tbl_VCRMContracts  Where ContractID = " & intContractID

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)

        Dim dr As SqlDataReader
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        Try

        If dr.Read() Then

            Me.imgIcon.ImageUrl = "images/contract.gif"
            ' Titled by ContractTitle, with the contract icon; the user and date handling matches
            ' the other views.
            Me.lblFileName.Text = Server.HtmlEncode("Contract - " & dr("ContractTitle"))
            Me.lblCreatedBy.Text = Server.HtmlEncode(GetUserFullName(dr("CreatedBy")))
            Me.lblModifiedBy.Text = Server.HtmlEncode(GetUserFullName(dr("LastUpdatedBy")))


            dtDateEntered = dr("DateEntered")
            dtLastUpdated = dr("LastUpdated")

            Me.lblDateEntered.Text = FormatDateTime(dtDateEntered, DateFormat.LongDate) & " " & FormatDateTime(dtDateEntered, DateFormat.LongTime)
            Me.lblLastUpdated.Text = FormatDateTime(dtLastUpdated, DateFormat.LongDate) & " " & FormatDateTime(dtLastUpdated, DateFormat.LongTime)

        End If

        Finally
        dr.Close()
        dr = Nothing
        End Try

    End Sub

End Class
