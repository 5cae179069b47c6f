' Authenticates the current request and answers role questions about its user. RunCheck first
' accepts a user object already in session under HD_USER, then one under CRM_USER. Otherwise it
' looks up a Windows-authenticated user name in tbl_Users, loads that user's details and caches
' them in session. IsAdministrator and IsDemoAdmin query the user ID that RunCheck records, so
' RunCheck or setting UserID must come first; both checks also store the user type they fetch.
Option Compare Text

Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Public Class SecurityCheck
	Inherits System.Web.UI.Page

	Private oVelveRexGlobalSettings As New AlreRen.velveRex.Library.GlobalSettings()
	''' <summary>
	''' Read from the settings when the object is built. RunCheck can replace it with the BelroLor
	''' DSN, and later role checks on the same instance then query that database.
	''' </summary>
	Private _strConnectionString As String = oVelveRexGlobalSettings.ConnectionString
	Private _intUserID, _intUserType As Integer

	Public Property ConnectionString() As String
		Get
			Return _strConnectionString
		End Get
		Set(ByVal strConnectionString As String)
			_strConnectionString = strConnectionString
		End Set
	End Property

	Public Property UserID() As Integer
		Get
			Return _intUserID
		End Get
		Set(ByVal intUserID As Integer)
			_intUserID = intUserID
		End Set
	End Property

	Public Property UserType() As Integer
		Get
			Return _intUserType
		End Get
		Set(ByVal intUserType As Integer)
			_intUserType = intUserType
		End Set
	End Property

	Public Function RunCheck(ByRef oUserDetails As Object) As Boolean
		Dim boolAuthenticate As Boolean = False

		'Check for velveRex Session
		If Not IsNothing(Session.Item("HD_USER")) Then 'belroLor
			'Get UserID
			oUserDetails = New AlreRen.belroLor.Library.UserDetails
			' The session object replaces the one created just above. A session value of another
			' type makes CType throw.
			oUserDetails = CType(Session.Item("HD_USER"), AlreRen.belroLor.Library.UserDetails)
			_intUserID = oUserDetails.UserID
			boolAuthenticate = True
		ElseIf Not IsNothing(Session.Item("CRM_USER")) Then 'velveRex
			'Get UserID
			oUserDetails = New AlreRen.velveRex.Library.UserDetails
			oUserDetails = CType(Session.Item("CRM_USER"), AlreRen.velveRex.Library.UserDetails)
			_intUserID = oUserDetails.UserID
			boolAuthenticate = True
		Else
			Dim boolAuthenticateWindowsUser As Boolean = False
			'Check for Windows Authentication
			If String.Compare(LCase(User.Identity.AuthenticationType), "windows") = 0 Then
				'Extract UserName
				Dim strUserName As String = User.Identity.Name
				strUserName = Mid(strUserName, InStr(strUserName, "\") + 1, Len(strUserName) - InStr(strUserName, "\"))

				'Check User Exists
				Dim strSQLQuery As String = "Select UserID From tbl_Users Where UserName = @UserName"
				If oVelveRexGlobalSettings.EnableBelroLor = True Then
					_strConnectionString = oVelveRexGlobalSettings.BelroLorDSN
				End If

				Dim oDB As New Sql.SqlDatabase(_strConnectionString)
				Dim oCommand As DbCommand = oDB.GetSqlStringCommand(strSQLQuery)
				oDB.AddInParameter(oCommand, "@UserName", DbType.String, strUserName)
				Dim dr As System.Data.SqlClient.SqlDataReader = CType(oDB.ExecuteReader(oCommand), System.Data.SqlClient.SqlDataReader)
				' With no matching row, oUserDetails stays as the caller passed it and RunCheck
				' returns False.
				If dr.Read Then
					_intUserID = dr.Item("UserID")
					boolAuthenticateWindowsUser = True

					If oVelveRexGlobalSettings.EnableBelroLor Then
						oUserDetails = New AlreRen.belroLor.Library.UserDetails
					Else
						oUserDetails = New AlreRen.velveRex.Library.UserDetails
					End If
				End If
				dr.Close()
				dr = Nothing
			End If
			' The object type and the session key both follow EnableBelroLor. The next
			' request then finds the user in session and skips this lookup.
			If boolAuthenticateWindowsUser Then
				oUserDetails.UserID = _intUserID
				oUserDetails.ConnectionString = _strConnectionString
				oUserDetails.GetUserDetails()
				If oVelveRexGlobalSettings.EnableBelroLor Then
					Session.Item("HD_USER") = oUserDetails
				Else
					Session.Item("CRM_USER") = oUserDetails
				End If
				boolAuthenticate = True
			End If
		End If
		Return boolAuthenticate
	End Function

	Public Function IsAdministrator() As Boolean
		Dim boolIsAdministrator As Boolean = False

		' _intUserID is 0 unless RunCheck or the UserID property set it. With no row the result is
		' False and UserType is unchanged.
		Dim strSQLQuery As String = "SELECT UserType FROM tbl_Users WHERE UserID = " & _intUserID.ToString
		Dim oDB As New Sql.SqlDatabase(_strConnectionString)
		Dim dr As System.Data.SqlClient.SqlDataReader = CType(oDB.ExecuteReader(CommandType.Text, strSQLQuery), System.Data.SqlClient.SqlDataReader)
		If dr.Read Then
			' A NULL or non-numeric UserType counts as 0, which is not an administrator.
			If IsNumeric(dr.Item("UserType")) Then
				_intUserType = dr.Item("UserType")
			Else
				_intUserType = 0
			End If

			' Types 1 and 2 both count as administrator, whereas IsDemoAdmin accepts only type 2.
			If _intUserType = 1 Or _intUserType = 2 Then
				boolIsAdministrator = True
			End If
		End If
		dr.Close()
		dr = Nothing

		Return boolIsAdministrator
	End Function

	Public Function IsDemoAdmin() As Boolean
		Dim boolIsDemoAdmin As Boolean = False

		Dim strSQLQuery As String = "SELECT UserType FROM tbl_Users WHERE UserID = " & _intUserID.ToString
		Dim oDB As New Sql.SqlDatabase(_strConnectionString)
		Dim dr As System.Data.SqlClient.SqlDataReader = CType(oDB.ExecuteReader(CommandType.Text, strSQLQuery), System.Data.SqlClient.SqlDataReader)
		If dr.Read Then
			If IsNumeric(dr.Item("UserType")) Then
				_intUserType = dr.Item("UserType")
			Else
				_intUserType = 0
			End If

			If _intUserType = 2 Then
				boolIsDemoAdmin = True
			End If
		End If
		dr.Close()
		dr = Nothing

		Return boolIsDemoAdmin
	End Function
End Class
