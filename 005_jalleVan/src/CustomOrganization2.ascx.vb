' Shows one organization's phone deals and fuel cards in two data grids and hooks each grid row to
' client-side script for selecting and editing. Page_Load runs both queries only when
' OrganizationID has been set, and then data-binds the page in every case. Each Display method
' runs a parameterized query through SqlHelper using ConnectionString, binds its grid, and then
' turns the first column header into an add-new link. The Bind handlers take per-item grid events
' and add click and double-click script to each data row. Row values reach that script only after
' escaping by JsStringLiteral.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.ApplicationBlocks.Data
Imports Microsoft.ApplicationBlocks.Data.SqlHelperParameterCache
Imports System.Data.SqlClient
Imports velveRex
Imports velveRex.Components


Public Class CustomOrganization2
Inherits ModuleControl

#Region " Web Form Designer Generated Code "

'This call is required by the Web Form Designer.
<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

End Sub


'NOTE: The following placeholder declaration is required by the Web Form Designer.
'Do not delete or move it.
Private designerPlaceholderDeclaration As System.Object


Protected WithEvents txtEcoLicense As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtMembershipID As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtFuelNotes As System.Web.UI.HtmlControls.HtmlTextArea
Protected WithEvents txtFuelCardNo As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtAccountNo As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtRegoNo As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtSupplier As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtServiceType As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtPhoneNo As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents txtCustomerNo As System.Web.UI.HtmlControls.HtmlInputText
Protected WithEvents dgFuelCard As System.Web.UI.WebControls.DataGrid
Protected WithEvents dgPhones As System.Web.UI.WebControls.DataGrid


#End Region

Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
'CODEGEN: This method call is required by the Web Form Designer
'Do not modify it using the code editor.
InitializeComponent()
End Sub

#Region " Property Procedures "

''' <summary>
''' Starts empty, so it must be assigned before Page_Load runs, because both queries pass it
''' straight to SqlHelper.
''' </summary>
Private _strConnect As String = ""
Public Property ConnectionString() As String
    Get
        Return _strConnect
    End Get
    Set(ByVal Value As String)
        _strConnect = Value
    End Set
End Property

Private _guidContactID As Guid = Guid.Empty
Private _guidOrganizationID As Guid = Guid.Empty
Private _intRegion As Integer


Public Property Region() As Integer
    Get
        Return _intRegion
    End Get
    Set(ByVal Value As Integer)
        _intRegion = Value
    End Set
End Property
Public Property ContactID() As Guid
Get
Return _guidContactID
End Get
Set(ByVal Value As Guid)
_guidContactID = Value
End Set
End Property

Public Property OrganizationID() As Guid
Get
Return _guidOrganizationID
End Get
Set(ByVal Value As Guid)
_guidOrganizationID = Value
End Set
End Property


#End Region

''' <summary>
''' Both Display methods share this field, but each overwrites it before use, so they can run in
''' either order.
''' </summary>
Private strSQL As String = ""

Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Guid.Empty means no organization is chosen, so both queries are skipped and the grids stay
    ' unbound.
    If Not _guidOrganizationID.Equals(Guid.Empty) Then
        LoadControlData()
    End If

    ' This runs on every load, even when no organization was set.
    Page.DataBind()
End Sub

Public Sub LoadControlData()
    DisplayPhoneGrid()
    DisplayFuelCard()
End Sub

Public Sub DisplayPhoneGrid()
    strSQL = "Select PhoneNo, CustomerNo From tbl_OBTAFENPhoneDeals " & _
             "Where ParentID = @ParentID"

    ' Only the first result table is read, since the query returns a single result set.
    Dim dtsPhones As DataSet = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strSQL, New SqlParameter("@ParentID", _guidOrganizationID))
    dgPhones.DataSource = dtsPhones.Tables(0).DefaultView
    dgPhones.DataBind()

    ' This is set after DataBind and holds raw HTML. The empty argument to CmdShowPhoneInfo is the
    ' add-new case named by the link title.
    dgPhones.Columns(0).HeaderText = "<a href=""javascript:CmdShowPhoneInfo('');"" title=""click to add new record""><img src=""images/doc2.gif"" align=""absmiddle"" hspace=""0"" vspace=""0"" border=""0""></a>"
End Sub

Public Sub BindContactPhones(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
    ' Header, footer and pager items are skipped, so DataItem is a row view only in this branch.
    If objArgs.Item.ItemType = ListItemType.AlternatingItem _
        Or objArgs.Item.ItemType = ListItemType.Item Then

        Dim drvTemp As DataRowView = objArgs.Item.DataItem
        objArgs.Item.Attributes("style") = "cursor:default;"
        objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
        objArgs.Item.Attributes("title") = "Double Click To Edit Phone Account"
        ' PhoneNo is escaped before it is put inside the single-quoted script argument.
        objArgs.Item.Attributes("ondblclick") = "CmdShowPhoneInfo('" & JsStringLiteral(drvTemp("PhoneNo")) & "');"
    End If
End Sub

Public Sub DisplayFuelCard()
    strSQL = "Select CarRegoNo, Supplier, ServiceType, AccountNo, FuelCardNo From tbl_OBTAFENFuelCard " & _
             "Where OrganizationID = @OrganizationID"

    Dim dtsFuelCard As DataSet = SqlHelper.ExecuteDataset(_strConnect, CommandType.Text, strSQL, New SqlParameter("@OrganizationID", _guidOrganizationID))
    dgFuelCard.DataSource = dtsFuelCard.Tables(0).DefaultView
    dgFuelCard.DataBind()

    dgFuelCard.Columns(0).HeaderText = "<a href=""javascript:CmdShowFuelCard('');"" title=""click to add new record""><img src=""images/doc2.gif"" align=""absmiddle"" hspace=""0"" vspace=""0"" border=""0""></a>"
End Sub
Public Sub BindFuelCards(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
If objArgs.Item.ItemType = ListItemType.AlternatingItem _
Or objArgs.Item.ItemType = ListItemType.Item Then

Dim drvTemp As DataRowView = objArgs.Item.DataItem

objArgs.Item.Attributes("style") = "cursor:default;"
objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
        objArgs.Item.Attributes("title") = "double click to edit fuel card"
        ' The three values go to CmdShowFuelCard in this order, CarRegoNo, AccountNo then
        ' FuelCardNo, and each is escaped on its own.
        objArgs.Item.Attributes("ondblclick") = "CmdShowFuelCard('" & JsStringLiteral(drvTemp("CarRegoNo")) & "', '" & JsStringLiteral(drvTemp("AccountNo")) & "', '" & JsStringLiteral(drvTemp("FuelCardNo")) & "');"
    End If
End Sub

Private Function JsStringLiteral(ByVal value As Object) As String
    Dim strValue As String = Convert.ToString(value)
    Dim sbResult As New System.Text.StringBuilder(strValue.Length)
    For Each chrItem As Char In strValue
        If Char.IsLetterOrDigit(chrItem) OrElse chrItem = " "c Then
            sbResult.Append(chrItem)
        Else
            sbResult.Append("\u")
            ' AscW gives the UTF-16 code unit and "x4" pads it to four hex digits, so "-" (45)
            ' becomes "002d". Surrogate halves are escaped one at a time.
            sbResult.Append(AscW(chrItem).ToString("x4"))
        End If
    Next
    Return sbResult.ToString()
End Function

End Class
