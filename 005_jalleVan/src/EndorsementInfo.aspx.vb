Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Pop-up page that edits one contact's endorsement record (license number and notes) and also
''' maintains the master list of endorsements; postbacks pick an action from the hidden fields
''' hdnDelete and hdnAdd.
''' </summary>
Public Class EndorsementInfo
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read from AppSettings each time the page is built; CInt turns a missing Region key into 0,
    ''' but a non-numeric value makes page construction throw.
    ''' </summary>
    Dim strConnect As String = System.Configuration.ConfigurationSettings.AppSettings("CRMDSN")
    ''' <summary>
    ''' Shared scratch buffer: every data method overwrites it before running its command.
    ''' </summary>
    Dim strSQL As String = ""
    Dim intRegion As Integer = CInt(System.Configuration.ConfigurationSettings.AppSettings("Region"))

    Protected WithEvents txtLicenseNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnContactID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents selRemoveEndorse As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnRemove As System.Web.UI.HtmlControls.HtmlInputButton

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtEndorsementName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDescription As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents btnAdd As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents txtNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents hdnEndorsementID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAdd As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents selEndorsements As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents Text1 As System.Web.UI.HtmlControls.HtmlInputText

    ''' <summary>
    ''' First request: ContactID is required, else the user is redirected; a numeric EndorsementID
    ''' switches to edit mode. Postback: hdnDelete "1" removes the contact's endorsement and closes
    ''' the window, "2" removes a master entry and stays open, hdnAdd "1" adds a master entry and
    ''' stays open, anything else saves and closes.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            If Request.QueryString("ContactID") <> "" Then
                hdnContactID.Value = Request.QueryString("ContactID")
                ' When EndorsementID is absent or not numeric, hdnEndorsementID stays blank, which
                ' later sends Set_ContactEndorsement down its insert branch.
                If IsNumeric(Request.QueryString("EndorsementID")) Then
                    hdnEndorsementID.Value = Request.QueryString("EndorsementID")
                    Get_ContactEndorsement()
                End If
            Else
                Response.Redirect("../../denied.aspx")
            End If
        Else
            ' Built on every postback, but added to the page only in the branches that should
            ' close the window.
            Dim objClose As New LiteralControl
            objClose.Text = "<script>window.close();</script>"
            If hdnDelete.Value = "1" Then
                Delete_ContactEndorsement()
                Me.Page.Controls.Add(objClose)
            ElseIf hdnDelete.Value = "2" Then
                Delete_Endorsement()
            ElseIf hdnAdd.Value = "1" Then
                Set_NewEndorsement()
            Else
                Set_ContactEndorsement()
                Me.Page.Controls.Add(objClose)
            End If

        End If

        ' Runs after any change above, so both dropdowns reflect rows just added or deleted.
        Display_Endorsements()
    End Sub

    ''' <summary>
    ''' Loads the existing row for this contact and endorsement into the form. It disables
    ''' selEndorsements so the endorsement can't be switched while editing; the update path reads
    ''' hdnEndorsementID, not the dropdown.
    ''' </summary>
    Public Sub Get_ContactEndorsement()
        If IsNumeric(hdnEndorsementID.Value) Then
            strSQL = "SELECT * FROM tbl_OBTAFENContactEndorsement " & _
                    "Where ContactID = @ContactID " & _
                    "And EndorsementID = " & CInt(hdnEndorsementID.Value)
            Dim dtrEndorsement As SqlClient.SqlDataReader
            dtrEndorsement = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(strConnect, CommandType.Text, strSQL, New SqlClient.SqlParameter("@ContactID", hdnContactID.Value))
            ' Only the first row is read; with no match the fields stay blank and the dropdown
            ' stays enabled.
            If dtrEndorsement.Read Then
                ' The IsDBNull checks matter because implicitly converting DBNull to String
                ' throws.
                If Not IsDBNull(dtrEndorsement("LicenseNo")) Then txtLicenseNo.Value = dtrEndorsement("LicenseNo")
                If Not IsDBNull(dtrEndorsement("Notes")) Then txtNotes.Value = dtrEndorsement("Notes")
                selEndorsements.Disabled = True
            End If
            dtrEndorsement.Close()
            dtrEndorsement = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Saves the form either as an update of the row being edited or as a new link between the
    ''' contact and the endorsement picked in selEndorsements.
    ''' </summary>
    Public Sub Set_ContactEndorsement()
        Dim intResult As Integer
        Dim sqlParam(3) As SqlClient.SqlParameter

        sqlParam(0) = New SqlClient.SqlParameter("@LicenseNo", SqlDbType.VarChar, 255, "LicenseNo")
        sqlParam(0).Value = txtLicenseNo.Value
        sqlParam(1) = New SqlClient.SqlParameter("@Notes", SqlDbType.VarChar, 2000, "Notes")
        sqlParam(1).Value = txtNotes.Value

        ' A numeric hdnEndorsementID means edit mode; in that branch the fourth parameter slot
        ' stays Nothing.
        If IsNumeric(hdnEndorsementID.Value) Then
            sqlParam(2) = New SqlClient.SqlParameter("@ContactID", hdnContactID.Value)
            strSQL = "UPDATE tbl_OBTAFENContactEndorsement " & _
                   "SET LicenseNo = @LicenseNo, " & _
                   "Notes = @Notes  " & _
                   "Where ContactID = @ContactID  " & _
                   "AND EndorsementID = " & CInt(hdnEndorsementID.Value)
        Else
            ' New Guid throws a FormatException if hdnContactID does not hold GUID text.
            sqlParam(2) = New SqlClient.SqlParameter("@ContactID", SqlDbType.UniqueIdentifier, 16, "ContactID")
            sqlParam(2).Value = New Guid(hdnContactID.Value)
            sqlParam(3) = New SqlClient.SqlParameter("@EndorsementID", SqlDbType.Int, 4, "EndorsementID")
            sqlParam(3).Value = CInt(selEndorsements.Value)
            Dim sqlFields As String = "(LicenseNo, Notes, ContactID, EndorsementID)"
            Dim sqlValues As String = "(@LicenseNo, @Notes, @ContactID, @EndorsementID)"
            strSQL = "INSERT INTO tbl_OBTAFENContactEndorsement " & sqlFields & " Values " & sqlValues
        End If

        intResult = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Me.strConnect, CommandType.Text, strSQL, sqlParam)
    End Sub

    ''' <summary>
    ''' Adds an entry to the master endorsement list, then blanks the two inputs so the form returns
    ''' empty; the new entry shows up through the Display_Endorsements call that follows in
    ''' Page_Load.
    ''' </summary>
    Public Sub Set_NewEndorsement()
        Dim intResult As Integer
        Dim sqlParam(1) As SqlClient.SqlParameter

        sqlParam(0) = New SqlClient.SqlParameter("@Endorsement", SqlDbType.VarChar, 255, "Endorsement")
        sqlParam(0).Value = txtEndorsementName.Value
        sqlParam(1) = New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 2000, "Description")
        sqlParam(1).Value = txtDescription.Value
        Dim sqlFields As String = "(Endorsement, Description)"
        Dim sqlValues As String = "(@Endorsement, @Description)"
        strSQL = "INSERT INTO tbl_OBTAFENEndorsements " & sqlFields & " Values " & sqlValues
        intResult = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Me.strConnect, CommandType.Text, strSQL, sqlParam)

        txtEndorsementName.Value = ""
        txtDescription.Value = ""
    End Sub

    ''' <summary>
    ''' Rebuilds both dropdowns from scratch on every request, each headed by a placeholder with
    ''' value "0", and preselects the edited endorsement in selEndorsements only.
    ''' </summary>
    Public Sub Display_Endorsements()
        Dim intCount As Integer
        ' Stays 0 when hdnEndorsementID isn't numeric, so only a row whose EndorsementID is 0
        ' would be preselected.
        Dim intEndorsementID As Integer = 0
        If IsNumeric(hdnEndorsementID.Value) Then
            intEndorsementID = CInt(hdnEndorsementID.Value)
        End If

        selEndorsements.Items.Clear()
        selEndorsements.Items.Add(New ListItem("{Select Below}", "0"))
        selRemoveEndorse.Items.Clear()
        selRemoveEndorse.Items.Add(New ListItem("{Select Below}", "0"))
        strSQL = "Select * From tbl_OBTAFENEndorsements"
        intCount = 0
        Dim dtrEndorsements As SqlClient.SqlDataReader
        dtrEndorsements = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(strConnect, CommandType.Text, strSQL)
        Try
        While dtrEndorsements.Read
            ' The placeholder sits at index 0, so after the counter is bumped Items(intCount) is
            ' the item just added: the third row read gives intCount 3 and Items(3).
            intCount = intCount + 1
            ' Text and value come straight from reader Objects; this relies on the implicit
            ' conversions this file allows.
            selEndorsements.Items.Add(New ListItem(dtrEndorsements("Endorsement"), dtrEndorsements("EndorsementID")))
            selRemoveEndorse.Items.Add(New ListItem(dtrEndorsements("Endorsement"), dtrEndorsements("EndorsementID")))
            If intEndorsementID = CInt(dtrEndorsements("EndorsementID")) Then
                selEndorsements.Items(intCount).Selected = True
            End If
        End While
        Finally
            ' Closes the reader even if building a list item throws partway through.
            dtrEndorsements.Close()
        End Try
        dtrEndorsements = Nothing
    End Sub

    ''' <summary>
    ''' Removes this contact's link to the endorsement; CInt throws if hdnEndorsementID isn't
    ''' numeric, as in add mode.
    ''' </summary>
    Public Sub Delete_ContactEndorsement()
        strSQL = "DELETE FROM tbl_OBTAFENContactEndorsement " & _
                    "WHERE ContactID = @ContactID " & _
                    "AND EndorsementID = " & CInt(hdnEndorsementID.Value)

        Dim intResult As Integer = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, New SqlClient.SqlParameter("@ContactID", hdnContactID.Value))
    End Sub

    ''' <summary>
    ''' Deletes the master entry chosen in selRemoveEndorse; with the placeholder still selected the
    ''' command targets EndorsementID 0. Rows in tbl_OBTAFENContactEndorsement are not touched here.
    ''' </summary>
    Public Sub Delete_Endorsement()
        strSQL = "DELETE FROM tbl_OBTAFENEndorsements  " & _
                    "WHERE EndorsementID = " & CInt(selRemoveEndorse.Value)

        Dim intResult As Integer = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL)
    End Sub

End Class
