''' <summary>
''' Holds the settings for a remote service call: service URL, credentials, an optional proxy
''' address, port and credentials, and a timeout. Each property reads or writes one public field, so
''' derived classes such as EventLog read the fields directly, and callers can set either the field
''' or the property. Nothing is validated or defaulted: strings start as Nothing and intTimeout as
''' 0. EventLog.SendErrorReport treats an empty or Nothing proxy URL as no proxy, and it appends the
''' port after a colon only when the port is not empty.
''' </summary>
Public Class WebServiceSettings
	Public strUsername As String
	Public strPassword As String
	Public strDomain As String

	Public strURL As String
	Public strProxyURL As String
	Public strProxyPort As String
	Public strProxyUsername As String
	Public strProxyPassword As String
	Public strProxyDomain As String
	Public intTimeout As Integer

	Public Property Username() As String
		Get
			Return strUsername
		End Get
		Set(ByVal Value As String)
			strUsername = Value
		End Set
	End Property

	Public Property Password() As String
		Get
			Return strPassword
		End Get
		Set(ByVal Value As String)
			strPassword = Value
		End Set
	End Property

	Public Property Domain() As String
		Get
			Return strDomain
		End Get
		Set(ByVal Value As String)
			strDomain = Value
		End Set
	End Property

 Public Property URL() As String
  Get
   Return strURL
  End Get
  Set(ByVal Value As String)
   strURL = Value
  End Set
 End Property

 Public Property ProxyURL() As String
  Get
   Return strProxyURL
  End Get
  Set(ByVal Value As String)
   strProxyURL = Value
  End Set
 End Property

 Public Property ProxyPort() As String
  Get
   Return strProxyPort
  End Get
  Set(ByVal Value As String)
   strProxyPort = Value
  End Set
 End Property

 Public Property ProxyUsername() As String
  Get
   Return strProxyUsername
  End Get
  Set(ByVal Value As String)
   strProxyUsername = Value
  End Set
 End Property

 Public Property ProxyPassword() As String
  Get
   Return strProxyPassword
  End Get
  Set(ByVal Value As String)
   strProxyPassword = Value
  End Set
 End Property

 Public Property ProxyDomain() As String
  Get
   Return strProxyDomain
  End Get
  Set(ByVal Value As String)
   strProxyDomain = Value
  End Set
 End Property

 Public Property Timeout() As Integer
  Get
   Return intTimeout
  End Get
  Set(ByVal Value As Integer)
   intTimeout = Value
  End Set
 End Property

End Class
