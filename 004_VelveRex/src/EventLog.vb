' Collects the details of an application error and sends a report string to a remote error-log
' service. Most properties are plain holders backed by private fields. SendErrorReport does not
' read those fields and takes its whole payload as an argument. Service address, credentials,
' proxy and timeout come from the inherited WebServiceSettings fields, which must be set before
' SendErrorReport is called. ReplaceChars is a separate helper for escaping text.
Option Compare Text

Imports System.Net
Imports AlreRen.velveRex.Library
Imports VelveRex.AlreRenErrorLog

Public Class EventLog
	Inherits WebServiceSettings

	''' <summary>
	''' These fields start as empty strings, so their getters return "" rather than Nothing until a
	''' value is set.
	''' </summary>
	Private _strApplicationName As String = ""
	Private _strApplicationVersion As String = ""
	Private _strProductName As String = ""
	Private _strCompanyName As String = ""
	Private _strCopyRight As String = ""
	Private _strErrorPage As String = ""

	Private _strMessage As String = ""
	Private _strSource As String = ""
	Private _strStackTrace As String = ""
	Private _strException As String = ""
	Private _strInnerTrace As String = ""
	Private _strIPAddress As String = ""
	Private _strServer As String = ""
	Private _strBrowser As String = ""
	Private _strOS As String = ""
	Private _datDateRecorded As String = ""

	''' <summary>
	''' A GlobalSettings instance is created for each EventLog object, and AppPath and Region are
	''' copied from it once, when the object is constructed.
	''' </summary>
	Dim oVelveRexGlobalSettings As New GlobalSettings
	Dim strAppPath As String = oVelveRexGlobalSettings.AppPath
	Dim intRegion As Integer = oVelveRexGlobalSettings.Region

	Public Property CompanyName() As String
		Get
			Return _strCompanyName
		End Get
		Set(ByVal strCompanyName As String)
			_strCompanyName = strCompanyName
		End Set
	End Property

	Public Property CopyRight() As String
		Get
			Return _strCopyRight
		End Get
		Set(ByVal strCopyRight As String)
			_strCopyRight = strCopyRight
		End Set
	End Property

	Public Property ApplicationName() As String
		Get
			Return _strApplicationName
		End Get
		Set(ByVal strApplicationName As String)
			_strApplicationName = strApplicationName
		End Set
	End Property

	Public Property ApplicationVersion() As String
		Get
			Return _strApplicationVersion
		End Get
		Set(ByVal strApplicationVersion As String)
			_strApplicationVersion = strApplicationVersion
		End Set
	End Property

	Public Property ProductName() As String
		Get
			Return _strProductName
		End Get
		Set(ByVal strProductName As String)
			_strProductName = strProductName
		End Set
	End Property

	Public Property ErrorPage() As String
		Get
			Return _strErrorPage
		End Get
		Set(ByVal strErrorPage As String)
			_strErrorPage = strErrorPage
		End Set
	End Property

	''' <summary>
	''' ServerURL, BroswerInfo and OperatingSystem are backed by _strServer, _strBrowser and _strOS,
	''' whose names differ from the property names.
	''' </summary>
	Public Property ServerURL() As String
		Get
			Return _strServer
		End Get
		Set(ByVal strServerURL As String)
			_strServer = strServerURL
		End Set
	End Property

	Public Property BroswerInfo() As String
		Get
			Return _strBrowser
		End Get
		Set(ByVal strBroswerInfo As String)
			_strBrowser = strBroswerInfo
		End Set
	End Property

	Public Property OperatingSystem() As String
		Get
			Return _strOS
		End Get
		Set(ByVal strOperatingSystem As String)
			_strOS = strOperatingSystem
		End Set
	End Property

	Public Property Message() As String
		Get
			Return _strMessage
		End Get
		Set(ByVal strMessage As String)
			_strMessage = strMessage
		End Set
	End Property

	Public Property Source() As String
		Get
			Return _strSource
		End Get
		Set(ByVal strSource As String)
			_strSource = strSource
		End Set
	End Property

	Public Property StackTrace() As String
		Get
			Return _strStackTrace
		End Get
		Set(ByVal strStackTrace As String)
			_strStackTrace = strStackTrace
		End Set
	End Property

	Public Property ExceptionTitle() As String
		Get
			Return _strException
		End Get
		Set(ByVal strException As String)
			_strException = strException
		End Set
	End Property

	Public Property InnerTrace() As String
		Get
			Return _strInnerTrace
		End Get
		Set(ByVal strInnerTrace As String)
			_strInnerTrace = strInnerTrace
		End Set
	End Property

	Public Property IPAddress() As String
		Get
			Return _strIPAddress
		End Get
		Set(ByVal strIPAddress As String)
			_strIPAddress = strIPAddress
		End Set
	End Property

	Public Property DateRecorded() As String
		Get
			Return _datDateRecorded
		End Get
		Set(ByVal datDateRecorded As String)
			_datDateRecorded = datDateRecorded
		End Set
	End Property

	''' <summary>
	''' Configures the service object from the inherited settings, sends ReportDetails in one call,
	''' then clears the local references. Errors from building the proxy address or from the call
	''' itself are not caught and reach the caller.
	''' </summary>
	Public Sub SendErrorReport(ByVal ReportDetails As String)
		Dim boolUseProxy As Boolean = False

		Dim oWebService As New wsErrorLog()
		oWebService.Url = strURL
		' Option Compare Text is on, and a Nothing proxy URL compares equal to "" here, so an
		' unset proxy means a direct call.
		If strProxyURL <> "" Then
			boolUseProxy = True
		End If

		Dim oProxyCredentials As New NetworkCredential
		oProxyCredentials.UserName = strProxyUsername
		oProxyCredentials.Password = strProxyPassword
		oProxyCredentials.Domain = strProxyDomain

		Dim oProxy As New WebProxy
		If strProxyURL <> "" Then
			If strProxyPort = "" Then
				oProxy.Address = New Uri(strProxyURL)
			Else
				oProxy.Address = New Uri(strProxyURL & ":" & strProxyPort)
			End If
		End If
		' The proxy object is configured in every case, but it is attached to the service only
		' when a proxy URL was given.
		oProxy.BypassProxyOnLocal = True
		oProxy.Credentials = oProxyCredentials

		If boolUseProxy Then oWebService.Proxy = oProxy

		Dim oWebCredentials As New NetworkCredential
		oWebCredentials.UserName = strUsername
		oWebCredentials.Password = strPassword
		oWebCredentials.Domain = strDomain
		oWebService.Credentials = oWebCredentials
		' intTimeout is passed through unchanged and is 0 unless a caller set it.
		oWebService.Timeout = intTimeout

		oWebService.ComposeErrorReport(ReportDetails)

		oWebService = Nothing
		oProxy = Nothing
		oProxyCredentials = Nothing
		oWebCredentials = Nothing
	End Sub

	Public Function ReplaceChars(ByVal strReplace As String) As String
		' The & must be replaced first; done later, it would turn the & of &lt; into &amp;lt;.
		' Example: "a<b & c" gives "a&lt;b &amp; c". Quotes are not escaped.
		strReplace = Replace(strReplace, "&", "&amp;", 1, -1, CompareMethod.Text)
		strReplace = Replace(strReplace, "<", "&lt;", 1, -1, CompareMethod.Text)
		strReplace = Replace(strReplace, ">", "&gt;", 1, -1, CompareMethod.Text)
		Return strReplace
	End Function
End Class
