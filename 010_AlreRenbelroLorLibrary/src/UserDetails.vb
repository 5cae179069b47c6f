Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' A helpdesk user (a tbl_Users row), as the web services and the CRM pages read it.
''' </summary>
Public Class UserDetails

#Region "Fields"
    ''' <summary>
    ''' Given to SqlDatabase on each GetUserDetails call; it must be set before loading, since
    ''' nothing connects earlier.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' The only key GetUserDetails uses, bound as an Int32 parameter; 0 is just the starting value
    ''' and is still sent as is.
    ''' </summary>
    Private _intUserID As Integer = 0
    ''' <summary>
    ''' Loaded from the FirstName column, not UserFirstName; the last name likewise comes from
    ''' LastName.
    ''' </summary>
    Private _strUserFirstName As String = ""
    Private _strUserLastName As String = ""
    Private _strUsername As String = ""
    ''' <summary>
    ''' Holds the Password column exactly as DBTools.ReadValue returns it; this class does nothing
    ''' else with the value.
    ''' </summary>
    Private _strPassword As String = ""
    Private _strTitle As String = ""
    Private _strJobTitle As String = ""
    Private _strOrganisation As String = ""
    ''' <summary>
    ''' Loaded from the Address1 column, so the property name differs from the column it is filled
    ''' from.
    ''' </summary>
    Private _strAddress As String = ""
    Private _strCity As String = ""
    Private _strState As String = ""
    Private _strZip As String = ""
    Private _strCountry As String = ""
    ''' <summary>
    ''' Home, Work, Mobile and Page each come from the tbl_Users column of the same name and start
    ''' as "".
    ''' </summary>
    Private _strHome As String = ""
    Private _strWork As String = ""
    Private _strMobile As String = ""
    Private _strPage As String = ""
    Private _strEmail As String = ""
    Private _strSignature As String = ""
    Private _strNotes As String = ""
    ''' <summary>
    ''' Starts at 0, the same value passed to DBTools.ReadValue for the UserType column; the class
    ''' gives the number no meaning of its own.
    ''' </summary>
    Private _intUserType As Integer = 0
    ''' <summary>
    ''' The four Boolean fields start False, and False is also what GetUserDetails passes for each
    ''' of them.
    ''' </summary>
    Private _blnLogonStatus As Boolean = False
    Private _blnCanRunReports As Boolean = False
    Private _blnCanRunAdminReports As Boolean = False
    Private _blnManageFunctions As Boolean = False
#End Region

