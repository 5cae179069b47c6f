Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Microsoft.ApplicationBlocks.Data


''' <summary>
''' Shows and edits one fuel card record, identified by an organization GUID, registration number,
''' account number and card number read from the query string. Page_Load stores those keys in
''' private fields first, because every data method builds its WHERE clause from them through
''' SetKeyParameters. On a first request the form is filled from the matching row. On a postback the
''' hidden delete field chooses a delete; otherwise the record is saved, as an update when the keyed
''' row exists and as an insert when it does not. A script that closes the window is then added.
''' GetFuelCard still runs at the end of every request.
''' </summary>
Public Class FuelCard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set on postback to choose the action: the numeric value 1 deletes, any other numeric value
    ''' does nothing, and a non-numeric value such as empty saves.
    ''' </summary>
    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnDelete As System.Web.UI.HtmlControls.HtmlInputButton

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Protected WithEvents txtFuelCardNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAccountNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtRegoNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSupplier As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtServiceType As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFuelNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton


    ''' <summary>
    ''' The four key fields keep these defaults when the query string lacks them, and the last three
    ''' are only read when OrganizationID is present.
    ''' </summary>
    Private _guidOrganizationID As Guid = Nothing
    Private _strRegoNo As String = ""
    Private _strAccountNo As String = ""
    Private _strCardNo As String = ""

    ''' <summary>
    ''' Read on each request, since a new page instance is built per request.
    ''' </summary>
    Dim strConnect As String = ConfigurationSettings.AppSettings("CRMDSN")

    ''' <summary>
    ''' Shared scratch field that each data method overwrites before running its own statement.
    ''' </summary>
    Dim strSQL As String = ""

#Region " Page Events "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' New Guid throws if OrganizationID is present but not in a GUID format, so the page fails
        ' before any data access.
        If Request.QueryString("OrganizationID") <> "" Then
            Me._guidOrganizationID = New Guid(Request.QueryString("OrganizationID"))
            If Request.QueryString("RegoNo") <> "" Then
                Me._strRegoNo = Request.QueryString("RegoNo")
            End If
            If Request.QueryString("AccountNo") <> "" Then
                Me._strAccountNo = Request.QueryString("AccountNo")
            End If
            If Request.QueryString("CardNo") <> "" Then
                Me._strCardNo = Request.QueryString("CardNo")
            End If
        End If


        'Update Record
        If Me.Page.IsPostBack = True Then
            'Are we deleting
            If IsNumeric(hdnDelete.Value) = True Then
                ' A value like "2" passes IsNumeric but fails this test, so the postback neither
                ' deletes nor saves, yet the window is still closed.
                If CInt(hdnDelete.Value) = 1 Then 'Delete Record
                    Call DeleteFuelCard()
                End If
            Else
                'New or update
                Call SaveFuelCard()

            End If

            'close window, we are finished
            Dim objCloseWindow As New LiteralControl
            ' The script is rendered with the page output, so the window closes only after the
            ' browser receives the response.
            objCloseWindow.Text = "<script>window.close();</script>"
            Me.Page.Controls.Add(objCloseWindow)
        End If

        ' The lookup uses the query-string keys, not the typed key values, so after an insert with
        ' different keys no row is found and the form keeps what was posted.
        GetFuelCard()

    End Sub

#End Region

#Region " Data Methods "

    ''' <summary>
    ''' Fills three consecutive slots starting at intStart with the rego, account and card keys. The
    ''' caller must leave room: the update array has indexes 0 to 6, with 0 to 3 for values and 4 to
    ''' 6 filled here.
    ''' </summary>
    Private Sub SetKeyParameters(ByVal params() As SqlParameter, ByVal intStart As Integer)
        params(intStart) = New SqlParameter("@CarRegoNo", SqlDbType.VarChar)
        params(intStart).Value = _strRegoNo
        params(intStart + 1) = New SqlParameter("@AccountNo", SqlDbType.VarChar)
        params(intStart + 1).Value = _strAccountNo
        params(intStart + 2) = New SqlParameter("@FuelCardNo", SqlDbType.VarChar)
        params(intStart + 2).Value = _strCardNo
    End Sub

    Public Sub DeleteFuelCard()
        ' VB array bounds are upper indexes, so this holds three parameters at 0, 1 and 2.
        Dim params(2) As SqlParameter
        SetKeyParameters(params, 0)

        strSQL = "Delete From tbl_OBTAFENFuelCard " & _
                 " Where OrganizationID = '" & _guidOrganizationID.ToString & "'" & _
                 " And CarRegoNo = @CarRegoNo" & _
                 " And AccountNo = @AccountNo" & _
                 " And FuelCardNo = @FuelCardNo"

        ' The affected row count is not checked, so deleting a missing record passes silently.
        Dim result As Integer = SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, params)
    End Sub

    Public Sub SaveFuelCard()

        ' Runs a separate select only to test for a matching row. The form is left untouched
        ' because CheckExists is True.
        If GetFuelCard(True) = True Then
            'Do Update
            Dim params(6) As SqlParameter

            params(0) = New SqlParameter("@ServiceType", SqlDbType.NVarChar, 255, "ServiceType")
            params(0).Value = txtServiceType.Value
            params(1) = New SqlParameter("@Supplier", SqlDbType.NVarChar, 255, "Supplier")
            params(1).Value = txtSupplier.Value
            params(2) = New SqlParameter("@Notes", SqlDbType.NVarChar, 1073741823, "Notes")
            params(2).Value = txtFuelNotes.Value
            params(3) = New SqlParameter("@LastUpdated", SqlDbType.DateTime, 8, "LastUpdated")
            ' The timestamp comes from the web server clock at save time, not from the database.
            params(3).Value = Format(Now, "yyyy/MM/dd HH:mm:ss")
            SetKeyParameters(params, 4)

            strSQL = "Update tbl_OBTAFENFuelCard SET ServiceType = @ServiceType, Supplier = @Supplier, Notes = @Notes, LastUpdated = @LastUpdated " & _
                     " Where OrganizationID = '" & _guidOrganizationID.ToString & "'" & _
                     " And CarRegoNo = @CarRegoNo" & _
                     " And AccountNo = @AccountNo" & _
                     " And FuelCardNo = @FuelCardNo"

            Dim result As Integer = SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, params)
        Else
            'Do Insert
            Dim params(8) As SqlParameter

            params(0) = New SqlParameter("@CarRegoNo", SqlDbType.NVarChar, 50, "CarRegoNo")
            params(0).Value = txtRegoNo.Value
            params(1) = New SqlParameter("@FuelCardNo", SqlDbType.NVarChar, 100, "FuelCardNo")
            params(1).Value = txtFuelCardNo.Value
            params(2) = New SqlParameter("@AccountNo", SqlDbType.NVarChar, 100, "AccountNo")
            params(2).Value = txtAccountNo.Value
            params(3) = New SqlParameter("@ServiceType", SqlDbType.NVarChar, 255, "ServiceType")
            params(3).Value = txtServiceType.Value
            params(4) = New SqlParameter("@Supplier", SqlDbType.NVarChar, 255, "Supplier")
            params(4).Value = txtSupplier.Value
            params(5) = New SqlParameter("@Notes", SqlDbType.NVarChar, 1073741823, "Notes")
            params(5).Value = txtFuelNotes.Value
            params(6) = New SqlParameter("@DateEntered", SqlDbType.DateTime, 8, "DateEntered")
            params(6).Value = Format(Now, "yyyy/MM/dd HH:mm:ss")
            params(7) = New SqlParameter("@LastUpdated", SqlDbType.DateTime, 8, "LastUpdated")
            ' Each timestamp calls Now separately, so DateEntered and LastUpdated can differ if a
            ' second boundary falls between the calls.
            params(7).Value = Format(Now, "yyyy/MM/dd HH:mm:ss")
            params(8) = New SqlParameter("@OrganizationID", SqlDbType.UniqueIdentifier, 16, "OrganizationID")
            params(8).Value = _guidOrganizationID

            Dim strFields As String = "(CarRegoNo, FuelCardNo, AccountNo, ServiceType, Supplier, Notes, DateEntered, LastUpdated, OrganizationID)"
            Dim strValues As String = "(@CarRegoNo, @FuelCardNo, @AccountNo, @ServiceType, @Supplier, @Notes, @DateEntered, @LastUpdated, @OrganizationID)"

            strSQL = "Insert INTO tbl_OBTAFENFuelCard " & strFields & " Values " & strValues

            Dim result As Integer = SqlHelper.ExecuteNonQuery(strConnect, CommandType.Text, strSQL, params)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when a row matches all four keys. Only when CheckExists is False are the row's
    ''' values copied into the form, and a null column leaves its box as it was.
    ''' </summary>
    Public Function GetFuelCard(Optional ByVal CheckExists As Boolean = False) As Boolean


        GetFuelCard = False
        Dim params(2) As SqlParameter
        SetKeyParameters(params, 0)

        strSQL = "Select * From tbl_OBTAFENFuelCard " & _
                 " Where OrganizationID = '" & _guidOrganizationID.ToString & "'" & _
                 " And CarRegoNo = @CarRegoNo" & _
                 " And AccountNo = @AccountNo" & _
                 " And FuelCardNo = @FuelCardNo"

        Dim objFuelCard As SqlDataReader = SqlHelper.ExecuteReader(strConnect, CommandType.Text, strSQL, params)

        ' Only the first matching row is read, and any further rows with the same keys are
        ' ignored.
        If objFuelCard.Read = True Then
            GetFuelCard = True
            If CheckExists = False Then
                'FuelCardNo
                If IsDBNull(objFuelCard("FuelCardNo")) = False Then
                    txtFuelCardNo.Value = objFuelCard("FuelCardNo")
                    ' The key boxes become read-only once filled from an existing row, so a later
                    ' save updates that row rather than changing its keys.
                    txtFuelCardNo.Attributes("readonly") = True

                End If

                If IsDBNull(objFuelCard("AccountNo")) = False Then
                    txtAccountNo.Value = objFuelCard("AccountNo")
                    txtAccountNo.Attributes("readonly") = True
                End If

                If IsDBNull(objFuelCard("CarRegoNo")) = False Then
                    txtRegoNo.Value = objFuelCard("CarRegoNo")
                    txtRegoNo.Attributes("readonly") = True
                End If

                'ServiceType
                If IsDBNull(objFuelCard("ServiceType")) = False Then
                    txtServiceType.Value = objFuelCard("ServiceType")
                End If


                'Supplier
                If IsDBNull(objFuelCard("Supplier")) = False Then
                    txtSupplier.Value = objFuelCard("Supplier")
                End If

                'Notes
                If IsDBNull(objFuelCard("Notes")) = False Then
                    txtFuelNotes.Value = objFuelCard("Notes")
                End If

            End If
        End If
        ' The reader is closed whether or not a row was found.
        objFuelCard.Close()
        objFuelCard = Nothing

    End Function

#End Region



End Class
