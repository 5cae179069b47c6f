Option Compare Text

Imports System.Web
Imports System.Web.SessionState
Imports AlreRen.velveRex.Library
Imports System.Configuration

''' <summary>
''' Application-wide handlers. At startup they load global settings, and on unhandled errors they
''' store error details in application state and redirect to an error page.
''' </summary>
Public Class [Global]
    Inherits System.Web.HttpApplication
    
    ''' <summary>
    ''' Used only by Application_Start, which sets it to Nothing at the end. Application_Error
    ''' builds its own local instance instead.
    ''' </summary>
    Dim oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Shared across all application instances. It stays empty unless the second module is enabled
    ''' at startup, in which case it holds that module's path prefix.
    ''' </summary>
    Public Shared _strPivotPoint As String = ""
    
#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started

        Try

            ' A missing "CRMDSN" entry makes Item return Nothing, and reading ConnectionString
            ' then throws. The outer Catch traces that failure.
            oVelveRexGlobalSettings.ConnectionString = ConfigurationManager.ConnectionStrings.Item("CRMDSN").ConnectionString
            oVelveRexGlobalSettings.LoadGlobalSettings()


            If oVelveRexGlobalSettings.EnableBelroLor Then

                ' The prefix is set before the second module's settings are tried, so it stays set
                ' even if they fail to load.
                _strPivotPoint = "modules/velveRex/"

                Dim oBelroLorGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

                ' Any failure to load the second module's settings is swallowed, and startup
                ' continues.
                Try
                    oBelroLorGlobalSettings.ConnectionString = oVelveRexGlobalSettings.BelroLorDSN
                    oBelroLorGlobalSettings.LoadGlobalSettings()
                Catch
                End Try

                oBelroLorGlobalSettings = Nothing

            End If

            Application.Lock()
            Application.UnLock()

        Catch eApp As Exception
            ' A startup failure is only traced, and the application keeps running.
            System.Diagnostics.Trace.TraceError("Application_Start failed to load global settings: " & eApp.ToString())
        End Try

        oVelveRexGlobalSettings = Nothing

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use
    End Sub

    ''' <summary>
    ''' Settings are reloaded from configuration on every unhandled error, because the startup
    ''' instance has already been released.
    ''' </summary>
    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
        Dim oVelveRexGlobalSettings As New GlobalSettings

        oVelveRexGlobalSettings.ConnectionString = ConfigurationManager.ConnectionStrings.Item("CRMDSN").ConnectionString
        oVelveRexGlobalSettings.LoadGlobalSettings()

        Dim bTrackErrors As Boolean = oVelveRexGlobalSettings.TrackErrors
        Dim strVelveRexUrl As String = oVelveRexGlobalSettings.VelveRexURL
        Dim oUtilities As New utils1
        Dim eError As New Exception

        eError = Server.GetLastError.GetBaseException()

        ' Details are stored and the redirect happens only when TrackErrors is False. When it is
        ' True, the error is not cleared and normal ASP.NET error handling continues.
        If Not bTrackErrors Then

            Dim hshAppErrors As Hashtable
            Dim oVelveRexProjectInfo As New ProjectInfo
            Dim strProjectTitle As String = oVelveRexGlobalSettings.AppTitle
            Dim strErrorWebPage As String
            Dim strBrowser As String
            Dim strOS As String
            Dim strIPClient As String
            Dim strServerURL As String

            ' With Negotiate authentication the user comes from LOGON_USER, and otherwise from
            ' AUTH_USER.
            If Request.ServerVariables("AUTH_TYPE") = "Negotiate" Then
                strIPClient = Request.ServerVariables("REMOTE_ADDR") & " - " & "User: " & Request.ServerVariables("LOGON_USER")
            Else
                strIPClient = Request.ServerVariables("REMOTE_ADDR") & " - " & "User: " & Request.ServerVariables("AUTH_USER")
            End If
           
            strBrowser = Request.Browser.Type & " - " & Request.Browser.Version
            strOS = Request.Browser.Platform
            strServerURL = Request.ServerVariables("LOCAL_ADDR")
            strErrorWebPage = Request.ServerVariables("SCRIPT_NAME")
            ' The same GUID is used as the hashtable key and as the redirect's ErrorID, so the
            ' error page can find the entry. Fresh GUIDs keep Add from colliding.
            Dim strErrorID As String = System.Guid.NewGuid.ToString

            eError = Server.GetLastError.GetBaseException()

            Dim DateFormatTools As New DateFormatTools
            DateFormatTools.Region = oVelveRexGlobalSettings.Region

            Dim errorinfo As New EventLog

            errorinfo.DateRecorded = DateFormatTools.DisplayFormat(Date.Now)
            errorinfo.ApplicationName = oVelveRexProjectInfo.Title
            errorinfo.ApplicationVersion = oVelveRexProjectInfo.Version
            errorinfo.ProductName = oVelveRexProjectInfo.Product
            errorinfo.CompanyName = oVelveRexProjectInfo.Company
            errorinfo.CopyRight = oVelveRexProjectInfo.Copyright
            errorinfo.ErrorPage = strErrorWebPage
            errorinfo.IPAddress = strIPClient
            errorinfo.ServerURL = strServerURL
            errorinfo.BroswerInfo = strBrowser
            errorinfo.OperatingSystem = strOS
            errorinfo.Message = oUtilities.ConvertToSpecialChars(eError.ToString)
            errorinfo.StackTrace = oUtilities.ConvertToSpecialChars(eError.StackTrace.ToString)

            hshAppErrors = New Hashtable

            ' Application state is shared by concurrent requests, so the read-add-store runs under
            ' the lock. Finally releases the lock even if Add throws. Entries accumulate and are
            ' not removed here.
            Application.Lock()
            Try
                If Not IsNothing(Application.Item("System_Errors")) Then
                    hshAppErrors = CType(Application.Item("System_Errors"), Hashtable)
                End If

                hshAppErrors.Add(strErrorID, errorinfo)

                Application("System_Errors") = hshAppErrors
            Finally
                Application.UnLock()
            End Try

            ' The error is cleared before redirecting, so ASP.NET does not render its own error
            ' page as well.
            Server.ClearError()

            ' The base URL is joined directly to the page name, so it must end with its own
            ' separator.
            Response.Redirect(strVelveRexUrl & "OpenError.aspx?ErrorID=" & strErrorID)

        End If

        oVelveRexGlobalSettings = Nothing

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub

End Class
