' Serves a form for creating or editing a note attached to an organization (parent type 1) or a
' contact (parent type 2), with hidden fields carrying the parent type, parent ID, note ID and
' save flag between requests. On first load the query string fills those fields, an existing note
' is loaded, and access is checked. On a postback with a numeric save flag, access is checked
' again, the note is saved unless the page is read-only, and the window closes when the flag is 2.
' Users who created the parent record pass directly; anyone else goes through the security-profile
' check. With Option Compare Text, string comparisons such as the empty-string tests ignore case.
Option Compare Text

Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports AlreRen.velveRex.Library

Partial Public Class NewNote
    Inherits System.Web.UI.Page
    'system variables

#Region " General Definitions "

    ''' <summary>
    ''' Stays "New Note" unless an existing note's parent type is 1 or 2, in which case the matching
    ''' edit title replaces it.
    ''' </summary>
    Public strPageTitle As String = "New Note"
    ''' <summary>
    ''' Defaults to 0, and only CheckSecurityProfile sets it to 1; at 1 the postback skips
    ''' SaveNewNote.
    ''' </summary>
    Public intReadonly As Integer
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings

    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    ''' <summary>
    ''' The same instance is loaded by GetExistingNote or by the postback reload, then overwritten
    ''' and written back by SaveNewNote within one request.
    ''' </summary>
    Dim objNotesDetails As New AlreRen.velveRex.Library.NotesDetails
    ''' <summary>
    ''' Declared without a type, so member access such as UserID on it is late-bound at run time.
    ''' </summary>
    Dim objUserDetails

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

#End Region

    ''' <summary>
    ''' Response.Redirect ends the request, so each redirect below stops the rest of this handler.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oSecurityCheck As New SecurityCheck
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If

        If Not Page.IsPostBack Then
            ' A non-numeric or missing ParentTypeID is denied, and a ParentTypeID without a
            ' ParentID is denied too.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                If Request.QueryString("ParentID") <> "" Then
                    hdnParentID.Value = Request.QueryString("ParentID")
                Else
                    Response.Redirect("Denied.aspx")
                End If

                If Request.QueryString("NoteID") <> "" Then
                    hdnNoteID.Value = Request.QueryString("NoteID")
                    ' This replaces the query-string parent values in the hidden fields with the
                    ' ones stored on the note.
                    GetExistingNote()

                    If CInt(hdnParentTypeID.Value) = 1 Then
                        strPageTitle = "Edit Organization Note"
                    ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                        strPageTitle = "Edit Contact Note"
                    End If
                End If
            Else
                Response.Redirect("Denied.aspx")
            End If

            ' check to see if record was created by current user if not check security profile
            If Not UserCreated() Then
                CheckSecurityProfile()
            End If
        Else
            ' A numeric save flag marks a save request; for example, "1" saves and stays on the
            ' page, while "2" saves and then redirects to close.htm.
            If IsNumeric(hdnSave.Value) Then

                ' an existing note keeps the parent it is stored under
                If hdnNoteID.Value <> "" Then
                    ' The access check just below runs against this reloaded parent, not against
                    ' posted hidden values.
                    objNotesDetails.ConnectionString = strConnect
                    objNotesDetails.NoteID = New System.Guid(hdnNoteID.Value)
                    objNotesDetails.GetNoteDetails()
                    hdnParentID.Value = objNotesDetails.ParentID.ToString()
                    hdnParentTypeID.Value = objNotesDetails.ParentTypeID
                End If

                ' check to see if record was created by current user if not check security profile
                If Not UserCreated() Then
                    CheckSecurityProfile()
                End If

                ' A read-only user still gets the title update and the close redirect; only the
                ' save is skipped.
                If intReadonly <> 1 Then
                    ' Save Information
                    SaveNewNote()
                End If

                If CInt(hdnParentTypeID.Value) = 1 Then
                    strPageTitle = "Edit Organization Note"
                ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                    strPageTitle = "Edit Contact Note"
                End If

                If CInt(hdnSave.Value) = 2 Then
                    Response.Redirect("close.htm")
                End If
            End If
        End If
        ' The menu control is created dynamically, so it must be added again on every request that
        ' is not redirected.
        BuildMenu()

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Loads menus\general_Menu.xml from the folder of the physical page, swaps [BASEURL] for the
    ''' configured site URL, and passes the XML text to the menu control. For example,
    ''' C:\site\NewNote.aspx reads C:\site\menus\general_Menu.xml.
    ''' </summary>
    Sub BuildMenu()
        Dim vmControl As System.Web.UI.UserControl
        vmControl = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        vmControl.ID = "VM1"
        Dim vmXML As System.Xml.XmlDocument
        Dim vmXNL As System.Xml.XmlNodeList
        ' load XML
        Dim strPath As String = Request.PhysicalPath
        Dim strVMpath As String = oVelveRexGlobalSettings.VelveRexURL

        vmXML = New System.Xml.XmlDocument
        vmXML.Load(Left(strPath, InStrRev(strPath, "\")) & "menus\general_Menu.xml")
        vmXNL = vmXML.GetElementsByTagName("MenuItem")

        CType(vmControl, AlreRen.ixvadorMenuDN2.ixvadorMenuControl).xmlDoc = Replace(vmXML.OuterXml, "[BASEURL]", strVMpath)
        vmControl.Visible = True
        plc1.Controls.Add(vmControl)
    End Sub

    ''' <summary>
    ''' Returns True only when the parent row's CreatedBy matches the current user. It returns False
    ''' when there is no ParentID or when the parent type is neither 1 nor 2, because no SQL is
    ''' built in those cases.
    ''' </summary>
    Function UserCreated() As Boolean
        UserCreated = False
        strSQL = ""
        If hdnParentID.Value <> "" Then
            Select Case CInt(hdnParentTypeID.Value)
                Case 1
                    strSQL = "Select CreatedBy From tbl_VCRMOrganization Where OrganizationID = @ParentID"
                    strSQL = strSQL & " And CreatedBy = @UserID"
                Case 2
                    strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ParentID"
                    strSQL = strSQL & " And CreatedBy = @UserID"
            End Select

            If strSQL <> "" Then

                Dim objDB As New SqlDatabase(strConnect)
                Dim dr As SqlDataReader

                Dim cmd As DbCommand = objDB.GetSqlStringCommand(strSQL)
                objDB.AddInParameter(cmd, "@ParentID", DbType.String, hdnParentID.Value)
                objDB.AddInParameter(cmd, "@UserID", DbType.Int32, objUserDetails.UserID)
                dr = objDB.ExecuteReader(cmd)

                ' Any returned row is enough, since the WHERE clause already requires both the
                ' parent ID and the creator to match.
                If dr.Read Then
                    UserCreated = True
                End If
                dr.Close()
                dr = Nothing

            End If
        End If
    End Function

    ''' <summary>
    ''' Administrators are never restricted. For an existing note, a user outside the parent's
    ''' owning group or without note-edit rights becomes read-only. For a new note, each of those
    ''' cases, and having no security group at all, redirects to Denied.aspx.
    ''' </summary>
    Sub CheckSecurityProfile()
        Dim oSecurity As New AlreRen.velveRex.Library.SecurityProfile
        oSecurity.ConnectionString = strConnect
        oSecurity.UserID = objUserDetails.UserID
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.UserID = objUserDetails.UserID
        If Not oSecurityCheck.IsAdministrator Then
            If hdnNoteID.Value <> "" Then
                If Not oSecurity.UserInSecurityGroup(DetermineParentGroupID()) Then
                    intReadonly = 1
                Else
                    If Not oSecurity.CanEditNotes() Then
                        intReadonly = 1
                    End If
                End If
            Else
                ' An empty string from UserHasSecurityGroup means the user belongs to no security
                ' group.
                If oSecurity.UserHasSecurityGroup = "" Then
                    Response.Redirect("Denied.aspx")
                Else
                    If Not oSecurity.UserInSecurityGroup(DetermineParentGroupID()) Then
                        Response.Redirect("Denied.aspx")
                    Else
                        If Not oSecurity.CanEditNotes() Then
                            Response.Redirect("Denied.aspx")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requires hdnNoteID to hold a GUID string, or the Guid constructor throws. It fills both the
    ''' hidden parent fields and the visible subject and message fields.
    ''' </summary>
    Sub GetExistingNote()
        objNotesDetails.ConnectionString = strConnect
        objNotesDetails.NoteID = New System.Guid(hdnNoteID.Value)
        objNotesDetails.GetNoteDetails()
        hdnParentID.Value = objNotesDetails.ParentID.ToString()
        hdnParentTypeID.Value = objNotesDetails.ParentTypeID
        txtSubject.Value = objNotesDetails.Subject
        txtMessage.Text = objNotesDetails.Body
    End Sub

    ''' <summary>
    ''' NoteID is assigned only when a note ID already exists. Writing the resulting NoteID back to
    ''' the hidden field makes later postbacks treat the note as existing.
    ''' </summary>
    Sub SaveNewNote()
        If hdnNoteID.Value <> "" Then
            objNotesDetails.NoteID = New System.Guid(hdnNoteID.Value)
        End If
        objNotesDetails.ConnectionString = strConnect
        objNotesDetails.Body = txtMessage.Text
        objNotesDetails.CreatedBy = objUserDetails.UserID
        objNotesDetails.IsDisabled = False
        objNotesDetails.LastUpdatedBy = objUserDetails.UserID
        ' hdnParentID must hold a GUID string here, or the Guid constructor throws.
        objNotesDetails.ParentID = New System.Guid(hdnParentID.Value)
        objNotesDetails.ParentTypeID = hdnParentTypeID.Value
        objNotesDetails.Subject = txtSubject.Value
        objNotesDetails.SetNoteDetails()
        hdnNoteID.Value = objNotesDetails.NoteID.ToString
    End Sub

    ''' <summary>
    ''' Looks up the owning group of the parent organization or contact. It returns 0, the Integer
    ''' default, when the parent type is not numeric or is neither 1 nor 2.
    ''' </summary>
    Function DetermineParentGroupID() As Integer
        If IsNumeric(hdnParentTypeID.Value) Then
            Dim objOrgDet As OrganizationDetails
            Dim objContDet As ContactDetails
            Select Case CInt(hdnParentTypeID.Value)
                Case 1
                    objOrgDet = New OrganizationDetails
                    objOrgDet.ConnectionString = strConnect
                    objOrgDet.OrganizationID = New System.Guid(hdnParentID.Value)
                    objOrgDet.Get_OrganizationDetails(1)
                    DetermineParentGroupID = objOrgDet.OwningGroupID
                Case 2
                    objContDet = New ContactDetails
                    objContDet.ConnectionString = strConnect
                    objContDet.ContactID = New System.Guid(hdnParentID.Value)
                    objContDet.Get_ContactDetails()
                    DetermineParentGroupID = objContDet.OwningGroupID
            End Select
        End If
    End Function

End Class
