''' <summary>
''' Edits one phone record in tbl_OBTAFENPhoneDeals for a contact or an organization, identified by
''' GUIDs and a phone number taken from the query string. Page_Load reads those values into fields
''' that every other method depends on, so they only work after it. On a postback, a hidden delete
''' flag chooses between DeletePhone and SavePhone, and script is added that closes the browser
''' window. SavePhone calls GetPhone(True) to decide between update and insert. GetPhone then runs
''' on every request to fill the text boxes.
''' </summary>
Public Class PhoneInfo
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Dim _guidContactID As Guid = System.Guid.Empty
    Dim _guidOrganizationID As Guid = System.Guid.Empty
    Dim _strPhoneNo As String = ""
    ''' <summary>
    ''' Set to 2 for ContactID and 1 for OrganizationID, and left at 0 when neither is given.
    ''' OrganizationID is parsed last, so if both are present the value becomes 1.
    ''' </summary>
    Dim intParentTypeID As Integer
    ''' <summary>
    ''' The connection string is read from appSettings key CRMDSN when the page object is created.
    ''' </summary>
    Dim strConnect As String = System.Configuration.ConfigurationSettings.AppSettings("CRMDSN")
    Dim strSQL As String = ""


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Request.QueryString("ContactID") <> "" Then
            ' New Guid throws a FormatException when the query value is not a valid GUID.
            _guidContactID = New Guid(Request.QueryString("ContactID"))
            intParentTypeID = 2
        End If
        If Request.QueryString("OrganizationID") <> "" Then
            _guidOrganizationID = New Guid(Request.QueryString("OrganizationID"))
            intParentTypeID = 1
        End If
        If Request.QueryString("PhoneNo") <> "" Then
            _strPhoneNo = Request.QueryString("PhoneNo")
        End If
        If Me.Page.IsPostBack Then

            ' A numeric flag of 1 deletes and any other number does nothing. A non-numeric value
            ' such as "" saves: "1" gives DeletePhone, "0" gives nothing, "" gives SavePhone.
            If IsNumeric(hdnDelete.Value) Then
                If (CType(hdnDelete.Value, Integer)) = 1 Then
                    DeletePhone()
                End If
            Else
                SavePhone()
            End If
            ' After either action the posted response closes the window it was opened in.
            Dim lCTL As New Web.UI.LiteralControl
            lCTL.Text = "<script>window.close();</script>"
            Page.Controls.Add(lCTL)

        End If
        ' Runs even after a delete; then no row is found and the boxes keep their posted values.
        GetPhone()
    End Sub

    ''' <summary>
    ''' An intParentTypeID of 1 selects the organization; any other value, including 0, selects the
    ''' contact. The phone number comes from the query string, not from the text box.
    ''' </summary>
    Public Sub DeletePhone()
        If intParentTypeID = 1 Then
            strSQL = "Delete From tbl_OBTAFENPhoneDeals  Where ParentID = '" + _guidOrganizationID.ToString + "' And PhoneNo = @PhoneNo"
        Else
            strSQL = "Delete From tbl_OBTAFENPhoneDeals  Where ParentID = '" + _guidContactID.ToString + "' And PhoneNo = @PhoneNo"
        End If

        Dim phoneParameter As New SqlClient.SqlParameter("@PhoneNo", SqlDbType.NVarChar, 100, "PhoneNo")
        phoneParameter.Value = _strPhoneNo
        Dim intRows As Integer = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, phoneParameter)

    End Sub

    Public Sub SavePhone()

        ' The existence check overwrites strSQL, so the statements below are built after it.
        If GetPhone(True) Then
            Dim parameters(3) As SqlClient.SqlParameter
            parameters(0) = New SqlClient.SqlParameter("@CustomerNo", SqlDbType.NVarChar, 255, "CustomerNo")
            parameters(0).Value = txtCustomerNo.Value
            parameters(1) = New SqlClient.SqlParameter("@Notes", SqlDbType.NVarChar, 1073741823, "Notes")
            parameters(1).Value = txtPhoneNotes.Value
            parameters(2) = New SqlClient.SqlParameter("@LastUpdated", SqlDbType.DateTime, 8, "LastUpdated")
            ' Timestamp is the server's local time, passed as formatted text.
            parameters(2).Value = Format(Now(), "yyyy/MM/dd HH:mm:ss")
            parameters(3) = New SqlClient.SqlParameter("@PhoneNo", SqlDbType.NVarChar, 100, "PhoneNo")
            parameters(3).Value = _strPhoneNo
            ' Only CustomerNo, Notes and LastUpdated change. The row is found by the query-string
            ' phone number, so the stored number itself stays the same.
            strSQL = "Update tbl_OBTAFENPhoneDeals SET CustomerNo = @CustomerNo, Notes = @Notes, LastUpdated = @LastUpdated  WHERE PhoneNo = @PhoneNo"
            If intParentTypeID = 1 Then
                strSQL += " AND ParentID = '" + _guidOrganizationID.ToString + "'"
            Else
                strSQL += " AND ParentID = '" + _guidContactID.ToString + "'"
            End If
            Dim intRows As Integer = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, parameters)
        Else
            Dim parameters(6) As SqlClient.SqlParameter
            parameters(0) = New SqlClient.SqlParameter("@CustomerNo", SqlDbType.NVarChar, 255, "CustomerNo")
            parameters(0).Value = txtCustomerNo.Value
            parameters(1) = New SqlClient.SqlParameter("@PhoneNo", SqlDbType.NVarChar, 100, "PhoneNo")
            ' For a new record the number comes from the editable text box, not from the query
            ' string.
            parameters(1).Value = txtPhoneNo.Value
            parameters(2) = New SqlClient.SqlParameter("@Notes", SqlDbType.NVarChar, 1073741823, "Notes")
            parameters(2).Value = txtPhoneNotes.Value
            parameters(3) = New SqlClient.SqlParameter("@DateEntered", SqlDbType.DateTime, 8, "DateEntered")
            parameters(3).Value = Format(Now(), "yyyy/MM/dd HH:mm:ss")
            parameters(4) = New SqlClient.SqlParameter("@LastUpdated", SqlDbType.DateTime, 8, "LastUpdated")
            parameters(4).Value = Format(Now(), "yyyy/MM/dd HH:mm:ss")
            parameters(5) = New SqlClient.SqlParameter("@ParentID", SqlDbType.UniqueIdentifier, 16, "ParentID")
            ' Contact takes precedence over organization here, whatever intParentTypeID says. If
            ' both IDs are empty, no value is assigned to @ParentID.
            If Not _guidContactID.Equals(System.Guid.Empty) Then
                parameters(5).Value = _guidContactID
            ElseIf Not _guidOrganizationID.Equals(System.Guid.Empty) Then
                parameters(5).Value = _guidOrganizationID
            End If
            parameters(6) = New SqlClient.SqlParameter("@ParentTypeID", SqlDbType.Int, 4, "ParentTypeID")
            parameters(6).Value = intParentTypeID

            Dim strFields As String = "(CustomerNo, PhoneNo, Notes, DateEntered, LastUpdated, ParentID, ParentTypeID)"
            Dim strValues As String = "(@CustomerNo, @PhoneNo, @Notes, @DateEntered, @LastUpdated, @ParentID, @ParentTypeID)"
            strSQL = "Insert INTO tbl_OBTAFENPhoneDeals " & strFields & " Values " & strValues
            Dim intRows As Integer = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, parameters)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when a row matches the parent GUID and the query-string phone number. The
    ''' contact GUID is used whenever it is set. Unless CheckExists is True, non-null columns are
    ''' copied into the text boxes and null columns leave them as they are.
    ''' </summary>
    Public Function GetPhone(Optional ByVal CheckExists As Boolean = False) As Boolean
        Dim blnExists As Boolean = False
        If Not _guidContactID.Equals(System.Guid.Empty) Then
            strSQL = "Select * From tbl_OBTAFENPhoneDeals  Where ParentID = '" + _guidContactID.ToString + "' And PhoneNo = @PhoneNo"
        Else
            strSQL = "Select * From tbl_OBTAFENPhoneDeals  Where ParentID = '" + _guidOrganizationID.ToString + "' And PhoneNo = @PhoneNo"

        End If

        Dim phoneParameter As New SqlClient.SqlParameter("@PhoneNo", SqlDbType.NVarChar, 100, "PhoneNo")
        phoneParameter.Value = _strPhoneNo
        Dim drPhone As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(strConnect, CommandType.Text, strSQL, phoneParameter)
        If drPhone.Read Then
            blnExists = True
            If Not CheckExists Then
                If Not IsDBNull(drPhone.Item("PhoneNo")) Then
                    txtPhoneNo.Value = drPhone.Item("PhoneNo")
                    ' An existing record's number is made read-only in the browser, since it is
                    ' the key used for later updates and deletes.
                    txtPhoneNo.Attributes("readonly") = True

                End If
                If Not IsDBNull(drPhone.Item("CustomerNo")) Then
                    txtCustomerNo.Value = drPhone.Item("CustomerNo")
                End If
                If Not IsDBNull(drPhone.Item("Notes")) Then
                    txtPhoneNotes.Value = drPhone.Item("Notes")
                End If
            End If
        End If
        ' Closing the reader releases the connection that SqlHelper opened for this query.
        drPhone.Close()
        drPhone = Nothing
        Return blnExists
    End Function
End Class
