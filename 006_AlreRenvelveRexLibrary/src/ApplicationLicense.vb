Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class ApplicationLicense
    Dim strLicenseKey As String
    Dim strLicenseMode As String = ""
    Dim strLicenseType As String = ""
    Dim intMaxUsers As Integer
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


    Public Property MaxUsers() As Integer
        Get
            Return intMaxUsers
        End Get
        Set(ByVal Value As Integer)
            intMaxUsers = Value
        End Set
    End Property


    Public Property LicenseKey() As String
        Get
            Return strLicenseKey
        End Get
        Set(ByVal Value As String)
            strLicenseKey = Value
        End Set
    End Property


    Public Property LicenseMode() As String
        Get
            Return strLicenseMode
        End Get
        Set(ByVal Value As String)
            strLicenseMode = Value
        End Set
    End Property


    Public Property LicenseType() As String
        Get
            Return strLicenseType
        End Get
        Set(ByVal Value As String)
            strLicenseType = Value
        End Set
    End Property


    ''' <summary>
    ''' Validates strNewKey with CheckLicenseKey, which also fills LicenseMode, LicenseType and
    ''' MaxUsers from it, and stores it in settings row 1 only when valid. An empty strNewKey makes
    ''' CheckLicenseKey validate the stored key instead. The result reflects validation alone: an
    ''' exception during the update is caught and the function still returns True.
    ''' </summary>
    Public Function SetLicenseKey(ByVal strNewKey As String) As Boolean
        Dim RC As Integer = 0

        If CheckLicenseKey(strNewKey) = True Then
            SetLicenseKey = True

            Try
                strSQL = "UPDATE tbl_SystemSettings SET LicenseKey = @LicenseKey WHERE RecNum = 1"
                Dim db As New SqlDatabase(strConnectionString)
                Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmd, "@LicenseKey", DbType.String, strNewKey)
                RC = db.ExecuteNonQuery(cmd)
            Catch e As Exception
            End Try

        Else
            SetLicenseKey = False
        End If

    End Function


    ''' <summary>
    ''' Decodes a key and checks its trailing checksum. It returns True only when the decoded key is
    ''' 25 characters and its last four characters are numeric and equal the checksum of the first
    ''' 21. With no argument it loads the key from the database first.
    ''' </summary>
    Public Function CheckLicenseKey(Optional ByVal strKeyToCheck As String = "") As Boolean
        Dim IsValid As Boolean = False
        Dim intCalcCheckSum As Integer
        Dim intLicensedModes As Integer = 15
        Dim objutils As New utils1

        ' utils1 works against the same database as this object, so it gets the same connection
        ' string.
        objutils.ConnectionString = strConnectionString

        If strKeyToCheck <> "" Then
            strLicenseKey = strKeyToCheck
        Else
            If GetLicenseKey() = False Then
                Return False
            End If
        End If

        Dim strDecryptedKey As String
        Dim strStoredCheckSum As String
        Dim strLicencedMonth As String
        Dim strPadding As String

        ' The mode, type and user count are cleared only after the key is decoded. So when
        ' GetLicenseKey fails, the previous values survive the early return.
        strDecryptedKey = objutils.SimpleEncryptDecrypt(strLicenseKey, intLicensedModes, 2)
        strLicenseMode = ""
        strLicenseType = ""
        intMaxUsers = 0

        If (strDecryptedKey.Length <> 25) Then
            Return False
        End If

        ' Layout of the 25 decoded characters: 5-10 padding, 11 mode, 12-14 user count, 15 type,
        ' 16-21 licensed month, 22-25 checksum.
        strPadding = Mid(strDecryptedKey, 5, 6)
        strLicencedMonth = Mid(strDecryptedKey, 16, 6)
        strStoredCheckSum = Mid(strDecryptedKey, 22, 4)

        ' Get Acutal License Key Details to set Object Properties
        Dim strLT As String = Mid(strDecryptedKey, 11, 5)
        strLicenseMode = Mid(strLT, 1, 1)

        Dim strU As String = Mid(strLT, 2, 3)
        ' For example, "050" gives 50 users and "999" stays 999. A non-numeric block such as "ABC"
        ' gives 0.
        If IsNumeric(strU) Then
            intMaxUsers = CInt(strU)
            If intMaxUsers >= 999 Then
                intMaxUsers = 999
            End If
        Else
            intMaxUsers = 0
        End If

        strLicenseType = Mid(strLT, 5, 1)
        strLicenseMode = strLicenseMode.ToUpper
        strLicenseType = strLicenseType.ToUpper

        ' For the 25-character key, Len - 4 = 21, so the checksum covers every character before
        ' the stored checksum.
        intCalcCheckSum = objutils.CalcCheckSum(Mid(strDecryptedKey, 1, Len(strDecryptedKey) - 4))

        If IsNumeric(strStoredCheckSum) Then
            If CInt(strStoredCheckSum) <> intCalcCheckSum Then
                ' On a mismatch only the user count is reset. Mode and type keep the values just
                ' decoded.
                MaxUsers = 0
                Return False
            Else
                Return True
            End If
        End If

        ' Reached when the stored checksum is not numeric.
        Return False
    End Function


    ''' <summary>
    ''' Counts rows with a non-null UserID. Returns 0 when no row is read and -1 when the query or
    ''' conversion throws.
    ''' </summary>
    Public Function Get_UserCount() As Integer
        Dim iReturnVal As Integer = 0

        Try
            Dim dr As SqlDataReader
            strSQL = "SELECT COUNT(UserID) AS NumRec FROM tbl_Users "
            Dim db As New SqlDatabase(strConnectionString)
            dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            If dr.Read Then
                iReturnVal = CInt(dr.Item("NumRec"))
            End If
            dr.Close()
            dr = Nothing
        Catch
            iReturnVal = -1
        End Try

        Return iReturnVal
    End Function


    Public Function Get_ContactsCount() As Integer
        Dim iReturnVal As Integer = 0

        Try
            Dim dr As SqlDataReader
            ' COUNT(FirstName) skips contacts whose FirstName is NULL. Only rows not flagged
            ' ToBeDeleted, or with the flag NULL, are counted. Returns -1 on any exception.
            strSQL = "SELECT COUNT(FirstName) AS NumRec FROM tbl_VCRMContact WHERE ToBeDeleted = 0 OR ToBeDeleted IS NULL"
            Dim db As New SqlDatabase(strConnectionString)
            dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            If dr.Read Then
                iReturnVal = CInt(dr.Item("NumRec"))
            End If
            dr.Close()
            dr = Nothing
        Catch
            iReturnVal = -1
        End Try

        Return iReturnVal
    End Function


    ''' <summary>
    ''' Reads the key from settings row 1 into strLicenseKey. The stored key becomes an empty string
    ''' when the row is missing, the value is NULL or the query fails. Returns True only when a
    ''' non-null value was read.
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


End Class
