Option Explicit On
Option Strict On

''' <summary>
''' User control that maps HTML inputs and two DataGrids from its markup to server fields, and
''' exposes four properties that only store what a host page assigns.
''' </summary>
Public Class CustomOrganization3
    Inherits ModuleControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' ASP.NET binds each Protected WithEvents field to the markup element whose runat="server" id
    ''' matches its name, so renaming only one side leaves the field Nothing at run time.
    ''' </summary>
    Protected WithEvents txtMembershipID As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFuelNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtFuelCardNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAccountNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtRegoNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSupplier As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtServiceType As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhoneNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCustomerNo As System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' Both DataGrids are bound by id the same way; nothing in this class sets their DataSource or
    ''' calls DataBind.
    ''' </summary>
    Protected WithEvents dgFuelCard As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgPhones As System.Web.UI.WebControls.DataGrid

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs on Init, before Load; InitializeComponent has no body, so no event wiring happens here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Local Variables"
    ''' <summary>
    ''' Backing fields for the public properties: the two IDs hold Guid.Empty and the region holds 0
    ''' until a caller assigns them.
    ''' </summary>
    Private _strConnect As String = ""
    Private _guidContactID As Guid = Guid.Empty
    Private _guidOrganizationID As Guid = Guid.Empty
    Private _intRegion As Integer

    Private strSQL As String = ""

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Plain pass-through properties: setters store the value unchanged with no validation, so
    ''' whatever a host assigns, Nothing included for ConnectionString, is returned as is.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _strConnect
        End Get
        Set(ByVal Value As String)
            _strConnect = Value
        End Set
    End Property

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
    ''' Declared outside the designer region but bound by id exactly like the inputs above.
    ''' </summary>
    Protected WithEvents txtEcoLicense As System.Web.UI.HtmlControls.HtmlInputText

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub SaveControlData()

    End Sub

    Public Sub LoadControlData()

    End Sub

End Class
