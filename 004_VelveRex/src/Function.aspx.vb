Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.XPath
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library
Imports AlreRen.ixvadorMenuDN2
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Class _Function
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created first because the following field initializers read the region, default owner and
    ''' connection string from it; each request gets a new page instance, so all these fields start
    ''' fresh.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Public strPageTitle As String = "Function Details"
    Public strGroupOwner As String
    Dim intRegion As Integer = oVelveRexGlobalSettings.Region()
    Dim intDefaultOwnerID As Integer = oVelveRexGlobalSettings.DefaultOwnerID()
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString()
    Dim strSQL As String
    Dim objUserDetails
    ''' <summary>
    ''' Set to 1 by CheckSecurityProfile when the user may view the record but not edit it;
    ''' Page_Load skips SaveFunctionInformation when it is 1.
    ''' </summary>
    Public intReadonly As Integer
    ''' <summary>
    ''' Filled by GetFunctionInformation or SaveFunctionInformation and then read by
    ''' Setup_FunctionCategory to preselect the dropdown; it stays 0 for a new function, which
    ''' selects the placeholder item.
    ''' </summary>
    Dim intCategoryID As Integer
    Dim objFunctionDetails As New FunctionDetails
    Dim objDateFormat As New DateFormatTools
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
        objDateFormat.Region = intRegion
        ' RunCheck receives objUserDetails, and every later check on this page reads UserID and
        ' ManageFunctions from it; Response.Redirect ends the request, so nothing after a redirect
        ' runs.
        Dim objSecurityCheck As New SecurityCheck()
        Dim blnSecurityPassed As Boolean = objSecurityCheck.RunCheck(objUserDetails)
        If blnSecurityPassed = False Then
            Response.Redirect("Denied.aspx?ErrorID=1001")
        Else
            If objUserDetails.ManageFunctions = False Then
                Response.Redirect("Denied.aspx?ErrorID=1001")
            End If
        End If
        ' On first load the record is read before CheckSecurityProfile, so the group check uses
        ' the record's owning group rather than the hidden field's initial value.
        If Page.IsPostBack = False Then
            'Existing Function
            If Request.QueryString("FunctionID") <> "" Then
                hdnFunctionID.Value = Request.QueryString("FunctionID")
                If CanManage() Then
                    GetFunctionInformation()
                End If
                GetGroupOwner()
                strPageTitle = "Edit Existing Function"
            End If
            'Everybody must have a owner
            If CInt(hdnGroupOwnerID.Value) = 0 Then
                hdnGroupOwnerID.Value = CStr(intDefaultOwnerID)
                GetGroupOwner()
            End If
            CheckSecurityProfile()
        Else
            'Save and Remain
            CheckSecurityProfile()
            ' Because CheckSecurityProfile runs before this point, intReadonly is already known
            ' when the save decision is made. hdnSave is numeric only when the form was submitted
            ' by a save action: 2 means save and close, and any other number saves and stays on
            ' the page.
            If IsNumeric(hdnSave.Value) Then
                If intReadonly <> 1 Then
                    SaveFunctionInformation()
                    GetGroupOwner()
                End If
                strPageTitle = "Edit Existing Function"
                If CInt(hdnSave.Value) = 2 Then
                    'Save and Close
                    Response.Redirect("close.htm")
                End If
            End If
        End If
        'Set Up Function Categories
        Setup_FunctionCategory()
        ' A non-empty name overrides any earlier title, so the heading shows the function's own
        ' name.
        If txtName.Value <> "" Then
            strPageTitle = txtName.Value
        End If

        BuildMenu()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Reads the menu XML from a menus folder next to the physical page file: for a page at
    ''' C:\site\Function.aspx the path becomes C:\site\menus\general_Menu.xml. Every [BASEURL] token
    ''' is replaced with the configured site URL before the markup is handed to the menu control.
    ''' </summary>
    Public Sub BuildMenu()
        Dim strVelveRexURL As String
        Dim strFilePath As String
        Dim nodelist As XmlNodeList
        Dim xmlControl As System.Web.UI.UserControl = Me.LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        xmlControl.ID = "VM1"
        strFilePath = Request.PhysicalPath
        strVelveRexURL = oVelveRexGlobalSettings.VelveRexURL

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Left(strFilePath, InStrRev(strFilePath, "\")) & "menus\general_Menu.xml")

        nodelist = xmlDoc.GetElementsByTagName("MenuItem")
        CType(xmlControl, ixvadorMenuControl).xmlDoc = Replace(xmlDoc.OuterXml, "[BASEURL]", strVelveRexURL)
        xmlControl.Visible = True
        plc1.Controls.Add(xmlControl)
    End Sub

    ''' <summary>
    ''' Administrators skip all checks. For an existing record, a user outside the owning group, or
    ''' inside it without edit rights, gets read-only access. For a new record, a user with no
    ''' security group or without function management rights is redirected.
    ''' </summary>
    Public Sub CheckSecurityProfile()
        Dim objSecurityProfile As New SecurityProfile
        Dim objSecurityCheck As SecurityCheck
        objSecurityProfile.ConnectionString = strConnect
        objSecurityProfile.UserID = objUserDetails.UserID

        objSecurityCheck = New SecurityCheck
        objSecurityCheck.UserID = objUserDetails.UserID
        If objSecurityCheck.IsAdministrator = False Then
            If hdnFunctionID.Value <> "" Then
                'First Check if user is in same group as record 
                If objSecurityProfile.UserInSecurityGroup(CInt(hdnGroupOwnerID.Value)) = False Then
                    intReadonly = 1
                    'Check that user can edit records in this group then
                ElseIf objSecurityProfile.CanEditRecords = False Then
                    intReadonly = 1
                End If
            Else
                'Only check for Add
                If objSecurityProfile.UserHasSecurityGroup = "" Then
                    Response.Redirect("Denied.aspx")
                ElseIf objUserDetails.ManageFunctions = False Then
                    Response.Redirect("Denied.aspx")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True whenever it does not redirect, since a redirect ends the request.
    ''' </summary>
    Public Function CanManage() As Boolean
        Dim objSecurityCheck As New SecurityCheck
        objSecurityCheck.UserID = objUserDetails.UserID
        If objSecurityCheck.IsAdministrator = False Then
            If objUserDetails.ManageFunctions = False Then
                Response.Redirect("Denied.aspx")
            End If
        End If
        Return True
    End Function

    Public Sub GetFunctionInformation()
        objFunctionDetails.FunctionID = New System.Guid(hdnFunctionID.Value)
        objFunctionDetails.ConnectionString = strConnect
        objFunctionDetails.GetFunctionDetails()
        txtName.Value = objFunctionDetails.FunctionName
        txtDescription.Text = objFunctionDetails.FunctionDescription
        intCategoryID = objFunctionDetails.FunctionCategoryID
        ' Compares against the date of DateTime.MinValue, so an unset date leaves the text box
        ' empty instead of showing year 1.
        If Format(objFunctionDetails.FunctionDate, "yyyy-MM-dd") <> "0001-01-01" Then
            txtDate.Value = objDateFormat.DisplayFormat(objFunctionDetails.FunctionDate)
        End If
        hdnVenueID.Value = objFunctionDetails.VenueID.ToString
        txtNotes.Text = objFunctionDetails.FunctionNotes
        chkGuests.Checked = objFunctionDetails.FunctionGuests
        hdnGroupOwnerID.Value = CStr(objFunctionDetails.OwningGroupID)
    End Sub

    ''' <summary>
    ''' Copies the form fields into objFunctionDetails; the creator and the last updater are both
    ''' set to the current user on every save.
    ''' </summary>
    Public Sub SaveFunctionInformation()
        objFunctionDetails.ConnectionString = strConnect
        If hdnFunctionID.Value <> "" Then objFunctionDetails.FunctionID = New System.Guid(hdnFunctionID.Value)
        If hdnVenueID.Value <> "" Then objFunctionDetails.VenueID = New System.Guid(hdnVenueID.Value)
        objFunctionDetails.CreatedBy = objUserDetails.UserID
        ' The placeholder at index 0 has value "0", so saving with no category chosen stores
        ' category 0. The dropdown still holds the posted items here because
        ' Setup_FunctionCategory rebuilds it only after the save.
        objFunctionDetails.FunctionCategoryID = CInt(selCategory.Items.Item(selCategory.SelectedIndex).Value)
        ' With an empty date box, the date property keeps whatever value objFunctionDetails
        ' already holds.
        If txtDate.Value <> "" Then objFunctionDetails.FunctionDate = CDate(objDateFormat.CorrectFormat(txtDate.Value))
        objFunctionDetails.FunctionDescription = txtDescription.Text
        objFunctionDetails.FunctionGuests = chkGuests.Checked
        objFunctionDetails.FunctionName = txtName.Value
        objFunctionDetails.FunctionNotes = txtNotes.Text
        objFunctionDetails.LastUpdatedBy = objUserDetails.UserID
        objFunctionDetails.OwningGroupID = CInt(hdnGroupOwnerID.Value)
        objFunctionDetails.SetFunctionDetails()
        ' Writing the ID back means the next postback carries it, so the security check then
        ' treats the record as existing.
        hdnFunctionID.Value = objFunctionDetails.FunctionID.ToString
        intCategoryID = objFunctionDetails.FunctionCategoryID
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the list on every request from the category table and puts "{Select
    ''' Below}" with value 0 at the top. It then selects intCategoryID, so it must run after the
    ''' record is loaded or saved.
    ''' </summary>
    Public Sub Setup_FunctionCategory()
        selCategory.Items.Clear()
        strSQL = "Select * From tbl_VCRMFunctionCategory "
        Dim dtrreader As SqlClient.SqlDataReader
        Dim dbFunctionCategory As New Sql.SqlDatabase(strConnect)
        dtrreader = dbFunctionCategory.ExecuteReader(CommandType.Text, strSQL)
        While dtrreader.Read
            selCategory.Items.Add(New ListItem(CStr(dtrreader("FunctionCategory")), CStr(dtrreader("FunctionCategoryID"))))
        End While
        dtrreader.Close()
        dtrreader = Nothing
        selCategory.Items.Insert(0, New ListItem("{Select Below}", "0"))
        selCategory.Value = CStr(intCategoryID)
    End Sub


    ''' <summary>
    ''' Skips the lookup when the hidden field is not numeric; the profile name is HTML encoded
    ''' before it is wrapped in underline and italic tags.
    ''' </summary>
    Public Sub GetGroupOwner()
        If IsNumeric(hdnGroupOwnerID.Value) Then
            Dim objSecurityProfile As New SecurityProfile
            objSecurityProfile.ConnectionString = strConnect
            objSecurityProfile.SecProfileID = CInt(hdnGroupOwnerID.Value)
            objSecurityProfile.Get_Profile()
            strGroupOwner = "<u><i>" & Server.HtmlEncode(objSecurityProfile.ProfileName) & "</i></u>"
        End If
    End Sub
End Class
