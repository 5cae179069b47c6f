Option Compare Text
Option Explicit On 

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.velveRex.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


''' <summary>
''' Admin-only page that edits one row of tbl_Users: the first request loads the user named by the
''' "userid" query value into the form, and the postback writes the form back with an INSERT or
''' UPDATE and then redirects to close.htm.
''' </summary>
Public Class manage_user_details
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Hidden field posted with the form; on an existing user the password column is rewritten only
    ''' when this holds the number 1.
    ''' </summary>
    Protected WithEvents pwdupdate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUsername As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstUserType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents cbLog As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cbFunctions As System.Web.UI.WebControls.CheckBox

    Protected WithEvents cbLookup As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cbReports As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cbAdminReports As System.Web.UI.WebControls.CheckBox

    Protected WithEvents lstTitle As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLastName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtJobTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtOrganisation As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtState As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtZip As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCountry As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtHome As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtWork As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMobile As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents divSignature As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Hidden copy of the signature markup, which is what gets posted and saved; divSignature only
    ''' displays the same markup.
    ''' </summary>
    Protected WithEvents txtSignature As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtNotes As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton

    ''' <summary>
    ''' Settings object created per page instance; the connection string and the password-encryption
    ''' switch below are read from it when the page is constructed.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Protected WithEvents cbAssign As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lstDefaultQueue As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Class-level SQL text used by Set_UserType; Update_Click declares its own local of the same
    ''' name.
    ''' </summary>
    Dim strSQL As String

    ''' <summary>
    ''' Starts as the main connection string and is replaced with the BelroLor DSN in Page_Load when
    ''' that option is on, so reads and writes of user rows follow that switch.
    ''' </summary>
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    ''' <summary>
    ''' When True, passwords are decrypted for display on load and encrypted again before saving.
    ''' </summary>
    Dim blnPWDEncryption As Boolean = oVelveRexGlobalSettings.PWDEncryption

    Dim oSecurityCheck As New SecurityCheck
    Dim oUtils As New utils1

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
    ''' Declared without a type, so it is late-bound; it is handed to RunCheck and its UserID is
    ''' read afterwards.
    ''' </summary>
    Dim objUserDetails
    ''' <summary>
    ''' Holds the UserDetails object loaded for display; on postback it is recreated with UserID 0
    ''' but not read again.
    ''' </summary>
    Public oUserDetails

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intUserID As Integer = 0
        Dim intUserType As Integer = 0
        Dim strUserTitle As String = ""
        ' Callers who fail the check go to the denied page with error 1001; those who pass but are
        ' not administrators go to the denied page with no error id.
        If oSecurityCheck.RunCheck(objUserDetails) = False Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        Else
            oSecurityCheck.UserID = objUserDetails.UserID
            If oSecurityCheck.IsAdministrator = False Then
                Response.Redirect("denied.aspx")
            End If
        End If

        'belroLor connection string
        If oVelveRexGlobalSettings.EnableBelroLor Then
            strConnect = oVelveRexGlobalSettings.BelroLorDSN
        End If

        ' A UserID of 0 is the default, which the form treats as a new user when it posts back.
        oUserDetails = New UserDetails
        oUserDetails.UserID = 0

        If Page.IsPostBack = False Then
            ' The query value is converted to Integer on assignment; GetUserDetails fills the
            ' object only when it returns True, otherwise the form stays blank for a new user.
            intUserID = Request.QueryString("userid")
            If IsNumeric(intUserID) Then
                strUserTitle = ""
                intUserType = 0
                oUserDetails.UserID = intUserID
                oUserDetails.ConnectionString = strConnect
                If oUserDetails.GetUserDetails = True Then
                    ' Stored passwords are encrypted when the setting is on, so they are decrypted
                    ' before being placed in the password box.
                    If Me.blnPWDEncryption Then
                        oUserDetails.Password = Me.oUtils.DecryptString(oUserDetails.Password)
                    End If
                    Me.txtUsername.Text = oUserDetails.Username
                    Me.txtPassword.Text = oUserDetails.Password
                    Me.txtFirstName.Text = oUserDetails.UserFirstName
                    Me.txtLastName.Text = oUserDetails.UserLastName
                    Me.txtJobTitle.Text = oUserDetails.JobTitle
                    Me.txtOrganisation.Text = oUserDetails.Organisation
                    Me.txtAddress.Text = oUserDetails.Address
                    Me.txtCity.Text = oUserDetails.City
                    Me.txtState.Text = oUserDetails.State
                    Me.txtZip.Text = oUserDetails.Zip
                    Me.txtCountry.Text = oUserDetails.Country
                    Me.txtHome.Text = oUserDetails.Home
                    Me.txtWork.Text = oUserDetails.Work
                    Me.txtMobile.Text = oUserDetails.Mobile
                    Me.txtPage.Text = oUserDetails.Page
                    Me.txtEmail.Text = oUserDetails.Email
                    ' The signature goes into both the hidden field that is posted back and the
                    ' div that renders it as HTML.
                    Me.txtSignature.Value = oUserDetails.Signature
                    Me.divSignature.InnerHtml = oUserDetails.Signature
                    Me.txtNotes.Text = oUserDetails.Notes

                    ' Type and title are kept here and applied after the drop-down lists are
                    ' filled, because selection needs the items to exist first.
                    intUserType = oUserDetails.UserType
                    strUserTitle = oUserDetails.Title
                    If oUserDetails.LogonStatus = True Then
                        cbLog.Checked = True
                    End If

                    If oUserDetails.CanRunReports = True Then
                        cbReports.Checked = True
                    End If
                    If oUserDetails.CanRunAdminReports = True Then
                        cbAdminReports.Checked = True
                    End If
                    ' Any exception while reading ManageFunctions is ignored, leaving the box
                    ' unchecked so the rest of the form still loads.
                    Try
                        If oUserDetails.ManageFunctions = True Then
                            cbFunctions.Checked = True
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If

            ' The Save button stays disabled unless the security check passes again and the caller
            ' is an administrator.
            Me.btnOK.Disabled = True
            If oSecurityCheck.RunCheck(objUserDetails) Then
                If oSecurityCheck.IsAdministrator Then
                    Me.btnOK.Disabled = False
                End If
            End If

            ' Clicking the password box calls the client-side cmdPWDChange function.
            Me.txtPassword.Attributes.Add("onclick", "cmdPWDChange();")
            Set_UserTitle(strUserTitle)
            Set_UserType(intUserType)

            ' Binding runs after both drop-downs are filled and their selections set.
            Page.DataBind()
        Else
            ' On postback the save runs only for an administrator; the lists are then rebuilt with
            ' empty defaults, and the redirect ends the response.
            If oSecurityCheck.RunCheck(objUserDetails) Then
                If oSecurityCheck.IsAdministrator Then
                    Update_Click()
                End If
            End If

            Set_UserTitle(strUserTitle)
            Set_UserType(intUserType)
            Response.Redirect("close.htm")
        End If
    End Sub

    ''' <summary>
    ''' Builds an INSERT when the posted userid is 0, otherwise an UPDATE for that id, binds every
    ''' form field as a string parameter, and runs it once against strConnect.
    ''' </summary>
    Sub Update_Click()
        Dim intUserID As Integer, intRows As Integer
        Dim strFields, strValues, strSQL As String

        Dim strUsername As String = txtUsername.Text
        Dim strPassword As String = txtPassword.Text

        ' The password is encrypted before either statement is built, so both INSERT and UPDATE
        ' store the encrypted form.
        If Me.blnPWDEncryption = True Then
            strPassword = Me.oUtils.EncryptString(strPassword)
        End If


        ' Reads the userid field posted by the form, not the query string used on the first load.
        intUserID = Request.Form("userid")

        If IsNumeric(intUserID) Then

            ' For a new user the four permission flags are written as literal 1 or 0 in the same
            ' order as the last four columns in strFields: LogonStatus, CanRunReports,
            ' CanRunAdminReports, ManageFunctions.
            If intUserID = 0 Then ' this is a new user
                strFields = "(UserType, Username, Password, Title, FirstName, LastName, JobTitle, Organisation, Address1, City, State, Zip, Country, Home, [Work], Mobile, Page, Email, Signature, Notes, LogonStatus, CanRunReports, CanRunAdminReports, ManageFunctions )"
                strValues = "(@UserType, @Username, @Password, @Title, @FirstName, @LastName, @JobTitle, @Organisation, @Address1, @City, @State, @Zip, @Country, @Home, @Work, @Mobile, @Page, @Email, @Signature, @Notes, "
                If Me.cbLog.Checked Then
                    strValues &= "1, "
                Else
                    strValues &= "0, "
                End If

                If Me.cbReports.Checked Then
                    strValues &= "1, "
                Else
                    strValues &= "0, "
                End If
                If Me.cbAdminReports.Checked Then
                    strValues &= "1, "
                Else
                    strValues &= "0, "
                End If
                If Me.cbFunctions.Checked Then
                    ' The final flag has no trailing comma, so the closing parenthesis can follow
                    ' directly.
                    strValues &= "1 "
                Else
                    strValues &= "0 "
                End If

                strValues &= ")"
                strSQL = "INSERT INTO tbl_Users " & strFields & " VALUES " & strValues
            Else

                strSQL = "UPDATE tbl_Users Set UserType = @UserType, Username = @Username, "
                ' AndAlso stops CInt from running on a non-numeric value: "1" adds the password
                ' clause, while "" or "0" leave the stored password unchanged.
                If IsNumeric(pwdupdate.Value) = True AndAlso CInt(pwdupdate.Value) = 1 Then
                    strSQL &= "Password = @Password, "
                End If

                ' Every text field is overwritten on update, including blanks, so an emptied box
                ' clears that column.
                strSQL &= "Title = @Title, FirstName = @FirstName, LastName = @LastName, JobTitle = @JobTitle, Organisation = @Organisation, Address1 = @Address1, City = @City, State = @State, Zip = @Zip, Country = @Country, Home = @Home, Work = @Work, Mobile = @Mobile, Page = @Page, Email = @Email, Signature = @Signature, Notes = @Notes, "
                If Me.cbLog.Checked Then
                    strSQL &= "LogonStatus = 1, "
                Else
                    strSQL &= "LogonStatus = 0, "
                End If
                If Me.cbFunctions.Checked Then
                    strSQL &= "ManageFunctions = 1, "
                Else
                    strSQL &= "ManageFunctions = 0, "
                End If
                If Me.cbReports.Checked Then
                    strSQL &= "CanRunReports = 1, "
                Else
                    strSQL &= "CanRunReports = 0, "
                End If
                If Me.cbAdminReports.Checked Then
                    ' The last SET clause has no trailing comma because the WHERE clause follows.
                    strSQL &= "CanRunAdminReports = 1 "
                Else
                    strSQL &= "CanRunAdminReports = 0 "
                End If
                ' The id comes from an Integer variable, so only a number is appended here.
                strSQL &= " WHERE UserID = " & intUserID.ToString

            End If

            Dim oSQLWrite As New SqlDatabase(strConnect)
            Dim oCommand As DbCommand = oSQLWrite.GetSqlStringCommand(strSQL)
            ' The user type is bound as a string taken from the selected list value; the
            ' placeholder item sends "0".
            oSQLWrite.AddInParameter(oCommand, "@UserType", DbType.String, Me.lstUserType.SelectedItem.Value.ToString)
            oSQLWrite.AddInParameter(oCommand, "@Username", DbType.String, strUsername)
            ' The password parameter is bound on every path, including an UPDATE that leaves out
            ' the password clause.
            oSQLWrite.AddInParameter(oCommand, "@Password", DbType.String, strPassword)
            oSQLWrite.AddInParameter(oCommand, "@Title", DbType.String, Me.lstTitle.SelectedItem.Value.ToString)
            oSQLWrite.AddInParameter(oCommand, "@FirstName", DbType.String, Me.txtFirstName.Text)
            oSQLWrite.AddInParameter(oCommand, "@LastName", DbType.String, Me.txtLastName.Text)
            oSQLWrite.AddInParameter(oCommand, "@JobTitle", DbType.String, Me.txtJobTitle.Text)
            oSQLWrite.AddInParameter(oCommand, "@Organisation", DbType.String, Me.txtOrganisation.Text)
            oSQLWrite.AddInParameter(oCommand, "@Address1", DbType.String, Me.txtAddress.Text)
            oSQLWrite.AddInParameter(oCommand, "@City", DbType.String, Me.txtCity.Text)
            oSQLWrite.AddInParameter(oCommand, "@State", DbType.String, Me.txtState.Text)
            oSQLWrite.AddInParameter(oCommand, "@Zip", DbType.String, Me.txtZip.Text)
            oSQLWrite.AddInParameter(oCommand, "@Country", DbType.String, Me.txtCountry.Text)
            oSQLWrite.AddInParameter(oCommand, "@Home", DbType.String, Me.txtHome.Text)
            oSQLWrite.AddInParameter(oCommand, "@Work", DbType.String, Me.txtWork.Text)
            oSQLWrite.AddInParameter(oCommand, "@Mobile", DbType.String, Me.txtMobile.Text)
            oSQLWrite.AddInParameter(oCommand, "@Page", DbType.String, Me.txtPage.Text)
            oSQLWrite.AddInParameter(oCommand, "@Email", DbType.String, Me.txtEmail.Text)
            oSQLWrite.AddInParameter(oCommand, "@Signature", DbType.String, Me.txtSignature.Value)
            oSQLWrite.AddInParameter(oCommand, "@Notes", DbType.String, Me.txtNotes.Text)
            intRows = oSQLWrite.ExecuteNonQuery(oCommand)

        End If


    End Sub

    ''' <summary>
    ''' Fills lstUserType with the active user types in id order, adds a placeholder at the top, and
    ''' selects the item whose value matches the given type id.
    ''' </summary>
    Sub Set_UserType(ByVal intUserType As Integer)
        Dim rd As SqlDataReader, intItemIndex As Integer
        Dim oSQLRead As SqlDatabase

        ' Both branches here end up using the main connection string, so user types are read from
        ' it even when user rows go to the BelroLor DSN.
        If Me.oVelveRexGlobalSettings.EnableBelroLor Then
            oSQLRead = New SqlDatabase(oVelveRexGlobalSettings.ConnectionString)
        Else
            oSQLRead = New SqlDatabase(strConnect)
        End If
        strSQL = "Select * From tbl_VCRMUserType " & _
                 " Where Status = 1 " & _
                 " Order By UserTypeID"

        rd = oSQLRead.ExecuteReader(CommandType.Text, strSQL)

        Do While rd.Read = True
            lstUserType.Items.Add(New ListItem(rd("UserType"), rd("UserTypeID")))
        Loop

        rd.Close()
        rd = Nothing

        ' The placeholder is inserted after the read so that it sits at index 0 whatever the query
        ' returns; its value "0" matches the default type.
        Me.lstUserType.Items.Insert(0, New ListItem("{Select Below}", "0"))

        Me.lstUserType.DataBind()
        ' Example: type 3 looks up the value "3"; if that type is inactive or missing, FindByValue
        ' returns Nothing, IndexOf gives -1, and the placeholder stays selected.
        If intUserType <> 0 Then
            intItemIndex = Me.lstUserType.Items.IndexOf(Me.lstUserType.Items.FindByValue(intUserType.ToString))
            If intItemIndex <> -1 Then
                Me.lstUserType.SelectedIndex = intItemIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills lstTitle with a fixed list of titles, with a blank-valued placeholder first, and
    ''' selects the entry whose text equals the stored title.
    ''' </summary>
    Sub Set_UserTitle(ByVal strUserTitle As String)
        Me.lstTitle.Items.Add(New ListItem("{ Select Below }", ""))
        Me.lstTitle.Items.Add(New ListItem("Dr", "Dr"))
        Me.lstTitle.Items.Add(New ListItem("Miss", "Miss"))
        Me.lstTitle.Items.Add(New ListItem("Mr", "Mr"))
        Me.lstTitle.Items.Add(New ListItem("Mrs", "Mrs"))
        Me.lstTitle.Items.Add(New ListItem("Ms", "Ms"))
        Me.lstTitle.Items.Add(New ListItem("Prof", "Prof"))

        Me.lstTitle.DataBind()
        ' Example: "Mrs" is found at index 4; an empty title or one not in the list leaves the
        ' placeholder selected.
        If strUserTitle <> "" Then
            Dim intItemIndex As Integer = Me.lstTitle.Items.IndexOf(Me.lstTitle.Items.FindByText(strUserTitle))
            If intItemIndex <> -1 Then
                Me.lstTitle.SelectedIndex = intItemIndex
            End If
        End If
    End Sub

End Class
