' Declares a user control derived from velveRex.ModuleControl that holds region, connection
' string, contact and organization settings alongside a set of text inputs and two DataGrids. Its
' Page_Load, SaveControlData and LoadControlData bodies contain no statements, so the properties
' are only stored and no input or grid is filled or read.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports velveRex

Public Class CustomContact3
    Inherits velveRex.ModuleControl

    Protected WithEvents txtEcoLicense As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFuelNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtFuelCardNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAccountNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtRegoNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents dgPhones As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgFuelCard As System.Web.UI.WebControls.DataGrid
    Protected WithEvents txtSupplier As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtServiceType As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhoneNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCustomerNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMembershipID As System.Web.UI.HtmlControls.HtmlInputText

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ' Current Region
    Private _intRegion As Integer = 0
    ''' <summary>
    ''' All four properties are plain get/set wrappers over fields initialised to 0, an empty string
    ''' or Guid.Empty.
    ''' </summary>
    Public Property Region() As Integer
        Get
            Return (_intRegion)
        End Get
        Set(ByVal Value As Integer)
            _intRegion = Value
        End Set
    End Property

    ' Conection String
    Private _strConnect As String = ""
    Public Property ConnectionString() As String
        Get
            Return (_strConnect)
        End Get
        Set(ByVal Value As String)
            _strConnect = Value
        End Set
    End Property

    ' Contact ID
    Private _guidContactID As Guid = Guid.Empty
    Public Property ContactID() As Guid
        Get
            Return (_guidContactID)
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property

    ' Organization ID
    Private _guidOrganizationID As Guid = Guid.Empty
    Public Property OrganizationID() As Guid
        Get
            Return (_guidOrganizationID)
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property

    Dim strSQL As String = ""

    ''' <summary>
    ''' Handles Load but performs no work, so nothing is loaded even when ContactID has been set.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Calling this returns immediately; no input values are read or written.
    ''' </summary>
    Public Sub SaveControlData()

    End Sub

    ''' <summary>
    ''' Likewise returns without touching dgPhones, dgFuelCard or any of the text inputs.
    ''' </summary>
    Public Sub LoadControlData()

    End Sub

End Class
