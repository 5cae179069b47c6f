Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' The helpdesk licence as stored in tbl_SystemSettings (RecNum 1). Only reads it: no key is made
''' or changed here.
''' </summary>
Public Class ApplicationLicense
    Dim strLicenseKey As String = ""
    Dim strSQL As String
    Dim strConnectionString As String

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)
            strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the stored key. True when the row exists and its key is not NULL.
    ''' </summary>
    Public Function GetLicenseKey() As Boolean
        Dim RC As Boolean = False
        Dim strKey As String = ""

        Try
            strSQL = "SELECT LicenseKey FROM tbl_SystemSettings WHERE RecNum = 1"
            Dim db As New SqlDatabase(strConnectionString)
            Dim dr As SqlDataReader
            dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            If dr.Read = True Then
                If Not IsDBNull(dr.Item("LicenseKey")) Then
                    strKey = CStr(dr.Item("LicenseKey"))
                    RC = True
                End If
            End If
            dr.Close()
            dr = Nothing
        Catch ex As Exception
            strKey = ""
        End Try

        strLicenseKey = strKey

        Return RC
    End Function

    ''' <summary>
    ''' True when the stored key enables module intModule. The key is read as the CRM licence
    ''' check reads it: 29 characters, decoded with SimpleEncryptDecrypt(key, 15, 2), characters
    ''' 12 to 15 a hexadecimal mask with one bit per module. Any other key (an empty one too)
    ''' enables nothing.
    ''' </summary>
    Public Function CheckModule(ByVal intModule As Integer) As Boolean
        Dim objUtils As New utils1
        Dim intModules As Integer

        If strLicenseKey = "" Then GetLicenseKey()
        If strLicenseKey.Length <> 29 Or intModule < 0 Or intModule > 15 Then Return False

        Try
            intModules = Convert.ToInt32(Mid(objUtils.SimpleEncryptDecrypt(strLicenseKey, 15, 2), 12, 4), 16)
        Catch ex As Exception
            Return False
        End Try

        Return (intModules And (1 << intModule)) <> 0
    End Function

End Class
