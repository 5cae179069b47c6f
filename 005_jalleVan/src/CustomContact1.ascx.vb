' Shows and saves one contact's extended record (start date, resignation date and CITBNo) in
' tbl_OBTAFENContactExtend, and lists the contact's phone deals in a grid. The host sets Region,
' ConnectionString, ContactID and, if needed, OrganizationID before Load. On postback, Page_Load
' first saves the posted values, then reloads the record and the phone grid, so the form shows
' what was just stored. While ContactID is empty, nothing is read or written. Each method rebuilds
' the shared strSQL field, so its value only matters inside the method that last set it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports Microsoft.ApplicationBlocks.Data
Imports velveRex

Public Class CustomContact1
    Inherits ModuleControl

#Region "  Class Member Declarations  "
    ''' <summary>
    ''' Copied into both DateFormat objects, so dates are shown and parsed by this region. It has to
    ''' be set before Load, because Page_Load reads it there.
    ''' </summary>
    Private _intRegion As Integer
    Private _strConnect As String = ""
    ''' <summary>
    ''' Guid.Empty means no contact, and every load, save and grid path is skipped while it stays
    ''' empty.
    ''' </summary>
    Private _guidContactID As Guid = Guid.empty
    ''' <summary>
    ''' When empty, the organisation filter is left off, so the queries cover all rows of the
    ''' contact.
    ''' </summary>
    Private _guidOrganizationID As Guid = Guid.empty
    Private strSQL As String = ""
    ''' <summary>
    ''' Formatter for display only; its Region is assigned in Page_Load, not here.
    ''' </summary>
    Dim objDateFormat As New DateFormat

#End Region

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtRegoNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCustomerNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAccountNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtServiceType As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFuelCardNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFuelNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtEcoLicense As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCITBNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnCreateMember As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents IMG1 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtDateResigned As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents dgFuelCard As System.Web.UI.WebControls.DataGrid
    Protected WithEvents txtDateStarted As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhoneNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtLicenseNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents dgPhones As System.Web.UI.WebControls.DataGrid
    Protected WithEvents txtSupplier As System.Web.UI.HtmlControls.HtmlInputText

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "  Class Property Declarations  "
    Public Property Region() As Integer
        Get
            Region = _intRegion
        End Get
        Set(ByVal Value As Integer)
            _intRegion = Value
        End Set
    End Property
    Public Property ConnectionString() As String
        Get
            ConnectionString = _strConnect
        End Get
        Set(ByVal Value As String)
            _strConnect = Value
        End Set
    End Property
    Public Property ContactID() As Guid
        Get
            ContactID = _guidContactID
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property
    Public Property OrganizationID() As Guid
        Get
            OrganizationID = _guidOrganizationID
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property
#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        objDateFormat.Region = _intRegion
        ' Saving before loading matters: if the load ran first it would put the stored values into
        ' the text boxes, and the save would then write those old values back, losing the user's
        ' edits.
        If Page.IsPostBack Then
            If Not _guidContactID.Equals(Guid.Empty) Then
                SaveControlData()
            End If
        End If
        If Not _guidContactID.Equals(Guid.Empty) Then
            LoadControlData()
            DisplayPhoneGrid()
        End If
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the form from the first row the query returns. If no row matches, the text boxes keep
    ''' whatever values they already had, for example the ones just posted.
    ''' </summary>
    Public Sub LoadControlData()
        strSQL = "Select ContactID, OrganizationID, DateStarted, DateResigned, CITBNo From tbl_OBTAFENContactExtend " & _
                 " Where ContactID = '" & _guidContactID.ToString & "'"
        If Not _guidOrganizationID.Equals(Guid.Empty) Then
            strSQL += " AND OrganizationID = '" & _guidOrganizationID.ToString & "'"
        End If

        Dim dtrMyDataReader As SqlDataReader = SqlHelper.ExecuteReader(_strConnect, CommandType.Text, strSQL)

        If dtrMyDataReader.Read Then
            ' The organisation is taken from the row, so a contact loaded without an organisation
            ' ends up holding the organisation of the row that was read.
            If Not IsDbNull(dtrMyDataReader("ContactID")) Then _guidContactID = dtrMyDataReader("ContactID")
            If Not IsDbNull(dtrMyDataReader("OrganizationID")) Then _guidOrganizationID = dtrMyDataReader("OrganizationID")
            If Not IsDbNull(dtrMyDataReader("CITBNo")) Then txtCITBNo.Value = dtrMyDataReader("CITBNo")
            ' A NULL date leaves the text box unchanged rather than clearing it.
            If Not IsDbNull(dtrMyDataReader("DateStarted")) Then txtDateStarted.Value = objDateFormat.DisplayShortFormat(dtrMyDataReader("DateStarted"))
            If Not IsDbNull(dtrMyDataReader("DateResigned")) Then txtDateResigned.Value = objDateFormat.DisplayShortFormat(dtrMyDataReader("DateResigned"))
        End If

        'clean up 
        dtrMyDataReader.Close()
        dtrMyDataReader = Nothing
    End Sub

    ''' <summary>
    ''' Updates the existing row or inserts a new one. The choice depends on whether the same
    ''' ContactID/OrganizationID filter finds any row.
    ''' </summary>
    Public Sub SaveControlData()
        ' A bound of 4 gives five slots, 0 through 4, one for each parameter below.
        Dim arParams(4) As SqlParameter
        Dim intRecordsAffected As Integer
        Dim objFormatter As New DateFormat
        objFormatter.Region = _intRegion
        If Not _guidContactID.Equals(Guid.Empty) Then
            strSQL = "Select * From tbl_OBTAFENContactExtend Where ContactID = '" & _guidContactID.ToString & "'"
            If Not _guidOrganizationID.Equals(Guid.Empty) Then
                strSQL += " AND OrganizationID = '" & _guidOrganizationID.ToString & "'"
            End If
            ' The dataset is used only to count matching rows, which decides between update and
            ' insert.
            Dim dsMyDS As DataSet = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strSQL)

            arParams(0) = New SqlParameter("@ContactID", SqlDbType.UniqueIdentifier, 16, "ContactID")
            arParams(0).Value = _guidContactID
            arParams(1) = New SqlParameter("@OrganizationID", SqlDbType.UniqueIdentifier, 16, "OrganizationID")
            arParams(1).Value = _guidOrganizationID
            arParams(2) = New SqlParameter("@DateStarted", SqlDbType.DateTime, 8, "DateStarted")
            ' CorrectFormat still runs on an empty box, but its result is replaced: an empty box,
            ' for example, stores NULL instead.
            arParams(2).Value = objFormatter.CorrectFormat(txtDateStarted.Value)
            If txtDateStarted.Value = "" Then
                arParams(2).Value = System.DBNull.Value
            End If
            arParams(3) = New SqlParameter("@DateResigned", SqlDbType.DateTime, 8, "DateResigned")
            arParams(3).Value = objFormatter.CorrectFormat(txtDateResigned.Value)
            If txtDateResigned.Value = "" Then
                arParams(3).Value = System.DBNull.Value
            End If
            arParams(4) = New SqlParameter("@CITBNo", SqlDbType.NVarChar, 100, "CITBNo")
            arParams(4).Value = txtCITBNo.Value

            ' With no organisation set, this update changes every row of the contact, because the
            ' WHERE clause matches the same rows the existence query counted.
            If dsMyDS.Tables(0).Rows.Count > 0 Then
                'DO UPDATE
                strSQL = "Update tbl_OBTAFENContactExtend SET ContactID = @ContactID, DateStarted = @DateStarted, DateResigned = @DateResigned, CITBNo = @CITBNo"
                ' With no organisation set, the stored organisation is left as it is.
                If Not _guidOrganizationID.Equals(Guid.Empty) Then
                    strSQL += ", OrganizationID = @OrganizationID"
                End If
                strSQL += " Where ContactID = '" & _guidContactID.ToString & "'"
                If Not _guidOrganizationID.Equals(Guid.Empty) Then
                    strSQL += " AND OrganizationID = '" & _guidOrganizationID.ToString & "'"
                End If
            Else
                'DO INSERT
                Dim strInsertCols As String = "(ContactID, OrganizationID, DateStarted, DateResigned, CITBNo)"
                Dim strInsertValues As String = "(@ContactID, @OrganizationID, @DateStarted, @DateResigned, @CITBNo)"
                ' The insert always writes @OrganizationID, carrying whatever _guidOrganizationID
                ' currently holds.
                strSQL = "Insert INTO tbl_OBTAFENContactExtend " & strInsertCols & " Values " & strInsertValues
            End If

            intRecordsAffected = SqlHelper.ExecuteNonQuery(_strConnect, CommandType.Text, strSQL, arParams)

        End If

    End Sub

    ''' <summary>
    ''' Binds the phone deals whose ParentID is this contact. After binding, it turns the first
    ''' column's header into an add link that calls CmdShowPhoneInfo with an empty string.
    ''' </summary>
    Public Sub DisplayPhoneGrid()
        strSQL = "Select PhoneNo, CustomerNo From tbl_OBTAFENPhoneDeals Where ParentID = '" & _guidContactID.ToString & "'"
        Dim dsMyDS As DataSet = SqlHelper.ExecuteDataset(Me._strConnect, CommandType.Text, strSQL)
        dgPhones.DataSource = dsMyDS.Tables(0).DefaultView
        dgPhones.DataBind()
        dgPhones.Columns(0).HeaderText = "<a href=""javascript:CmdShowPhoneInfo('');"" title=""click to add new record""><img src=""images/doc2.gif"" align=""absmiddle"" hspace=""0"" vspace=""0"" border=""0""></a>"
    End Sub

    ''' <summary>
    ''' Runs for each grid item, but only data and alternating rows get client handlers, so header
    ''' and footer rows stay plain. A single click calls CmdRecordClick on the row, and a double
    ''' click opens that row's phone through CmdShowPhoneInfo.
    ''' </summary>
    Sub BindContactPhones(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim castItem As DataRowView
            castItem = CType(objArgs.Item.DataItem, DataRowView)
            objArgs.Item.Attributes("style") = "cursor:default;"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            objArgs.Item.Attributes("title") = "Double Click To Edit Phone Account"
            ' PhoneNo is escaped before it goes inside the quoted JavaScript argument. A NULL
            ' PhoneNo becomes an empty string, which makes the call look the same as the header's
            ' add link.
            objArgs.Item.Attributes("ondblclick") = "CmdShowPhoneInfo('" & JsStringLiteral(castItem("PhoneNo")) & "');"
        End If

    End Sub

    Private Function JsStringLiteral(ByVal objValue As Object) As String
        Dim sbResult As New System.Text.StringBuilder
        Dim chr As Char
        For Each chr In Convert.ToString(objValue)
            If Char.IsLetterOrDigit(chr) OrElse chr = " "c OrElse chr = "-"c OrElse chr = "."c Then
                sbResult.Append(chr)
            Else
                ' A character outside the basic plane arrives as two surrogate chars, and each is
                ' escaped on its own, which JavaScript reads back as the same character.
                sbResult.Append("\u" & AscW(chr).ToString("x4"))
            End If
        Next
        Return sbResult.ToString()
    End Function


End Class
