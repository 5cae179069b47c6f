Option Compare Text

Imports System
Imports Microsoft
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Data
Imports System.Data.Common
Imports System.Web.Mail
Imports System.Configuration.ConfigurationSettings
Imports System.Xml
Imports System.Web.UI.WebControls
Imports System.IO

Imports AlreRen.velveRex.Library
Imports AlreRen.ixvadorMenuDN2


''' <summary>
''' Serves a form for creating and editing one correspondence record under an organization, contact
''' or function parent (hidden TypeID 1, 2 or 3), and writes invitation data for type 1 records.
''' Page_Load drives the flow. A first request copies query-string IDs into hidden fields and loads
''' any stored record through GetCorrespondence. A postback with a numeric hdnSave reloads the
''' stored parents, checks rights and saves once or once per recipient. Both paths set the shared
''' intTypeID, intReadonly, intHours and intMinutes fields before the dropdowns are rebuilt, and
''' recipients travel in hdnTo as "Name[ContactID,OrganizationID];" entries.
''' </summary>
Public Class NewCorrespondence
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Settings object created when the page object is built; the fields below take their path,
    ''' region and connection string from it, so it must stay declared above them.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Dim strTrimLink As String = oVelveRexGlobalSettings.TrimPath

    ''' <summary>
    ''' Region code handed to DateFormatTools wherever a date is shown or written into SQL text;
    ''' strConnect is passed to every data object and SqlDatabase on this page.
    ''' </summary>
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString

    ''' <summary>
    ''' Shared by every query method: each one overwrites it before running, and UserCreated clears
    ''' it first so that an empty value means no query applies.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Late-bound object passed to SecurityCheck.RunCheck in Page_Load and later read for UserID
    ''' and Email when checking rights and saving.
    ''' </summary>
    Dim objUserDetails
    Dim objCorrespondence As CorrespondenceDetails
    ''' <summary>
    ''' Correspondence type of the stored or just-saved record; Setup_CorrespondenceType uses it to
    ''' preselect selType, so it must be set before that call.
    ''' </summary>
    Dim intTypeID As Integer
    Public intStatusID As Integer
    ''' <summary>
    ''' A value of 1 marks the record as read-only, which blocks saving in Page_Load. It is set by
    ''' stored types 1, 4 and 5, by an organization parent on first load and by
    ''' CheckSecurityProfile, and nothing sets it back to 0 during a request.
    ''' </summary>
    Public intReadonly As Integer = 0

    ''' <summary>
    ''' Hours and minutes of the stored duration, filled by SplitDuration and used by Setup_LogTime
    ''' to preselect the time dropdowns.
    ''' </summary>
    Dim intSeconds As Integer
    Dim intMinutes As Integer
    Dim intHours As Integer

    ''' <summary>
    ''' Style names filled by GetCSSStyles from index 1; Setup_CSSStyles reads indexes 1 to 100, so
    ''' slot 0 is never listed.
    ''' </summary>
    Dim strCSSStyles(100) As String
    Dim intNumStyles As Integer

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
    ''' Runs on every request; each branch must finish setting the type, read-only and duration
    ''' fields before the dropdowns are rebuilt at the bottom.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objSecure As New SecurityCheck()


        ' Response.Redirect with one argument ends the request, so nothing below runs for a user
        ' who fails the check.
        If Not objSecure.RunCheck(objUserDetails) Then Response.Redirect("Denied.aspx?ErrorID=1001")

        If Not Me.Page.IsPostBack Then
            InitialiseData()

            ' A fresh update GUID ties attachments to this form before the record exists;
            ' GetCorrespondence replaces it with the stored one when a record is loaded.
            hdnUpdateGuid.Value = Guid.NewGuid.ToString

            'Is the event valid
            If IsNumeric(Request.QueryString("TypeID")) Then
                ' TypeID names the parent kind (1 organization, 2 contact, 3 function, as
                ' UserCreated and DetermineParentGroupID read it); a non-numeric value sends the
                ' user to Denied.aspx.
                hdnTypeID.Value = Request.QueryString("TypeID")

                If Request.QueryString("OrganizationID") <> "" Then
                    hdnOrganizationID.Value = Request.QueryString("OrganizationID")
                End If
                If Request.QueryString("ContactID") <> "" Then
                    hdnContactID.Value = Request.QueryString("ContactID")
                    ' Prefills hdnTo with the contact's entry, restricted to the organization when
                    ' one was given just above, so that assignment must come first.
                    DeterminePrimaryContact()
                ElseIf Request.QueryString("FunctionID") <> "" Then
                    hdnFunctionID.Value = Request.QueryString("FunctionID")
                    ' Setup_CorrespondenceType later clears and rebuilds selType, so this choice
                    ' survives only through intTypeID = 1; disabling the control keeps the user
                    ' from changing it.
                    selType.SelectedIndex = 1
                    intTypeID = 1
                    selType.Disabled = True
                End If
            Else
                Response.Redirect("Denied.aspx")
            End If

            If Request.QueryString("CorrespondenceID") <> "" Then
                hdnCorrespondenceID.Value = Request.QueryString("CorrespondenceID")
                ' A record that cannot be loaded is refused; a loaded record under an organization
                ' parent (TypeID 1) is shown read-only.
                If GetCorrespondence() Then
                    If CInt(hdnTypeID.Value) = 1 Then
                        intReadonly = 1
                    End If
                Else
                    Response.Redirect("Denied.aspx")
                End If
            End If

            ' Creators of the parent skip the group checks; everyone else goes through
            ' CheckSecurityProfile, which may redirect or set intReadonly.
            If UserCreated() = False Then
                CheckSecurityProfile()
            End If

        ElseIf IsNumeric(hdnSave.Value) Then

            ' A saved correspondence keeps the parents and the read-only type that it is stored with.
            If hdnCorrespondenceID.Value <> "" Then
                objCorrespondence = New CorrespondenceDetails
                objCorrespondence.ConnectionString = strConnect
                objCorrespondence.CorrespondenceID = New Guid(hdnCorrespondenceID.Value)
                If objCorrespondence.GetCorrespondenceDetails Then
                    ' Empty GUIDs become empty strings, so a parent the stored record lacks is
                    ' cleared rather than taken from the posted hidden field.
                    hdnContactID.Value = If(objCorrespondence.ContactID.Equals(Guid.Empty), "", objCorrespondence.ContactID.ToString)
                    hdnOrganizationID.Value = If(objCorrespondence.OrganizationID.Equals(Guid.Empty), "", objCorrespondence.OrganizationID.ToString)
                    hdnFunctionID.Value = If(objCorrespondence.ParentID.Equals(Guid.Empty), "", objCorrespondence.ParentID.ToString)
                    Select Case objCorrespondence.CorrespondenceTypeID
                        Case 1, 4, 5
                            intReadonly = 1
                    End Select
                End If
            End If

            ' Runs after the reload so UserCreated and DetermineParentGroupID see the stored
            ' parent IDs.
            If UserCreated() = False Then
                CheckSecurityProfile()
            End If

            If intReadonly <> 1 Then
                ' Index 1 is the first type row after the "{Select Below}" placeholder at index 0.
                ' With an organization or function parent (TypeID 1 or 3), that choice writes one
                ' record per recipient through SaveFunctionInvite. Otherwise a single record is
                ' saved and then reloaded so the form shows the stored values.
                If selType.SelectedIndex = 1 Then
                    If CInt(hdnTypeID.Value) = 3 Or CInt(hdnTypeID.Value) = 1 Then
                        SaveFunctionInvite()
                    Else
                        SaveCorrespondence()
                        GetCorrespondence()
                    End If
                Else
                    SaveCorrespondence()
                    GetCorrespondence()
                End If
            End If

            ' hdnSave 2 means save and close; the redirect follows the save above, and read-only
            ' records are closed without saving.
            If CInt(hdnSave.Value) = 2 Then
                Response.Redirect("close.htm")
            End If
        End If

        ' These rebuild the dropdowns on every request from intTypeID, intHours and intMinutes,
        ' which is why the branches above set those fields first.
        Setup_CorrespondenceType()
        Setup_CorrespondenceStatus()
        Setup_LogTime()

        ' The attachments frame needs both the record ID and the update GUID.
        If hdnCorrespondenceID.Value <> "" AndAlso hdnUpdateGuid.Value <> "" Then
            DisplayAttachments()
        End If
        ' DataBind runs after every field has been set, so any binding on the page sees the final
        ' values.
        BuildMenu()
        Me.Page.DataBind()
    End Sub

    ''' <summary>
    ''' Builds the menu from correspondence_Menu.xml in a menus folder beside the page file. For
    ''' example, the physical path C:\site\NewCorrespondence.aspx is cut after its last backslash to
    ''' C:\site\, giving C:\site\menus\correspondence_Menu.xml. Every [BASEURL] token in the XML
    ''' text is then replaced with VelveRexURL before the text reaches the menu control.
    ''' </summary>
    Sub BuildMenu()
        Dim MenuControl As UserControl = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        ' A dynamically added control keeps its state only if it gets the same ID on every
        ' request.
        MenuControl.ID = "VM1"
        ' Local variable that hides the field of the same name; here it holds VelveRexURL, not
        ' TrimPath.
        Dim strTrimLink As String
        Dim strPhysicalPath As String = Request.PhysicalPath
        strTrimLink = oVelveRexGlobalSettings.VelveRexURL

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Left(strPhysicalPath, InStrRev(strPhysicalPath, "\", , CompareMethod.Text)) & "menus\" & "correspondence_Menu.xml")
        Dim xmlElems As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")

        CType(MenuControl, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = Replace(xmlDoc.OuterXml, "[BASEURL]", strTrimLink)

        MenuControl.Visible = True
        plc1.Controls.Add(MenuControl)

    End Sub


    ''' <summary>
    ''' Returns True when the parent named by hdnTypeID (organization, contact or function table)
    ''' has a row whose CreatedBy equals the current user's ID. Any other or non-numeric TypeID
    ''' leaves strSQL empty, so no query runs and the result is False. The parent ID goes in as a
    ''' string parameter, so an empty ID simply finds no row.
    ''' </summary>
    Function UserCreated() As Boolean

        'Is it the current user that created the job?
        Dim bolValidJob As Boolean = False
        Dim strParentID As String = ""

        strSQL = ""

        If IsNumeric(hdnTypeID.Value) Then
            If CInt(hdnTypeID.Value) = 1 Then
                strSQL = "Select CreatedBy From tbl_VCRMOrganization Where OrganizationID = @ParentID" & _
                    " And CreatedBy = @UserID"
                strParentID = hdnOrganizationID.Value

            ElseIf CInt(hdnTypeID.Value) = 2 Then
                strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ParentID" & _
                    " And CreatedBy = @UserID"
                strParentID = hdnContactID.Value

            ElseIf CInt(hdnTypeID.Value) = 3 Then
                strSQL = "Select CreatedBy From tbl_VCRMFunction Where FunctionID = @ParentID" & _
                    " And CreatedBy = @UserID"
                strParentID = hdnFunctionID.Value

            End If
        End If

        If strSQL <> "" Then
            Dim sdr As SqlDataReader
            Dim db As SqlDatabase
            db = New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@ParentID", DbType.String, strParentID)
            db.AddInParameter(cmd, "@UserID", DbType.Int32, objUserDetails.UserID)
            sdr = db.ExecuteReader(cmd)

            ' One matching row is enough; its columns are never read.
            If sdr.Read Then
                bolValidJob = True
            End If

            sdr.Close()
            sdr = Nothing
        End If

        UserCreated = bolValidJob

    End Function

    ''' <summary>
    ''' Administrators pass untouched. For other users, an existing record becomes read-only when
    ''' the user is outside the parent's owning group or lacks the edit right. A new record is
    ''' refused with Denied.aspx when the user has no group, is outside the parent's group or cannot
    ''' edit correspondence.
    ''' </summary>
    Sub CheckSecurityProfile()
        Dim oSecurityProfile As New SecurityProfile
        oSecurityProfile.ConnectionString = strConnect
        oSecurityProfile.UserID = objUserDetails.UserID

        Dim objSecure As New SecurityCheck()
        objSecure.UserID = objUserDetails.UserID

        If Not objSecure.IsAdministrator Then

            If hdnCorrespondenceID.Value <> "" Then
                ' DetermineParentGroupID loads the parent, so hdnTypeID and the matching hidden ID
                ' must be set before this call.
                If Not oSecurityProfile.UserInSecurityGroup(DetermineParentGroupID()) Then
                    intReadonly = 1
                Else
                    If oSecurityProfile.CanEditCorrespondence = False Then intReadonly = 1
                End If

            Else
                If oSecurityProfile.UserHasSecurityGroup = "" Then
                    Response.Redirect("Denied.aspx")
                Else
                    If Not oSecurityProfile.UserInSecurityGroup(DetermineParentGroupID()) Then
                        Response.Redirect("Denied.aspx")
                    ElseIf oSecurityProfile.CanEditCorrespondence = False Then
                        Response.Redirect("Denied.aspx")
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the default performed-on date to now in the configured region's display format; only
    ''' the first request calls it.
    ''' </summary>
    Sub InitialiseData()
        Dim oDateFormatTool As New DateFormatTools
        oDateFormatTool.Region = intRegion
        txtPerformedOn.Value = oDateFormatTool.DisplayFormat(Date.Now)

    End Sub

    ''' <summary>
    ''' Points the attachments frame at attachments.aspx with the record ID and the update GUID;
    ''' pagemode=2 is passed as it stands.
    ''' </summary>
    Sub DisplayAttachments()
        If hdnUpdateGuid.Value <> "" And hdnCorrespondenceID.Value <> "" Then
            AttachmentsFrame.Attributes("src") = "attachments.aspx?CorrespondenceID=" & hdnCorrespondenceID.Value & "&updateguid=" & hdnUpdateGuid.Value & "&pagemode=2"
        End If
    End Sub

    ''' <summary>
    ''' Fills hdnTo with one recipient entry for hdnContactID. The inner join keeps only contacts
    ''' linked to an organization, and TOP 1 with IsPrimaryOrganization descending picks the primary
    ''' link unless an OrganizationID narrows the row. When no row comes back, hdnTo is left
    ''' unchanged.
    ''' </summary>
    Sub DeterminePrimaryContact()

        strSQL = "SELECT TOP 1 tbl_VCRMContact.ContactID, tbl_VCRMOrganization.OrganizationID, " & _
             "tbl_VCRMContact.FirstName, tbl_VCRMContact.MiddleName, tbl_VCRMContact.LastName, tbl_VCRMOrganization.Name1 " & _
             "FROM tbl_VCRMContact INNER JOIN " & _
             "tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID LEFT OUTER JOIN" & _
             " tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
             "Where tbl_VCRMContact.ContactID = @ContactID"

        If hdnOrganizationID.Value <> "" Then
            ' Added only when an organization was given, matching the optional parameter added
            ' below; the two checks must stay in step.
            strSQL &= " And tbl_VCRMOrganization.OrganizationID = @OrganizationID"
        End If


        strSQL &= " Order By IsPrimaryOrganization DESC"

        Dim sdr As SqlDataReader

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ContactID", DbType.String, hdnContactID.Value)
        If hdnOrganizationID.Value <> "" Then
            db.AddInParameter(cmd, "@OrganizationID", DbType.String, hdnOrganizationID.Value)
        End If
        sdr = db.ExecuteReader(cmd)
        If sdr.Read Then
            ' Null and empty name parts are skipped. For example, FirstName F, no MiddleName,
            ' LastName L and Name1 N give "F L (N)[contactID,orgID];", the layout
            ' SaveFunctionInvite later splits on ";", "[" and ",".
            If sdr("FirstName") Is DBNull.Value Then

            ElseIf sdr("FirstName") = "" Then

            Else
                ' Assigns rather than appends, so this is where any earlier hdnTo value is
                ' dropped; without a first name the earlier value stays and the other parts are
                ' appended to it.
                hdnTo.Value = sdr("FirstName")
            End If

            If sdr("MiddleName") Is DBNull.Value Then

            ElseIf sdr("MiddleName") = "" Then

            Else
                hdnTo.Value &= " " & sdr("MiddleName")
            End If

            If sdr("LastName") Is DBNull.Value Then

            ElseIf sdr("LastName") = "" Then

            Else
                hdnTo.Value &= " " & sdr("LastName")
            End If

            If sdr("Name1") Is DBNull.Value Then

            ElseIf sdr("Name1") = "" Then

            Else
                hdnTo.Value &= " (" & sdr("Name1") & ")"
            End If

            If sdr("ContactID") Is DBNull.Value Then
            Else
                hdnTo.Value &= "[" & sdr("ContactID").ToString
            End If

            If sdr("OrganizationID") Is DBNull.Value Then

            ElseIf sdr("OrganizationID").ToString = "" Then

            Else
                hdnTo.Value &= "," & sdr("OrganizationID").ToString
            End If
            ' Closes the bracket and ends the entry with the ";" separator even when no IDs were
            ' appended.
            hdnTo.Value &= "];"
        End If

        sdr.Close()
        sdr = Nothing
    End Sub

    ''' <summary>
    ''' Loads the record named by hdnCorrespondenceID and copies it onto the form, the duration
    ''' fields and intTypeID and intStatusID. Parent IDs are copied only when non-empty, so a posted
    ''' value is kept where the stored one is Guid.Empty. The fields are copied even when the load
    ''' reports failure; only the returned flag shows it. New Guid throws on an empty or malformed
    ''' ID, so every caller sets the ID first.
    ''' </summary>
    Function GetCorrespondence() As Boolean

        Dim bolValid As Boolean = False

        objCorrespondence = New CorrespondenceDetails
        objCorrespondence.ConnectionString = strConnect
        objCorrespondence.CorrespondenceID = New Guid(hdnCorrespondenceID.Value)

        bolValid = objCorrespondence.GetCorrespondenceDetails

        If Not objCorrespondence.ContactID.Equals(Guid.Empty) Then
            hdnContactID.Value = objCorrespondence.ContactID.ToString
        End If

        If Not objCorrespondence.OrganizationID.Equals(Guid.Empty) Then
            hdnOrganizationID.Value = objCorrespondence.OrganizationID.ToString
        End If

        If Not objCorrespondence.ParentID.Equals(Guid.Empty) Then
            hdnFunctionID.Value = objCorrespondence.ParentID.ToString
        End If

        intTypeID = objCorrespondence.CorrespondenceTypeID

        Select Case intTypeID
            Case 1
                intReadonly = 1
            Case 4
                intReadonly = 1
            Case 5
                intReadonly = 1
        End Select

        intStatusID = objCorrespondence.CorrespondenceStatusID

        ' Duration is stored as whole minutes; SplitDuration turns it into the hour and minute
        ' dropdown values.
        intHours = SplitDuration(objCorrespondence.Duration, 1)
        intMinutes = SplitDuration(objCorrespondence.Duration, 2)

        txtPerformedOn.Value = objCorrespondence.PerformedOn
        txtSubject.Value = objCorrespondence.Subject
        txtHTMLDocument.Value = objCorrespondence.Message

        hdnTo.Value = objCorrespondence.MailTo
        hdnCc.Value = objCorrespondence.MailCc
        hdnBcc.Value = objCorrespondence.MailBcc

        ' Entries saved without IDs get them appended. For example, MailTo "N;" with contact C and
        ' organization O becomes "N;[C,O"; the ";" is then removed, giving "N[C,O];".
        If InStr(hdnTo.Value, "[") = 0 Then
            If hdnContactID.Value <> "" Then hdnTo.Value &= "[" & hdnContactID.Value
            If hdnOrganizationID.Value <> "" Then hdnTo.Value &= "," & hdnOrganizationID.Value
            hdnTo.Value = Trim(Replace(hdnTo.Value, ";", "")) & "];"
        End If


        ' Reusing the stored update GUID keeps attachments tied to the same key they were uploaded
        ' with.
        If Not objCorrespondence.UpdateGUID.Equals(Guid.Empty) Then
            hdnUpdateGuid.Value = objCorrespondence.UpdateGUID.ToString
        End If

        ' Invitation data is looked up only for records with a function parent.
        If hdnFunctionID.Value <> "" Then
            GetInvitation()
        End If

        GetCorrespondence = bolValid

    End Function
    ''' <summary>
    ''' Copies the invitation linked to this correspondence into hidden fields; if none loads, they
    ''' keep their earlier values. The expiry flag is set either way: "1" when the function date has
    ''' passed, empty otherwise.
    ''' </summary>
    Sub GetInvitation()

        Dim oInvitationDetails As New InvitationDetails
        oInvitationDetails.ConnectionString = strConnect
        oInvitationDetails.CorrespondenceID = New Guid(hdnCorrespondenceID.Value)

        Dim bolValid As Boolean = oInvitationDetails.GetInvitationDetails

        If bolValid Then
            hdnFunctionID.Value = oInvitationDetails.FunctionID.ToString
            hdnAddressOrgID.Value = oInvitationDetails.AddressID.ToString
            hdnRepOrgID.Value = oInvitationDetails.OrganizationID.ToString

            hdnSalutation.Value = oInvitationDetails.UseSalutation
            hdnPostnominals.Value = oInvitationDetails.UsePostnominals
            hdnTitle.Value = oInvitationDetails.UseTitle

            hdnSentDate.Value = oInvitationDetails.InvitationSent
            hdnReplied.Value = oInvitationDetails.Replied
            hdnPresent.Value = oInvitationDetails.Present
            hdnAttending.Value = oInvitationDetails.Attendance
            hdnAttendingWith.Value = oInvitationDetails.AttendingWith
        End If

        If IsFunctionOverDue() Then
            hdnFunctionExpiried.Value = "1"
        Else
            hdnFunctionExpiried.Value = ""
        End If

    End Sub
    ''' <summary>
    ''' Returns True when the function in hdnFunctionID has a FunctionDate before today. DateDiff(d,
    ''' FunctionDate, today) counts day boundaries, so a function dated today gives 0 and is not
    ''' overdue, while one dated yesterday gives 1. Today's date is written into the SQL text in the
    ''' region format from CorrectFormat; the function ID goes in as a parameter.
    ''' </summary>
    Function IsFunctionOverDue() As Boolean

        Dim bolValid As Boolean = False

        Dim sdr As SqlDataReader

        ' Date.Now is converted implicitly to a String in the current culture before CorrectFormat
        ' reformats it.
        Dim datToday As String = Date.Now
        Dim oDateFormatTool As New DateFormatTools
        oDateFormatTool.Region = intRegion

        strSQL = "Select FunctionID, VenueID, FunctionName From tbl_VCRMFunction " & _
                                 " WHERE DateDiff(d, FunctionDate, '" & oDateFormatTool.CorrectFormat(datToday) & "') > 0" & _
                                 "  AND FunctionID = @FunctionID"

        Dim db As SqlDatabase

        db = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@FunctionID", DbType.String, hdnFunctionID.Value)
        sdr = db.ExecuteReader(cmd)
        If sdr.Read Then
            bolValid = True
        End If

        sdr.Close()
        sdr = Nothing

        IsFunctionOverDue = bolValid

    End Function

    ''' <summary>
    ''' Splits a duration in minutes: selector 1 gives whole hours and selector 2 the remaining
    ''' minutes. For example, 135 gives 2 and 15. Any other selector returns 0, the Integer default.
    ''' </summary>
    Function SplitDuration(ByVal Duration As Integer, ByVal Selector As Integer) As Integer
        Select Case Selector
            Case 1  ' returns hours only
                SplitDuration = Duration \ 60
            Case 2  ' returns minutes only
                SplitDuration = Duration Mod 60
        End Select

    End Function

    ''' <summary>
    ''' Converts the three time dropdowns to whole minutes. CInt rounds seconds with halves going to
    ''' even: 1 h 05 m 45 s gives 60 + 5 + 1 = 66, and 30 s gives CInt(0.5) = 0. The dropdowns must
    ''' already hold items, since SelectedIndex picks the value.
    ''' </summary>
    Function CalculateDuration() As Integer
        Dim duration As Double
        Dim intHH As Integer
        Dim intMM As Integer
        Dim intSS As Integer

        intHH = selHH.Items(selHH.SelectedIndex).Value
        intMM = selMM.Items(selMM.SelectedIndex).Value
        intSS = selSS.Items(selSS.SelectedIndex).Value

        duration = intHH * 60 + intMM + CInt(intSS / 60)
        CalculateDuration = duration
    End Function

    ''' <summary>
    ''' Passes the whole recipient string to wsCheckContact.GetPrimaryContactListByID and turns each
    ''' returned Table element into "Name [ContactID][OrganizationID][AddressID];". This differs
    ''' from the "[ContactID,OrganizationID]" layout used elsewhere on this page. Values are not
    ''' reset between Table elements, so one that lacks a child keeps the previous element's value.
    ''' The starting name is the first trimmed ";" segment of the input.
    ''' </summary>
    Function DetermineContactID(ByVal RecipientString As String) As String
        Dim oXMLDoc As XmlDocument
        Dim intTo As Integer
        Dim ws As wsCheckContact
        Dim xmlListOfChilds As XmlNodeList
        Dim xmlChild As XmlNode
        Dim xmlSubList As XmlNodeList
        Dim xmlSubNode As XmlNode
        Dim strContactID As String
        Dim strHiddenAddressID As String
        Dim strName As String
        Dim strOrganizationID As String
        Dim strContactTo As String = ""

        strName = ""
        strContactID = ""
        strOrganizationID = ""
        strHiddenAddressID = ""

        intTo = 0

        ws = New wsCheckContact
        oXMLDoc = New XmlDocument

        Dim strSplit() As String = Split(RecipientString, ";")

        strSplit(intTo) = Trim(strSplit(intTo))
        oXMLDoc = ws.GetPrimaryContactListByID(RecipientString)
        xmlListOfChilds = oXMLDoc.GetElementsByTagName("Table")
        strName = strSplit(intTo)
        strContactID = ""
        strOrganizationID = ""
        strHiddenAddressID = ""

        For Each xmlChild In xmlListOfChilds
            xmlSubList = xmlChild.ChildNodes
            For Each xmlSubNode In xmlSubList

                If String.Compare(xmlSubNode.Name, "ContactID") = 0 Then
                    strContactID = xmlSubNode.InnerText
                End If

                If String.Compare(xmlSubNode.Name, "FirstName") = 0 Then
                    If xmlSubNode.InnerText <> "" Then
                        ' FirstName replaces the running name; the middle and last names and the
                        ' bracketed organization are appended after it.
                        strName = xmlSubNode.InnerText & " "
                    End If
                End If

                If String.Compare(xmlSubNode.Name, "MiddleName") = 0 Then
                    If xmlSubNode.InnerText <> "" Then
                        strName = strName & xmlSubNode.InnerText & " "
                    End If
                End If

                If String.Compare(xmlSubNode.Name, "LastName") = 0 Then
                    If xmlSubNode.InnerText <> "" Then
                        strName = strName & xmlSubNode.InnerText
                    End If
                End If

                If String.Compare(xmlSubNode.Name, "AddressID") = 0 Then
                    If xmlSubNode.InnerText <> "" Then
                        strHiddenAddressID = xmlSubNode.InnerText
                    Else
                        strHiddenAddressID = ""
                    End If
                End If

                If String.Compare(xmlSubNode.Name, "OrganizationID") = 0 Then
                    If xmlSubNode.InnerText <> "" Then
                        strOrganizationID = xmlSubNode.InnerText
                    Else
                        strOrganizationID = ""
                    End If
                End If

                If String.Compare(xmlSubNode.Name, "OrganizationName") = 0 Then
                    If xmlSubNode.InnerText <> "" Then
                        strName = strName & " (" & xmlSubNode.InnerText & ")"
                    End If
                End If

            Next
            strContactTo = strContactTo & strName & " [" & strContactID & "][" & strOrganizationID & "][" & strHiddenAddressID & "];"

        Next

        DetermineContactID = strContactTo

    End Function

    ''' <summary>
    ''' Returns the AddressID of the contact's first mailing-address row (IsMailingAddress = 1) as
    ''' text, or an empty string when there is none. The query has no ORDER BY, so when there are
    ''' several mailing addresses the one returned is whichever row the database sends first.
    ''' </summary>
    Function GetContactPrimaryAddressID(ByVal ContactID As String) As String

        Dim strAddressID As String = ""

        Dim sdr As SqlDataReader

        strSQL = "Select DISTINCT tbl_VCRMContact.ContactID, tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.OrganizationID, " & _
        "tbl_VCRMOrganization.Name1, FirstName, MiddleName, LastName FROM tbl_VCRMContact LEFT OUTER JOIN" & _
        " tbl_VCRMAddresses ON tbl_VCRMContact.ContactID = tbl_VCRMAddresses.ParentID LEFT OUTER JOIN" & _
        " tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID" & _
        " LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID" & _
        " Where tbl_VCRMAddresses.ParentID = @ContactID" & _
        " And tbl_VCRMAddresses.IsMailingAddress = 1"

        Dim db As SqlDatabase

        db = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ContactID", DbType.String, ContactID)
        sdr = db.ExecuteReader(cmd)

        If sdr.Read Then
            strAddressID = sdr("AddressID").ToString()
        End If

        sdr.Close()
        sdr = Nothing

        GetContactPrimaryAddressID = strAddressID

    End Function

    ''' <summary>
    ''' Writes one correspondence per recipient in hdnTo. For example, "A[C1,O1];B[C2];" splits into
    ''' "A[C1,O1]", "B[C2]" and a trailing empty string, so the loop stops at UBound - 1. The first
    ''' segment gives name A, contact C1 and organization O1; the second gives contact C2 with no
    ''' organization. Each segment must contain "[", or strSplitPart(1) is out of range.
    ''' </summary>
    Sub SaveFunctionInvite()
        Dim intCount As Integer
        Dim strSplitRecepient() As String
        Dim strSplitPart() As String
        Dim strTempTo As String
        Dim strName As String
        Dim strContactID As String
        Dim strOrganizationID As String
        Dim strContactPrimaryAddressID As String

        strSplitRecepient = DirectCast(Split(hdnTo.Value, ";"), String())
        strName = ""
        strContactID = ""
        strOrganizationID = ""
        strContactPrimaryAddressID = ""
        strTempTo = ""

        For intCount = 0 To UBound(strSplitRecepient) - 1

            strSplitPart = DirectCast(Split(strSplitRecepient(intCount), "["), String())

            strName = strSplitPart(0)

            strSplitPart = DirectCast(Split(strSplitPart(1), ","), String())

            strContactID = Replace(strSplitPart(0), "]", "")

            strOrganizationID = ""
            If UBound(strSplitPart) > 0 Then
                strOrganizationID = Replace(strSplitPart(1), "]", "")
            End If
            strContactPrimaryAddressID = GetContactPrimaryAddressID(strContactID)

            ' Each saved record lists only its own recipient's name, and the new GUID below makes
            ' each save a separate record.
            hdnTo.Value = strName & ";"

            strTempTo &= strSplitRecepient(intCount) & ";"

            hdnCorrespondenceID.Value = Guid.NewGuid.ToString
            hdnContactID.Value = strContactID
            hdnOrganizationID.Value = strOrganizationID
            hdnRepOrgID.Value = strOrganizationID
            hdnAddressOrgID.Value = strContactPrimaryAddressID

            SaveCorrespondence()

        Next

        ' The full list is rebuilt from the original segments so the form shows every recipient
        ' again; hdnCorrespondenceID is left holding the last record written.
        hdnTo.Value = strTempTo

    End Sub

    ''' <summary>
    ''' Saves the form as one record from the hidden IDs, the posted selType and selStatus values
    ''' and the current user. Empty hidden IDs leave the matching properties unset, while a
    ''' malformed ID makes New Guid throw. hdnUpdateGuid must hold a GUID, which Page_Load and
    ''' GetCorrespondence ensure.
    ''' </summary>
    Sub SaveCorrespondence()

        objCorrespondence = New CorrespondenceDetails
        objCorrespondence.ConnectionString = strConnect

        If hdnCorrespondenceID.Value <> "" Then objCorrespondence.CorrespondenceID = New Guid(hdnCorrespondenceID.Value)

        If hdnContactID.Value <> "" Then
            objCorrespondence.ContactID = New Guid(hdnContactID.Value)
        End If


        If hdnOrganizationID.Value <> "" Then
            objCorrespondence.OrganizationID = New Guid(hdnOrganizationID.Value)
        End If

        If hdnFunctionID.Value <> "" Then
            objCorrespondence.ParentID = New Guid(hdnFunctionID.Value)
        End If

        ' Read from Request.Form as posted by the browser, where the placeholder option posts "0";
        ' Setup_CorrespondenceStatus puts only the value "0" in selStatus.
        objCorrespondence.CorrespondenceTypeID = CInt(Request.Form("selType"))
        objCorrespondence.CorrespondenceStatusID = CInt(Request.Form("selStatus"))

        objCorrespondence.CreatedBy = objUserDetails.UserID
        objCorrespondence.DateEntered = Now
        objCorrespondence.Duration = CalculateDuration()
        objCorrespondence.LastUpdated = Now

        ' Type 4 asks the data object to send mail; types 1, 4 and 5 are shown read-only once
        ' saved.
        If CInt(Request.Form("selType")) = 4 Then
            objCorrespondence.SendMail = True
        End If

        objCorrespondence.MailFrom = objUserDetails.Email
        objCorrespondence.MailTo = hdnTo.Value
        objCorrespondence.MailCc = hdnCc.Value
        objCorrespondence.MailBcc = hdnBcc.Value
        objCorrespondence.Message = txtHTMLDocument.Value
        ' CDate parses the text with the current culture, so the displayed date must be in a form
        ' that culture can read.
        objCorrespondence.PerformedOn = CDate(txtPerformedOn.Value)
        objCorrespondence.Subject = txtSubject.Value
        objCorrespondence.UpdateGUID = New Guid(hdnUpdateGuid.Value)

        objCorrespondence.SetCorrepondenceDetails()
        ' Read back after the save so GetCorrespondence and SaveInvitation use the ID the object
        ' holds afterwards.
        hdnCorrespondenceID.Value = objCorrespondence.CorrespondenceID.ToString
        intTypeID = objCorrespondence.CorrespondenceTypeID
        intStatusID = objCorrespondence.CorrespondenceStatusID

        intHours = SplitDuration(objCorrespondence.Duration, 1)
        intMinutes = SplitDuration(objCorrespondence.Duration, 2)

        ' Type 1 also writes invitation data, and hdnTypeID becomes 2 so the next postback takes
        ' the single-record save path instead of SaveFunctionInvite.
        If intTypeID = 1 Then
            SaveInvitation()
            hdnTypeID.Value = 2
        End If

    End Sub

    ''' <summary>
    ''' Writes the invitation row for hdnCorrespondenceID. With a function parent, the sent date is
    ''' reset to now on each save. Without one, hdnSentDate must already hold a date, since CType to
    ''' Date fails on an empty string.
    ''' </summary>
    Sub SaveInvitation()

        Dim oInvitationDetails As New InvitationDetails
        oInvitationDetails.ConnectionString = strConnect
        oInvitationDetails.CorrespondenceID = New Guid(hdnCorrespondenceID.Value)

        If hdnFunctionID.Value <> "" Then
            oInvitationDetails.FunctionID = New Guid(hdnFunctionID.Value)
        End If

        If hdnAddressOrgID.Value <> "" Then
            oInvitationDetails.AddressID = New Guid(hdnAddressOrgID.Value)
        End If

        If hdnRepOrgID.Value <> "" Then
            oInvitationDetails.OrganizationID = New Guid(hdnRepOrgID.Value)
        End If

        oInvitationDetails.UseSalutation = hdnSalutation.Value
        oInvitationDetails.UsePostnominals = hdnPostnominals.Value
        oInvitationDetails.UseTitle = hdnTitle.Value

        If hdnFunctionID.Value <> "" Then
            hdnSentDate.Value = Date.Now
        End If

        oInvitationDetails.InvitationSent = CType(hdnSentDate.Value, Date)

        oInvitationDetails.Replied = hdnReplied.Value
        oInvitationDetails.Present = hdnPresent.Value
        oInvitationDetails.Attendance = hdnAttending.Value
        oInvitationDetails.AttendingWith = hdnAttendingWith.Value

        oInvitationDetails.CreatedBy = objUserDetails.UserID
        oInvitationDetails.LastUpdatedBy = objUserDetails.UserID

        oInvitationDetails.SetInvitationDetails()

    End Sub

    ''' <summary>
    ''' Refills the style dropdown from strCSSStyles, skipping empty slots; each item's text and
    ''' value are both the style name.
    ''' </summary>
    Sub Setup_CSSStyles()
        Dim intCount As Integer

        IxvadorEditStyle.Items.Clear()


        For intCount = 1 To UBound(strCSSStyles)
            If strCSSStyles(intCount) <> "" Then
                IxvadorEditStyle.Items.Add(New System.Web.UI.WebControls.ListItem(strCSSStyles(intCount), strCSSStyles(intCount)))
            End If
        Next

    End Sub
    ''' <summary>
    ''' Lists every correspondence type and preselects the one equal to intTypeID. intCount tracks
    ''' the index before the placeholder is inserted at 0. The Selected flag moves with its item, so
    ''' the later insert keeps the choice.
    ''' </summary>
    Sub Setup_CorrespondenceType()
        Dim intCount As Integer

        selType.Items.Clear()

        strSQL = "Select * From tbl_VCRMContactCorrespondenceType "

        Dim sdr As SqlDataReader

        Dim db As SqlDatabase
        db = New SqlDatabase(strConnect)
        sdr = db.ExecuteReader(CommandType.Text, strSQL)
        intCount = 0
        While sdr.Read

            selType.Items.Add(New ListItem(sdr("CorrespondenceType"), sdr("CorrespondenceTypeID")))
            If intTypeID = CInt(sdr("CorrespondenceTypeID")) Then
                selType.Items(intCount).Selected = True
            End If
            intCount += 1

        End While

        selType.Items.Insert(0, New ListItem("{Select Below}", "0"))

        sdr.Close()
        sdr = Nothing

    End Sub

    ''' <summary>
    ''' Only the "{Select Below}" option with value 0 is added; no status rows are read.
    ''' </summary>
    Sub Setup_CorrespondenceStatus()
        selStatus.Items.Clear()

        selStatus.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Fills 00–12 hours and 00–59 minutes and seconds, padded to two digits. Each item's index
    ''' equals its number, so Items(intCount) is the item just added. Hours and minutes are
    ''' preselected from intHours and intMinutes, but seconds always start at 00, and a stored
    ''' duration of 13 hours or more matches no hour item.
    ''' </summary>
    Sub Setup_LogTime()
        Dim intCount As Integer
        Dim strWork As String

        selHH.Items.Clear()
        selMM.Items.Clear()
        selSS.Items.Clear()

        For intCount = 0 To 12
            strWork = intCount
            If CInt(strWork) < 10 Then
                strWork = "0" & intCount
            End If

            selHH.Items.Add(New ListItem(strWork, strWork))
            If intCount = intHours Then
                selHH.Items(intCount).Selected = True
            End If
        Next

        For intCount = 0 To 59
            strWork = intCount
            If CInt(strWork) < 10 Then
                strWork = "0" & intCount
            End If

            selMM.Items.Add(New ListItem(strWork, strWork))
            If intCount = intMinutes Then
                selMM.Items(intCount).Selected = True
            End If
        Next

        For intCount = 0 To 59
            strWork = intCount
            If CInt(strWork) < 10 Then
                strWork = "0" & intCount
            End If

            selSS.Items.Add(New ListItem(strWork, strWork))
        Next

    End Sub

    ''' <summary>
    ''' Collects class names from a stylesheet file, one per line: the text after the first "." up
    ''' to a space, a comma or the line end. For example, ".header, .footer {" yields only header.
    ''' Names are compared case-insensitively and duplicates are skipped. Once the array is full,
    ''' further names are dropped and the count stays at UBound. Arrays are reference types, so
    ''' stored names reach the caller's array.
    ''' </summary>
    Sub GetCSSStyles(ByVal strSourceFile As String, ByVal intNumStyles As Integer, ByVal strCSSStyles() As String)
        Dim strWork As String
        Dim intSelectorPosition As Integer
        Dim bolSelectorDone As Boolean
        Dim intPosition As Integer
        Dim intLength As Integer
        Dim strLetter As String
        Dim strNextName As String
        Dim bolUniqueName As Boolean
        Dim intCount As Integer

        intNumStyles = 0

        Dim objStreamReader As StreamReader
        objStreamReader = File.OpenText(strSourceFile)

        Dim strContents As String = ""

        Do While objStreamReader.Peek() <> -1
            strWork = objStreamReader.ReadLine()
            intSelectorPosition = InStr(strWork, ".")
            If intSelectorPosition <> 0 Then

                strNextName = ""

                bolSelectorDone = False
                intPosition = intSelectorPosition + 1
                intLength = Len(strWork)

                Do While bolSelectorDone = False
                    strLetter = Mid$(strWork, intPosition, 1)
                    If strLetter <> " " And strLetter <> "," And bolSelectorDone = False Then
                        strNextName = strNextName & strLetter
                    Else
                        bolSelectorDone = True
                    End If
                    intPosition = intPosition + 1
                    If intPosition > Len(strWork) Then bolSelectorDone = True
                Loop


                bolUniqueName = True
                For intCount = 1 To intNumStyles
                    If UCase(strCSSStyles(intCount)) = UCase(strNextName) Then
                        bolUniqueName = False
                    End If
                Next

                If bolUniqueName = True Then
                    intNumStyles = intNumStyles + 1
                    If intNumStyles <= UBound(strCSSStyles) Then
                        strCSSStyles(intNumStyles) = strNextName
                    Else
                        intNumStyles = intNumStyles - 1
                    End If
                End If
            End If


        Loop

        objStreamReader.Close()
        objStreamReader = Nothing

    End Sub

    ''' <summary>
    ''' Returns the owning group of the parent named by hdnTypeID, loading the organization, contact
    ''' or function through its data object. For any other or non-numeric type nothing is assigned,
    ''' and the Integer default 0 is returned. The matching hidden ID must hold a GUID, or New Guid
    ''' throws.
    ''' </summary>
    Function DetermineParentGroupID() As Integer

        If IsNumeric(hdnTypeID.Value) Then
            Select Case CInt(hdnTypeID.Value)
                Case 1
                    Dim oOrganizationDetails As New OrganizationDetails
                    oOrganizationDetails.ConnectionString = strConnect
                    oOrganizationDetails.OrganizationID = New Guid(hdnOrganizationID.Value)
                    oOrganizationDetails.Get_OrganizationDetails(1)

                    DetermineParentGroupID = oOrganizationDetails.OwningGroupID

                Case 2
                    Dim oContactDetails As New ContactDetails
                    oContactDetails.ConnectionString = strConnect
                    oContactDetails.ContactID = New Guid(hdnContactID.Value)
                    oContactDetails.Get_ContactDetails()

                    DetermineParentGroupID = oContactDetails.OwningGroupID

                Case 3
                    Dim oFunctionDetails As New FunctionDetails
                    oFunctionDetails.ConnectionString = strConnect
                    oFunctionDetails.FunctionID = New Guid(hdnFunctionID.Value)
                    oFunctionDetails.GetFunctionDetails()

                    DetermineParentGroupID = oFunctionDetails.OwningGroupID

            End Select
        End If

    End Function

End Class
