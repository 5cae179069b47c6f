#Region " Imports "

Imports System.Web
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Threading
Imports System.Resources
Imports AlreRen.velveRex.Library

#End Region

''' <summary>
''' Shows an error page for a recorded failure and, when the user asks, sends a formatted report of
''' it through an error-log web service. On first load the error key comes from the ErrorID query
''' string and is kept in a hidden field, so that later postbacks can read it back. A postback with
''' hdnSend set to 1 calls SendReport. SendReport finds the key in an application-wide Hashtable
''' stored under "System_Errors" and copies the service settings onto the stored EventLog object. It
''' then builds an HTML body from that object's fields, sends it, and removes the entry, so a later
''' postback for the same key finds nothing to send.
''' </summary>
Public Class ApplicationError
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

    ''' <summary>
    ''' These are public so that data-binding expressions in the page markup can read them when
    ''' Page.DataBind runs at the end of Page_Load.
    ''' </summary>
    Public strApplicationName As String
    Public strKeyID As String

    ''' <summary>
    ''' Supplies the application title and the error-service username, password, domain and timeout
    ''' used by SendReport.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Application info
        strApplicationName = oVelveRexGlobalSettings.AppTitle

        'Set body attributes:
        pgeBody.Attributes("onload") = "init();"
        ' Both handlers name client script functions in the page, so renaming either side breaks
        ' the wiring.
        pgeBody.Attributes("onbeforeunload") = "CmdCancel();"

        'Check if send report command has been initated.
        If Page.IsPostBack = False Then
            ' The ErrorID value is the key later used to look up the stored error; it is copied to
            ' the hidden field because page fields are not kept between requests.
            strKeyID = Request.QueryString("ErrorID")
            hdnReportID.Value = strKeyID
        Else
            strKeyID = hdnReportID.Value
            ' The IsNumeric guard keeps CInt from throwing on an empty or non-numeric field. Only
            ' the exact value 1 sends a report; for example "0" or "" redisplays the page without
            ' sending anything.
            If IsNumeric(hdnSend.Value) = True Then
                If CInt(hdnSend.Value) = 1 Then
                    SendReport()
                    ' After a send, the client runs CmdReportSent on load instead of init.
                    pgeBody.Attributes("onload") = "CmdReportSent();"
                End If
            End If
        End If

        ' Evaluates the page's binding expressions, including those that read strApplicationName
        ' and strKeyID.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Depends on strKeyID having been set by Page_Load before it is called.
    ''' </summary>
    Sub SendReport()

        Dim oWebServiceSettings As New WebServiceSettings
        ' The service URL is read from the web.config appSettings entry, not from GlobalSettings.
        oWebServiceSettings.URL = ConfigurationManager.AppSettings("VelveRex.AlreRenErrorLog.wsErrorLog")
        oWebServiceSettings.Username = oVelveRexGlobalSettings.ErrorServiceUsername
        oWebServiceSettings.Password = oVelveRexGlobalSettings.ErrorServicePassword
        oWebServiceSettings.Domain = oVelveRexGlobalSettings.ErrorServiceDomain
        oWebServiceSettings.Timeout = oVelveRexGlobalSettings.ErrorServiceTimeout

        'Get error details.
        Dim htError As New Hashtable
        ' This table is shared by every request through Application state.
        htError = CType(Application("System_Errors"), Hashtable)
        Dim oErrorLog As New EventLog
        ' Returns quietly if there is no error store, or if the key is missing (for example, when
        ' it was already sent and removed), so no report goes out.
        If htError Is Nothing Then Exit Sub
        oErrorLog = CType(htError(strKeyID), EventLog)
        If oErrorLog Is Nothing Then Exit Sub

        ' The service settings are copied onto the stored error object so that its SendErrorReport
        ' call uses them.
        oErrorLog.URL = oWebServiceSettings.URL
        oErrorLog.Username = oWebServiceSettings.Username
        oErrorLog.Password = oWebServiceSettings.Password
        oErrorLog.Domain = oWebServiceSettings.Domain
        oErrorLog.Timeout = oWebServiceSettings.Timeout

        'Send error report.
        Dim Message As String
        Dim CompanyName, CopyRight, BroswerInfo, ApplicationName, ApplicationVersion As String
        Dim ProductName, ErrorPage, IPAddress, ServerURL, OperatingSystem, StackTrace As String
        Dim DateRecorded As String

        DateRecorded = oErrorLog.DateRecorded

        CompanyName = oErrorLog.CompanyName
        CopyRight = oErrorLog.CopyRight
        ApplicationName = oErrorLog.ApplicationName
        ApplicationVersion = oErrorLog.ApplicationVersion
        ProductName = oErrorLog.ProductName
        ErrorPage = oErrorLog.ErrorPage
        IPAddress = oErrorLog.IPAddress
        ServerURL = oErrorLog.ServerURL
        BroswerInfo = oErrorLog.BroswerInfo
        OperatingSystem = oErrorLog.OperatingSystem
        Message = oErrorLog.Message
        StackTrace = oErrorLog.StackTrace

        Dim strMessage As String
        ' Builds three sections, General, Product Info and Details, with the free-text Message
        ' placed last under Details.
        strMessage = "<span class=""heading3"">General </span>" & _
            "<br><span class=""bold1"">Date Created: </span>" & DateRecorded & _
            "<br><span class=""bold1"">IP Address: </span>" & IPAddress & _
            "<br><span class=""bold1"">Server: </span>" & ServerURL & _
            "<br><span class=""bold1"">Broswer: </span>" & BroswerInfo & _
            "<br><span class=""bold1"">OS: </span>" & OperatingSystem & _
            "<br><br><span class=""heading3"">Product Info </span>" & _
            "<br><span class=""bold1"">Company: </span>" & CompanyName & _
            "<br><span class=""bold1"">Copyright: </span>" & CopyRight & _
            "<br><span class=""bold1"">Application: </span>" & ApplicationName & _
            "<br><span class=""bold1"">Product: </span>" & ProductName & _
            "<br><span class=""bold1"">Version: </span>" & ApplicationVersion & _
            "<br><span class=""bold1"">Error Page: </span>" & ErrorPage & _
            "<br><br><span class=""heading3"">Details </span>" & _
            "<br>" & Message & _
            "<br>"

        ' Wraps the fragment in a full HTML document whose inline style block defines the style1,
        ' bold1 and heading3 classes used by the spans.
        strMessage = "<html><head><style type=""text/css"">" & _
            ".style1, .bold1, .heading3 {font-size: 8pt;line-height: 10pt;color: rgb(0,0,0);font-style: normal;" & _
            "font-weight: normal;  font-family: Verdana, Arial, Tahoma, sans-serif;" & _
            "text-decoration: none;}.bold1 {font-weight: bold}.heading3 {font-size: 10pt;line-height: 12pt;" & _
            "font-weight: bold}</style></head><body class=""style1"">" & strMessage & "</body></html>"

        oErrorLog.SendErrorReport(strMessage)

        'Delete error from memory
        Application.Lock()
        ' The lock keeps other requests from touching the shared table while the entry is removed
        ' and the table is stored back.
        htError.Remove(strKeyID)
        Application("System_Errors") = htError
        Application.UnLock()

    End Sub

End Class