#Region "Properties"
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting it does not reload; the other properties keep the previous user's values until
    ''' GetUserDetails is called again.
    ''' </summary>
    Public Property UserID() As Integer
        Get
            Return _intUserID
        End Get
        Set(ByVal Value As Integer)
            _intUserID = Value
        End Set
    End Property
    ''' <summary>
    ''' Like every property here, the setter changes only this object; no method in this class
    ''' writes to tbl_Users.
    ''' </summary>
    Public Property UserFirstName() As String
        Get
            Return _strUserFirstName
        End Get
        Set(ByVal Value As String)
            _strUserFirstName = Value
        End Set
    End Property
    Public Property UserLastName() As String
        Get
            Return _strUserLastName
        End Get
        Set(ByVal Value As String)
            _strUserLastName = Value
        End Set
    End Property
    Public Property Username() As String
        Get
            Return _strUsername
        End Get
        Set(ByVal Value As String)
            _strUsername = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return _strPassword
        End Get
        Set(ByVal Value As String)
            _strPassword = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return _strTitle
        End Get
        Set(ByVal Value As String)
            _strTitle = Value
        End Set
    End Property
    Public Property JobTitle() As String
        Get
            Return _strJobTitle
        End Get
        Set(ByVal Value As String)
            _strJobTitle = Value
        End Set
    End Property
    Public Property Organisation() As String
        Get
            Return _strOrganisation
        End Get
        Set(ByVal Value As String)
            _strOrganisation = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return _strAddress
        End Get
        Set(ByVal Value As String)
            _strAddress = Value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _strCity
        End Get
        Set(ByVal Value As String)
            _strCity = Value
        End Set
    End Property
    Public Property State() As String
        Get
            Return _strState
        End Get
        Set(ByVal Value As String)
            _strState = Value
        End Set
    End Property
    Public Property Zip() As String
        Get
            Return _strZip
        End Get
        Set(ByVal Value As String)
            _strZip = Value
        End Set
    End Property
    Public Property Country() As String
        Get
            Return _strCountry
        End Get
        Set(ByVal Value As String)
            _strCountry = Value
        End Set
    End Property
    Public Property Home() As String
        Get
            Return _strHome
        End Get
        Set(ByVal Value As String)
            _strHome = Value
        End Set
    End Property
    Public Property Work() As String
        Get
            Return _strWork
        End Get
        Set(ByVal Value As String)
            _strWork = Value
        End Set
    End Property
    Public Property Mobile() As String
        Get
            Return _strMobile
        End Get
        Set(ByVal Value As String)
            _strMobile = Value
        End Set
    End Property
    Public Property Page() As String
        Get
            Return _strPage
        End Get
        Set(ByVal Value As String)
            _strPage = Value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return _strEmail
        End Get
        Set(ByVal Value As String)
            _strEmail = Value
        End Set
    End Property
    Public Property Signature() As String
        Get
            Return _strSignature
        End Get
        Set(ByVal Value As String)
            _strSignature = Value
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return _strNotes
        End Get
        Set(ByVal Value As String)
            _strNotes = Value
        End Set
    End Property
    ''' <summary>
    ''' Passes the stored integer through unchanged.
    ''' </summary>
    Public Property UserType() As Integer
        Get
            Return _intUserType
        End Get
        Set(ByVal Value As Integer)
            _intUserType = Value
        End Set
    End Property
    Public Property LogonStatus() As Boolean
        Get
            Return _blnLogonStatus
        End Get
        Set(ByVal Value As Boolean)
            _blnLogonStatus = Value
        End Set
    End Property
    Public Property CanRunReports() As Boolean
        Get
            Return _blnCanRunReports
        End Get
        Set(ByVal Value As Boolean)
            _blnCanRunReports = Value
        End Set
    End Property
    Public Property CanRunAdminReports() As Boolean
        Get
            Return _blnCanRunAdminReports
        End Get
        Set(ByVal Value As Boolean)
            _blnCanRunAdminReports = Value
        End Set
    End Property
    Public Property ManageFunctions() As Boolean
        Get
            Return _blnManageFunctions
        End Get
        Set(ByVal Value As Boolean)
            _blnManageFunctions = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Loads the row with UserID. False when there is none (the fields then keep their values).
    ''' </summary>
    Public Function GetUserDetails() As Boolean
        Dim blnFound As Boolean = False

        ' Connecting, querying and reading all sit inside this Try, so the method returns False
        ' rather than throwing.
        Try
            Dim db As New SqlDatabase(_strConnectionString)
            ' SELECT * lets each field be read by column name below, so the column order in
            ' tbl_Users does not matter.
            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT * FROM tbl_Users WHERE UserID = @ID")
            db.AddInParameter(cmd, "@ID", DbType.Int32, _intUserID)
            Dim objReader As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
            ' Read is called once, so only the first matching row is used if several rows shared
            ' the UserID.
            If objReader.Read Then
                ' Set before any field is read: if a later ReadValue throws, the Catch returns
                ' False while the earlier fields already hold this row's values.
                blnFound = True
                _strUserFirstName = DBTools.ReadValue(objReader, "FirstName", "")
                _strUserLastName = DBTools.ReadValue(objReader, "LastName", "")
                _strUsername = DBTools.ReadValue(objReader, "Username", "")
                _strPassword = DBTools.ReadValue(objReader, "Password", "")
                _strTitle = DBTools.ReadValue(objReader, "Title", "")
                _strJobTitle = DBTools.ReadValue(objReader, "JobTitle", "")
                _strOrganisation = DBTools.ReadValue(objReader, "Organisation", "")
                ' The column is Address1, while the field and property are named Address.
                _strAddress = DBTools.ReadValue(objReader, "Address1", "")
                _strCity = DBTools.ReadValue(objReader, "City", "")
                _strState = DBTools.ReadValue(objReader, "State", "")
                _strZip = DBTools.ReadValue(objReader, "Zip", "")
                _strCountry = DBTools.ReadValue(objReader, "Country", "")
                _strHome = DBTools.ReadValue(objReader, "Home", "")
                _strWork = DBTools.ReadValue(objReader, "Work", "")
                _strMobile = DBTools.ReadValue(objReader, "Mobile", "")
                _strPage = DBTools.ReadValue(objReader, "Page", "")
                _strEmail = DBTools.ReadValue(objReader, "Email", "")
                _strSignature = DBTools.ReadValue(objReader, "Signature", "")
                _strNotes = DBTools.ReadValue(objReader, "Notes", "")
                ' The 0 passed here makes the call read as Integer to match _intUserType.
                _intUserType = DBTools.ReadValue(objReader, "UserType", 0)
                ' The False passed for each of these four flags makes the call read as Boolean to
                ' match the fields.
                _blnLogonStatus = DBTools.ReadValue(objReader, "LogonStatus", False)
                _blnCanRunReports = DBTools.ReadValue(objReader, "CanRunReports", False)
                _blnCanRunAdminReports = DBTools.ReadValue(objReader, "CanRunAdminReports", False)
                _blnManageFunctions = DBTools.ReadValue(objReader, "ManageFunctions", False)
            End If
            objReader.Close()
        Catch ex As Exception
            ' Any failure gives the same False as a user that does not exist, so callers cannot
            ' tell a missing row from a broken connection.
            blnFound = False
        End Try

        ' True only when a row was read and every field assignment finished without an exception.
        Return blnFound
    End Function

End Class
