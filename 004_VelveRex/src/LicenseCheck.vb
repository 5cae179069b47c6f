' Decides whether the stored license key enables one module. RunCheck reads the key from the
' settings row with RecNum 1, decodes it with utils1.SimpleEncryptDecrypt, and passes a
' hexadecimal field of the result to CheckModule.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports AlreRen.belroLor.Library

Public Class LicenseCheck
	Private _strConnectionString As String = ""

	Public Property ConnectionString() As String
		Get
			Return _strConnectionString
		End Get
		Set(ByVal strConnectionString As String)
			_strConnectionString = strConnectionString
		End Set
	End Property

	Public Function RunCheck() As Boolean
		Dim boolValid As Boolean = False
		Dim oDB As Sql.SqlDatabase
		Dim dr As System.Data.SqlClient.SqlDataReader
		Dim strLicenseKey As String = ""
		Dim strSQLQuery As String = ""
		Dim oUtils As utils1

		strSQLQuery = "SELECT LicenseKey From tbl_SystemSettings WHERE RecNum = 1"

		oDB = New Sql.SqlDatabase(_strConnectionString)
		dr = CType(oDB.ExecuteReader(CommandType.Text, strSQLQuery), System.Data.SqlClient.SqlDataReader)
		If dr.Read Then
			If Not IsDBNull(dr.Item("LicenseKey")) Then strLicenseKey = dr.Item("LicenseKey")
		End If
		dr.Close()
		dr = Nothing

		oUtils = New utils1
		Dim VCRM_Key As Integer = 15
		Dim intModuleValue As Integer = 0

		' Any other length returns False; this covers no row and a NULL key, both of which leave
		' the key as "".
		If strLicenseKey.Length = 29 Then  'Valid REF Key
			strLicenseKey = oUtils.SimpleEncryptDecrypt(strLicenseKey, VCRM_Key, 2)
			' Characters 12 to 15 are parsed as hex, so "00A5" gives 165. Non-hex text throws
			' FormatException.
			intModuleValue = Convert.ToInt32(Mid(strLicenseKey, 12, 4), 16)
			If String.Compare(CheckModule(0, intModuleValue), "Yes", True) = 0 Then
				boolValid = True
			End If
		End If

		Return boolValid
	End Function

	Public Function CheckModule(ByVal intModule As Integer, ByVal intModules As Integer) As String
		Dim strModuleInfo As String = String.Empty

		' Tests one bit: module 0 uses 2^0 = 1, and 165 (binary 10100101) has that bit set, so the
		' result is "Yes".
		If ((Math.Pow(2, intModule) And intModules)) Then
			strModuleInfo = "Yes"
		Else
			strModuleInfo = "No"
		End If
		Return strModuleInfo
	End Function
End Class
