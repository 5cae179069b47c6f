' Lets an administrator list, edit, add and delete the rows of one lookup table, whose shape is
' described by a row in tbl_VCRMSystemTables chosen by id. Page_Load takes that id from the query
' string on first load and keeps it in a hidden field for postbacks. LoadTableProperties must run
' on every request before any grid handler, because it fills the table name, key column, value
' column and add/delete flags that every SQL statement is built from. BindDataGrid shows key and
' value as RecordID and RecordValue, and each edit, cancel, update, delete or add handler changes
' the data or the edit row and then rebinds.
Option Compare Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.CRMControls

Public Class TableEditRecordList
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Declarations "

    Private strSQL As String = ""

    Private oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings
    Private strConnect As String = oVelveRexGlobalSettings.ConnectionString

    ''' <summary>
    ''' RecID of the metadata row in tbl_VCRMSystemTables; 0 means no table was chosen.
    ''' </summary>
    Private intSysTableID As Integer = 0
    Private strTableName As String = ""
    Private strTableID As String = ""
    Private strFieldName As String = ""
    Private intLength As Integer = 0
    Private blnIsIdentity As Boolean = False
    ''' <summary>
    ''' The CanAdd and CanDelete flags start as True and stay True when the metadata column is NULL.
    ''' </summary>
    Private blnCanAdd As Boolean = True
    Private blnCanDelete As Boolean = True
    ''' <summary>
    ''' Gate checked by every method that touches the edited table; set only when the metadata row
    ''' is found.
    ''' </summary>
    Private blnValidTable As Boolean = False

#End Region

#Region " Page Load "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oSecurityCheck As New SecurityCheck
        Dim objUserDetails As Object = Nothing
        If Not oSecurityCheck.RunCheck(objUserDetails) Then
            Response.Redirect("denied.aspx?ErrorID=1001")
        ElseIf Not oSecurityCheck.IsAdministrator Then
            Response.Redirect("denied.aspx")
        End If

        ' A missing or non-numeric systableid leaves this at 0, and that 0 is what gets stored in
        ' the hidden field.
        intSysTableID = 0

        If Me.Page.IsPostBack = False Then

            If IsNumeric(Request.QueryString("systableid")) = True Then
                intSysTableID = CType(Request.QueryString("systableid"), Integer)
            End If

            ' Page fields are rebuilt on every request, so the hidden field is what carries the
            ' chosen table id into postbacks.
            hdnSysTableID.Value = intSysTableID.ToString

            LoadTableProperties()
            BindDataGrid()

        Else
            ' Postbacks reload only the table properties; the grid event handlers that run after
            ' Page_Load rebind the grid themselves.
            If IsNumeric(hdnSysTableID.Value) = True Then
                intSysTableID = CType(hdnSysTableID.Value, Integer)
            End If
            LoadTableProperties()

        End If


    End Sub

#End Region

