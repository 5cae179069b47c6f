Imports System.Web.UI

Public Class ViewErrorReport
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Public fields, filled only on a first load that finds a stored report; otherwise they are
    ''' still Nothing when Page.DataBind runs.
    ''' </summary>
    Public strIPAddress, strServerURL, strBrowserInfo, strOperatingSystem, strErrorMessage, strErrorSource, strException, strSTrace, strDateCreated As String
    Dim strErrorPage, strApplicationName, strApplicationVersion, strProductName, strCompanyName, strCopyRight As String
    Protected WithEvents lblReport As System.Web.UI.WebControls.Label
    Public objAssemblyInfo As New ProjectInfo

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Not Page.IsPostBack Then
            '*************** Read back error details from Application variable ***************

            Dim strTimeStamp As String = Request.QueryString("ReportID")
            Dim objTable As New Hashtable

            ' Error reports are kept in application state as a Hashtable keyed by the ReportID
            ' query value, shared by all requests.
            objTable = CType(Application("System_Errors"), Hashtable)
            Dim objData As New EventLog
            ' A missing table, a missing ReportID or an unknown key each leave objData as Nothing;
            ' looking up an absent key in a Hashtable returns Nothing rather than throwing.
            If Not objTable Is Nothing AndAlso Not strTimeStamp Is Nothing Then objData = CType(objTable(strTimeStamp), EventLog) Else objData = Nothing
            ' With no report, the page still binds and returns, leaving lblReport and every field
            ' empty.
            If objData Is Nothing Then
                Me.Page.DataBind()
                Return
            End If

            ' Copies the stored report into the page's fields. Each value is HTML-encoded when
            ' written into lblReport, so markup characters in stored values are shown as text.
            strDateCreated = objData.DateRecorded
            strCompanyName = objData.CompanyName
            strCopyRight = objData.CopyRight
            strApplicationName = objData.ApplicationName
            strApplicationVersion = objData.ApplicationVersion
            strProductName = objData.ProductName
            strErrorPage = objData.ErrorPage
            strIPAddress = objData.IPAddress
            strServerURL = objData.ServerURL
            strBrowserInfo = objData.BroswerInfo
            strOperatingSystem = objData.OperatingSystem
            strErrorMessage = objData.Message
            ' The stack trace is copied into the public strSTrace field, while lblReport's Details
            ' section shows only the message.
            strSTrace = objData.StackTrace

            ' Print error details
            lblReport.Text = "<span class=""heading3"">General </span>" & _
                              "<br><span class=""bold1"">Date Created: </span>" & _
                              Server.HtmlEncode(strDateCreated) & _
                              "<br><span class=""bold1"">IP Address: </span>" & _
                              Server.HtmlEncode(strIPAddress) & _
                              "<br><span class=""bold1"">Server: </span>" & _
                              Server.HtmlEncode(strServerURL) & _
                              "<br><span class=""bold1"">Broswer: </span>" & _
                              Server.HtmlEncode(strBrowserInfo) & _
                              "<br><span class=""bold1"">OS: </span>" & _
                              Server.HtmlEncode(strOperatingSystem) & _
                              "<br><br><span class=""heading3"">Product Info </span>" & _
                              "<br><span class=""bold1"">Company: </span>" & _
                              Server.HtmlEncode(strCompanyName) & _
                              "<br><span class=""bold1"">Copyright: </span>" & _
                              Server.HtmlEncode(strCopyRight) & _
                              "<br><span class=""bold1"">Application: </span>" & _
                              Server.HtmlEncode(strApplicationName) & _
                              "<br><span class=""bold1"">Product: </span>" & _
                              Server.HtmlEncode(strProductName) & _
                              "<br><span class=""bold1"">Version: </span>" & _
                              Server.HtmlEncode(strApplicationVersion) & _
                              "<br><span class=""bold1"">Error Page: </span>" & _
                              Server.HtmlEncode(strErrorPage) & _
                              "<br><br><span class=""heading3"">Details </span>" & _
                              "<br>" & _
                              Server.HtmlEncode(strErrorMessage) & _
                              "<br>"

        End If
        ' On postbacks, nothing is reloaded; lblReport keeps its text through view state, which
        ' labels use by default.
        Me.Page.DataBind()
    End Sub

End Class
