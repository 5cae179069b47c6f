Option Compare Text
Option Strict Off

Imports Microsoft.VisualBasic.DateAndTime
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.velveRex.Library
Imports AlreRen.velveRex.Library.Workflow

''' <summary>
''' Lists, adds, edits and deletes the financial transactions of one contract. On first load it
''' takes the contract and an optional transaction from the query string, fills the edit form
''' through Get_TransactionDetails, and shows one page of the contract's transactions. On postback,
''' hidden fields set by client script choose save or delete; the form is then cleared and the grid
''' rebuilt at a page number shifted by hdnDir. Hidden fields carry the contract, transaction,
''' signed sort column, page count and direction between requests. The account and tax code lists
''' are reloaded on every request, and objTransactionDetails decides which entry is preselected.
''' </summary>
Public Class Transaction
    Inherits System.Web.UI.Page
#Region "Declarations"

    ''' <summary>
    ''' Field initialisers run in declaration order, so this settings object must exist before
    ''' strConnect and intCRMPageSize read from it below.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    Dim strConnect As String = oVelveRexGlobalSettings.ConnectionString
    Dim strSQL As String
    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oVelveRexGlobalSettings.CRMPageSize
    ''' <summary>
    ''' One-based page shown in the grid; on postback it becomes the posted txtPageNum plus
    ''' intDirection, then is clamped to 1..intMaxPages.
    ''' </summary>
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Signed page step read from hdnDir; Page_Load writes "0" back to hdnDir at the end, so a
    ''' postback without navigation keeps the current page.
    ''' </summary>
    Dim intDirection As Integer
    ''' <summary>
    ''' Declared without a type, so member access such as UserID in Save_TransactionDetails is
    ''' late-bound under Option Strict Off.
    ''' </summary>
    Dim objUserDetails
    ''' <summary>
    ''' Holds the transaction being edited and the current code selections; Clear_Details sets it to
    ''' Nothing, which makes the code-list setup skip preselection.
    ''' </summary>
    Dim objTransactionDetails As New ContractFinancialDetails
    Dim objDateFormat As New DateFormatTools

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oSecurityCheck As New SecurityCheck
        Dim intSortBy As Integer
        'Put user code to initialize the page here

        If oSecurityCheck.RunCheck(objUserDetails) = False Then
            ' Response.Redirect with only a URL ends the response, so nothing below runs for a
            ' denied user.
            Response.Redirect("Denied.aspx?ErrorID=1001")
        End If

        intSortBy = 1

        'Check the Page size is an acceptable number, 1 <= n <= 200
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If

        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        ' Region must be set before any DisplayFormat or CorrectFormat call in this request.
        objDateFormat.Region = oVelveRexGlobalSettings.Region

        If Page.IsPostBack = False Then

            ' Only numeric query values are copied; otherwise the hidden field keeps whatever
            ' value the markup gives it.
            If IsNumeric(Request.QueryString("ContractID")) = True Then
                hdnContractID.Value = Request.QueryString("ContractID")
            End If

            If IsNumeric(Request.QueryString("TransactionID")) = True Then
                hdnTransactionID.Value = Request.QueryString("TransactionID")
                ' Get_TransactionDetails can overwrite hdnContractID with the contract stored on
                ' the transaction.
                Get_TransactionDetails()

            Else

                'This is a new transaction, therefore no Transaction ID
                'exists in the URL.

                txtTransDate.Value = objDateFormat.DisplayFormat(Now)

                'This transaction does not exist yet, therefore we
                'are not allowed to delete it
                btnDelete.Visible = False

            End If


            If IsNumeric(Request.QueryString("SortBy")) = True Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If

            ' Without a sort value, sorting starts on column 1 (Name) ascending.
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

            Show_Transactions_ByPage(intSortBy)

        Else

            ' Save wins over delete. Both are followed by Clear_Details, which empties hdnSave and
            ' hdnDelete so a later postback does not repeat the action.
            If hdnSave.Value = "1" Then
                Save_TransactionDetails()
                Clear_Details()
            Else
                If hdnDelete.Value = "1" Then
                    Delete_Transaction()
                    Clear_Details()
                Else
                    ' On a plain postback, such as paging or sorting, the posted dropdown choices
                    ' are kept in objTransactionDetails so the lists reloaded at the end of
                    ' Page_Load reselect them.
                    objTransactionDetails.AccountCodeID = selAccountCode.Items.Item(selAccountCode.SelectedIndex).Value
                    objTransactionDetails.TaxCodeID = selTaxCode.Items.Item(selTaxCode.SelectedIndex).Value
                End If
            End If
            ' hdnSortBy holds the signed value written by Show_Transactions_ByPage on the previous
            ' request.
            intSortBy = CInt(hdnSortBy.Value)

            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(txtPageNum.Value) = True Then
                intPageNum = CInt(txtPageNum.Value)
            End If

            If IsNumeric(hdnDir.Value) = True Then
                intDirection = CInt(hdnDir.Value)
            End If

            ' With page 3 and direction -1 the result is 2. Page 1 with -1 gives 0, raised to 1.
            ' Page 5 with a maximum of 4 drops to 4.
            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then intPageNum = 1

            If intPageNum > intMaxPages Then intPageNum = intMaxPages


            Show_Transactions_ByPage(intSortBy)

        End If

        ' Both lists are cleared and refilled every request, after any save or delete, so
        ' preselection reflects the current objTransactionDetails.
        Setup_AccountCodes()
        Setup_TaxCodes()

        'Pop Counter Fields
        lblPageNum.Text = intPageNum.ToString

        'We use this calculation to make sure intMaxPages is always accurate.
        'sometimes When records get deleted, intMaxPages looses count and
        'page number gets screwey.
        intMaxPages = Math.Ceiling(CDbl(intTotalRecords / intCRMPageSize))

        ' An empty result still reports one page, so the clamp on the next postback never yields
        ' page 0.
        If intTotalRecords = 0 Then
            intMaxPages = 1
        End If

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        hdnDir.Value = "0"

        ' Binds data expressions on the page and its child controls after every label and field
        ' above has its final value.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Loads the transaction named by hdnTransactionID. On success it fills the form and shows
    ''' Delete; otherwise Delete stays hidden.
    ''' </summary>
    Sub Get_TransactionDetails()

        objTransactionDetails.ConnectionString = strConnect
        objTransactionDetails.TransactionID = hdnTransactionID.Value

        If objTransactionDetails.Get_ContractFinancials = True Then
            btnDelete.Visible = True
            hdnContractID.Value = objTransactionDetails.ContractID
            txtTransName.Value = objTransactionDetails.TransactionName
            txtTransDescription.Text = objTransactionDetails.Description
            txtCredit.Value = FormatCurrency(objTransactionDetails.Credit)
            txtDebit.Value = FormatCurrency(objTransactionDetails.Debit)
            txtTransNotes.Text = objTransactionDetails.Notes
            ' A year-1 date is the default DateTime and is treated as no stored date, leaving the
            ' date field as it is.
            If Format(objTransactionDetails.TransactionDate, "yyyy-MM-dd") = "0001-01-01" Then
            Else
                txtTransDate.Value = objDateFormat.DisplayFormat(objTransactionDetails.TransactionDate)
            End If
            txtHours.Value = objTransactionDetails.Hours

        Else
            btnDelete.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reuses the transaction ID in hdnTransactionID, or allocates one through
    ''' Get_Next_TransactionID when the field is empty, non-numeric or 0. It then copies the form
    ''' into objTransactionDetails and writes it with Set_ContractFinancials.
    ''' </summary>
    Sub Save_TransactionDetails()


        objTransactionDetails.ConnectionString = strConnect

        If IsNumeric(hdnTransactionID.Value) = True Then
            If CInt(hdnTransactionID.Value) = 0 Then
                hdnTransactionID.Value = objTransactionDetails.Get_Next_TransactionID()
            End If
        Else
            hdnTransactionID.Value = objTransactionDetails.Get_Next_TransactionID()
        End If

        objTransactionDetails.TransactionID = hdnTransactionID.Value
        objTransactionDetails.ContractID = hdnContractID.Value

        ' The current user is recorded as both creator and last updater on every save.
        objTransactionDetails.CreatedBy = objUserDetails.UserID
        objTransactionDetails.LastUpdatedBy = objUserDetails.UserID


        objTransactionDetails.TransactionName = txtTransName.Value
        objTransactionDetails.Description = txtTransDescription.Text
        objTransactionDetails.AccountCodeID = selAccountCode.Items.Item(selAccountCode.SelectedIndex).Value

        If txtCredit.Value <> "" Then
            ' Strips currency symbols and separators before implicit conversion, so "$1,234.50"
            ' becomes "1234.50". An empty box leaves the property unchanged.
            objTransactionDetails.Credit = Replace(Replace(txtCredit.Value, "$", ""), ",", "")
        End If
        If txtDebit.Value <> "" Then
            objTransactionDetails.Debit = Replace(Replace(txtDebit.Value, "$", ""), ",", "")
        End If

        objTransactionDetails.TaxCodeID = selTaxCode.Items.Item(selTaxCode.SelectedIndex).Value
        objTransactionDetails.Notes = txtTransNotes.Text

        If txtTransDate.Value <> "" Then
            ' CorrectFormat is used with the same Region that Page_Load set for DisplayFormat.
            objTransactionDetails.TransactionDate = objDateFormat.CorrectFormat(txtTransDate.Value)
        End If

        If txtHours.Value <> "" Then
            objTransactionDetails.Hours = CDbl(txtHours.Value)
        End If

        objTransactionDetails.Set_ContractFinancials()
    End Sub

    ''' <summary>
    ''' Removes the row matching hdnTransactionID using a parameterised command.
    ''' </summary>
    Sub Delete_Transaction()

        Dim iRowsAffected As Integer

        strSQL = "DELETE FROM tbl_VCRMContractFinancials WHERE TransactionID = @TransactionID"

        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oDatabase.GetSqlStringCommand(strSQL)
        oDatabase.AddInParameter(oCommand, "TransactionID", SqlDbType.Int, hdnTransactionID.Value)
        iRowsAffected = oDatabase.ExecuteNonQuery(oCommand)

    End Sub

    ''' <summary>
    ''' Resets the form to a blank new transaction with today's date and hides Delete.
    ''' </summary>
    Sub Clear_Details()

        objDateFormat.Region = oVelveRexGlobalSettings.Region

        ' The page object is rebuilt on each request, so a fresh instance exists on the next
        ' postback.
        objTransactionDetails = Nothing

        hdnTransactionID.Value = ""
        txtTransName.Value = ""
        txtTransDescription.Text = ""
        txtCredit.Value = ""
        txtDebit.Value = ""
        txtTransNotes.Text = ""
        txtTransDate.Value = objDateFormat.DisplayFormat(Now)
        txtHours.Value = ""

        hdnSave.Value = ""
        hdnDelete.Value = ""

        btnDelete.Visible = False
    End Sub

    ''' <summary>
    ''' Loads every account code into the dropdown and preselects the one matching
    ''' objTransactionDetails.AccountCodeID when that object exists.
    ''' </summary>
    Sub Setup_AccountCodes()

        Dim oDataReader As SqlDataReader
        Dim intCounter As Integer
        selAccountCode.Items.Clear()

        strSQL = "SELECT AccountCodeID, AccountCode From tbl_VCRMAccountCodes "


        Dim oDatabase As New SqlDatabase(strConnect)
        oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        ' Get all of the Account Codes
        intCounter = 0
        While oDataReader.Read
            selAccountCode.Items.Add(New ListItem(oDataReader.Item("AccountCode"), (oDataReader.Item("AccountCodeID"))))
            If IsNothing(objTransactionDetails) = False Then
                If objTransactionDetails.AccountCodeID = CInt(oDataReader.Item("AccountCodeID")) Then
                    ' intCounter is the index of the item just added. The placeholder is inserted
                    ' only after the loop, and the Selected flag stays on its ListItem when
                    ' indexes shift.
                    selAccountCode.Items(intCounter).Selected = True
                End If
            End If
            intCounter = intCounter + 1
        End While

        oDataReader.Close()
        oDataReader = Nothing
        oDatabase = Nothing

        ' The "0" placeholder goes at index 0, after selection has been applied.
        selAccountCode.Items.Insert(0, New ListItem("{ Select Below }", "0"))

    End Sub

    ''' <summary>
    ''' Same pattern as Setup_AccountCodes, applied to tax codes and TaxCodeID.
    ''' </summary>
    Sub Setup_TaxCodes()

        Dim oDataReader As SqlDataReader
        Dim intCounter As Integer
        selTaxCode.Items.Clear()

        strSQL = "SELECT TaxCodeID, TaxCode From tbl_VCRMTaxCodes "


        Dim oDatabase As New SqlDatabase(strConnect)
        oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        ' Get all of the Tax Codes
        intCounter = 0
        While oDataReader.Read
            selTaxCode.Items.Add(New ListItem(oDataReader.Item("TaxCode"), (oDataReader.Item("TaxCodeID"))))
            If IsNothing(objTransactionDetails) = False Then
                If objTransactionDetails.TaxCodeID = CInt(oDataReader.Item("TaxCodeID")) Then
                    selTaxCode.Items(intCounter).Selected = True
                End If
            End If
            intCounter = intCounter + 1
        End While

        oDataReader.Close()
        oDataReader = Nothing
        oDatabase = Nothing

        selTaxCode.Items.Insert(0, New ListItem("{ Select Below }", "0"))

    End Sub

    ''' <summary>
    ''' The sign of SortBy gives the order (negative means descending) and its magnitude gives the
    ''' column, 1..5. For example, -3 sends SortBy 3 and SortOrder -1, and the Credit header gets
    ''' the descending image.
    ''' </summary>
    Sub Show_Transactions_ByPage(ByVal SortBy As Integer)
        Dim oDataset As DataSet
        Dim strReSortCriteria1(5)
        Dim strSortCriteria1(5)
        Dim strSortCriteria2(5)
        Dim intSortCriteria
        Dim intCount As Integer
        Dim objTempColumn As DataGridColumn
        Dim strReqCriteria As String = ""

        ' CLng converts the contract value to a number before it is concatenated into the criteria
        ' text. A non-numeric hidden value throws here.
        strReqCriteria = "WHERE " & _
                         "ContractID = " & CLng(hdnContractID.Value)

        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_Get_ContractFinancials_By_Page")

        ' Add the Input Parameters
        oDatabase.AddInParameter(oCommand, "ReqCriteria", SqlDbType.NVarChar, strReqCriteria)
        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' The signed value is stored so the next postback sorts the same way.
        hdnSortBy.Value = SortBy

        ' A SortBy of 0 counts as descending, and no header matches column 0.
        If SortBy < 1 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, -1)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intCRMPageSize)

        ' Add the Output Parameters
        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        ' Retrieve the Dataset from SQLServer
        oDataset = oDatabase.ExecuteDataSet(oCommand)

        'Get the values for the Output Parameters
        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        ' Build a DataView based on the Transactions DataTable
        dgTransactions.DataSource = oDataset.Tables(0).DefaultView

        ' Bind the DataGrid to the data and display it
        dgTransactions.DataBind()


        ' Reset the page number when there are no records
        If intTotalRecords = 0 Then
            ' The reset happens after the query has already used intPageNum. Page_Load later
            ' clamps and displays the value.
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        ' Display the header with the sort column highlighted and in the sort order
        For intSortCriteria = 1 To 5
            If intSortCriteria = Math.Abs(SortBy) Then
                ' The active header links to the negated value, so clicking it again toggles the
                ' order; for example 2 becomes -2.
                strSortCriteria1(intSortCriteria) = SortBy * -1

                If SortBy < 1 Then
                    strSortCriteria2(intSortCriteria) = "<img src=""images/descending.gif"">"
                Else
                    strSortCriteria2(intSortCriteria) = "<img src=""images/ascending.gif"">"
                End If
            Else
                strSortCriteria1(intSortCriteria) = intSortCriteria
                strSortCriteria2(intSortCriteria) = ""
            End If
        Next

        strReSortCriteria1(1) = "Name"
        strReSortCriteria1(2) = "Account Code"
        strReSortCriteria1(3) = "Credit"
        strReSortCriteria1(4) = "Debit"
        strReSortCriteria1(5) = "Date"

        For intCount = 1 To 5
            ' Grid columns 0..4 map to sort criteria 1..5, so the grid needs at least five
            ' columns.
            objTempColumn = dgTransactions.Columns(intCount - 1)
            objTempColumn.HeaderText = ("<a " & _
                                         " href=""javascript:CmdSort(" & strSortCriteria1(intCount) & ");"" style=""text-decoration:none""" & _
                                         "title=""Click to sort"">" & _
                                         strReSortCriteria1(intCount) & "</a>&nbsp;" & strSortCriteria2(intCount))
        Next

    End Sub

    ''' <summary>
    ''' Formats each data row as it binds, and attaches client click handlers for selection and
    ''' editing.
    ''' </summary>
    Sub Bound_Transactions(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' Only process Item's or Alternating Items
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim objDataRowView As DataRowView
            Dim objLabel As Label
            Dim objLabel1 As Label
            Dim objLabel2 As Label

            objDataRowView = CType(objArgs.Item.DataItem, DataRowView)

            objLabel = objArgs.Item.FindControl("lblCredit")
            objLabel1 = objArgs.Item.FindControl("lblDebit")
            objLabel2 = objArgs.Item.FindControl("lblDate")

            objArgs.Item.Attributes("style") = "cursor:default;"
            objArgs.Item.Attributes("title") = "Double Click To Edit Transaction"

            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"

            ' The row's TransactionID is embedded in the double-click script that opens the
            ' transaction for editing.
            objArgs.Item.Attributes("ondblclick") = "CmdEditTransaction(" & objDataRowView.Item("TransactionID").ToString & ");"

            objLabel.Text = FormatCurrency(objDataRowView.Item("Credit"))
            objLabel1.Text = FormatCurrency(objDataRowView.Item("Debit"))
            ' The stored date is shown in the same Region format that the edit form uses.
            objLabel2.Text = objDateFormat.DisplayFormat(CDate(objDataRowView.Item("TransactionDate")))

        End If
    End Sub

End Class