#Region " Data Grid Functions "

    Public Sub BindDataGrid()

        If blnValidTable = True Then

            Dim sgbDatabase As New SQLDatabase(strConnect)
            Dim ds As New DataSet

            ' For example, TableName tbl_X, TableID XID and FieldName Name give "Select XID AS
            ' RecordID, Name AS RecordValue FROM tbl_X ORDER BY Name".
            strSQL = "Select " & strTableID & " AS RecordID, " & _
                strFieldName & " AS RecordValue FROM " & _
                strTableName & " ORDER BY " & strFieldName

            ds = sgbDatabase.ExecuteDataSet(CommandType.Text, strSQL)

            dgTableRecords.DataSource = ds.Tables(0).DefaultView

            If blnCanAdd = False Then
                btnAdd.Enabled = False
            Else
                btnAdd.Enabled = True
            End If

            If blnCanDelete = False Then
                ' The fourth grid column is the one shown or hidden by the CanDelete flag.
                dgTableRecords.Columns(3).Visible = False
            Else
                dgTableRecords.Columns(3).Visible = True
            End If

            dgTableRecords.DataBind()

            ds.Dispose()
            ds = Nothing
            sgbDatabase = Nothing

        End If

    End Sub

    Public Sub DoItemEdit(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)
        'Set the control so that the grid will show the edit line 
        dgTableRecords.EditItemIndex = objArgs.Item.ItemIndex
        BindDataGrid()
    End Sub

    Public Sub DoItemCancel(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)
        'Same as Edit except set to a negative value
        dgTableRecords.EditItemIndex = -1
        BindDataGrid()
    End Sub

    Public Sub DoItemUpdate(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)

        Dim strSQL As String = ""
        Dim intResults As Integer = 0

        Dim txtListItem As TextBox


        If blnValidTable = True Then

            'Get the value entered and update the database, here...

            Dim sgbDatabase As SQLDatabase
            Dim cmdUpdate As System.Data.Common.DbCommand

            ' Reads the value typed into the row's edit template textbox.
            txtListItem = objArgs.Item.FindControl("txtListItem")

            strSQL = "UPDATE " & strTableName & " SET " & _
                strFieldName & " = @RecordValue " & _
                "WHERE " & strTableID & " = @RecordID"

            sgbDatabase = New SQLDatabase(strConnect)
            cmdUpdate = sgbDatabase.GetSqlStringCommand(strSQL)
            cmdUpdate.Parameters.Add(New SqlParameter("@RecordValue", txtListItem.Text))
            ' The row key comes from the grid's DataKeys at the index of the clicked item.
            cmdUpdate.Parameters.Add(New SqlParameter("@RecordID", dgTableRecords.DataKeys(objArgs.Item.ItemIndex)))
            intResults = sgbDatabase.ExecuteNonQuery(cmdUpdate)
            sgbDatabase = Nothing

        End If


        'Turns off the edit mode for the grid item
        dgTableRecords.EditItemIndex = -1
        ' Leaves edit mode and rebinds whether or not the update ran.
        BindDataGrid()

    End Sub

    Public Sub DoItemDelete(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)

        Dim strSQL As String = ""
        Dim intResults As Integer = 0

        ' CanDelete is checked again here, so a delete is refused even if the delete column were
        ' shown.
        If blnValidTable = True And blnCanDelete = True Then

            'Get the value entered and update the database, here...

            Dim sgbDatabase As SQLDatabase
            Dim cmdDelete As System.Data.Common.DbCommand

            strSQL = "DELETE FROM " & strTableName & " WHERE " & strTableID & " = @RecordID"

            sgbDatabase = New SQLDatabase(strConnect)
            cmdDelete = sgbDatabase.GetSqlStringCommand(strSQL)
            cmdDelete.Parameters.Add(New SqlParameter("@RecordID", dgTableRecords.DataKeys(objArgs.Item.ItemIndex)))
            intResults = sgbDatabase.ExecuteNonQuery(cmdDelete)
            sgbDatabase = Nothing

        End If

        'Turns off the edit mode for the grid item
        dgTableRecords.EditItemIndex = -1
        BindDataGrid()

    End Sub

    Public Sub btnAdd_OnClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        Dim strSQL As String = ""
        Dim intResults As Integer = 0

        ' An empty new value skips the insert but still clears the box and rebinds below.
        If blnValidTable = True And blnCanAdd = True AndAlso txtNewListItem.Value <> "" Then

            Dim sgbDatabase As SQLDatabase
            Dim cmdInsert As System.Data.Common.DbCommand


            ' Only the value column is written, so the table must fill its key column itself.
            strSQL = "INSERT INTO " & strTableName & " (" & _
                strFieldName & ") VALUES (@RecordValue)"

            sgbDatabase = New SQLDatabase(strConnect)
            cmdInsert = sgbDatabase.GetSqlStringCommand(strSQL)
            cmdInsert.Parameters.Add(New SqlParameter("@RecordValue", txtNewListItem.Value))
            intResults = sgbDatabase.ExecuteNonQuery(cmdInsert)
            sgbDatabase = Nothing

        End If

        ' The box is cleared and edit mode is dropped after every click, including skipped
        ' inserts.
        txtNewListItem.Value = ""
        dgTableRecords.EditItemIndex = -1

        BindDataGrid()

    End Sub

#End Region

#Region " Table Loader Functions "

    Public Sub LoadTableProperties()

        ' Reset first so that a missing metadata row leaves the page unable to touch any table.
        blnValidTable = False

        Dim sgbDatabase As New SQLDatabase(strConnect)
        Dim dr As SqlDataReader
        
        strSQL = "SELECT TableName, TableID, FieldName, Length, IsIdentity, CanAdd, CanDelete " & _
            "FROM tbl_VCRMSystemTables WHERE RecID = " & intSysTableID.ToString

        dr = sgbDatabase.ExecuteReader(CommandType.Text, strSQL)

        ' Only the first matching row is read; no row leaves blnValidTable False and the other
        ' fields at their defaults.
        If dr.Read() = True Then

            'process in order
            blnValidTable = True

            ' A NULL column keeps that field's value from its declaration.
            If IsDBNull(dr.Item("TableName")) = False Then strTableName = CType(dr.Item("TableName"), String)
            If IsDBNull(dr.Item("TableID")) = False Then strTableID = CType(dr.Item("TableID"), String)
            If IsDBNull(dr.Item("FieldName")) = False Then strFieldName = CType(dr.Item("FieldName"), String)
            If IsDBNull(dr.Item("Length")) = False Then intLength = CType(dr.Item("Length"), Integer)
            If IsDBNull(dr.Item("IsIdentity")) = False Then blnIsIdentity = CType(dr.Item("IsIdentity"), Boolean)
            If IsDBNull(dr.Item("CanAdd")) = False Then blnCanAdd = CType(dr.Item("CanAdd"), Boolean)
            If IsDBNull(dr.Item("CanDelete")) = False Then blnCanDelete = CType(dr.Item("CanDelete"), Boolean)

        End If

        ' The reader is closed on this path; an exception thrown while reading would skip this.
        dr.Close()
        dr = Nothing

        sgbDatabase = Nothing


    End Sub

#End Region

End Class
