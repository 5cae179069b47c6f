''' <summary>
''' Holds one contact row and the lookups that fill it. ConnectionString must be set before any
''' method is called, since each method builds its own SqlDatabase from it.
''' </summary>
Public Class ContactDetails

#Region "Fields"
    ''' <summary>
    ''' Each method passes this to a new SqlDatabase. It stays Nothing until ConnectionString is
    ''' set, and no method checks it before use.
    ''' </summary>
    Private _strConnectionString As String

    ''' <summary>
    ''' Guid.Empty means no contact yet. Set_ContactDetails then inserts under Guid.NewGuid and
    ''' keeps that key here, so after the first save this field holds the new row's key.
    ''' GetContactDetailsByName overwrites it with the matched contact's key.
    ''' </summary>
    Private _guidContactID As Guid

    ''' <summary>
    ''' Filled only from the DateEntered column. Set_ContactDetails fills that column on insert from
    ''' Now but does not copy the value back here.
    ''' </summary>
    Private _datDateEntered As DateTime

    ''' <summary>
    ''' Set_ContactDetails stamps the LastUpdated column with Now on every save. This field keeps
    ''' whatever was last loaded until Get_ContactDetails runs again.
    ''' </summary>
    Private _datLastUpdated As DateTime

    ''' <summary>
    ''' Sent to the database only when Set_ContactDetails inserts. An update leaves the stored
    ''' CreatedBy as it was.
    ''' </summary>
    Private _intCreatedBy As Int32

    ''' <summary>
    ''' Sent on both insert and update, so it should hold the user making the current save.
    ''' </summary>
    Private _intLastUpdatedBy As Int32

    Private _strUsername As String = ""

    ''' <summary>
    ''' Holds the result of utils1.DecryptString after a load, and it is passed through
    ''' utils1.EncryptString on each save. Callers therefore work with the form between those two
    ''' calls, not the column's stored form.
    ''' </summary>
    Private _strPassword As String = ""

    Private _blnCanLogon As Boolean = False

    Private _strSalutation As String = ""

    Private _strFirstName As String = ""

    Private _strMiddleName As String = ""

    Private _strLastName As String = ""

    Private _strKnownAs As String = ""

    ''' <summary>
    ''' This and the other Int32 ID fields start at 0. After a load, 0 also stands for a NULL
    ''' column.
    ''' </summary>
    Private _intGenderID As Int32

    Private _intMaritalID As Int32

    Private _strPostnominals As String = ""

    Private _strSpousesName As String = ""

    ''' <summary>
    ''' DateTime.MinValue here means no date. Set_ContactDetails sends it as NULL, and so it does
    ''' for Birthday and ScheduledMaintenance.
    ''' </summary>
    Private _datAnniversary As DateTime

    Private _datBirthday As DateTime

    Private _strNotes As String = ""

    Private _intOwningGroupID As Int32

    Private _intContactTypeID As Int32

    Private _intContactMethodID As Int32

    ''' <summary>
    ''' Set_ContactDetails sends these four flags as plain booleans, never NULL.
    ''' </summary>
    Private _blnDoNotPhone As Boolean = False

    Private _blnDoNotFax As Boolean = False

    Private _blnDoNotMail As Boolean = False

    Private _blnDoNotEmail As Boolean = False

    Private _intRatingID As Int32

    Private _datScheduledMaintenance As DateTime

    Private _strMaintenanceNotes As String = ""

    Private _blnIsDisabled As Boolean = False

    Private _blnToBeDeleted As Boolean = False

    Private _blnTrackName As Boolean = False

    Private _blnTrackJob As Boolean = False

    ''' <summary>
    ''' This is the only string field with no initializer, so OrganizationName is Nothing until
    ''' GetContactDetailsByName runs.
    ''' </summary>
    Private _strOrganizationName As String

    ''' <summary>
    ''' Filled only by GetContactDetailsByName. Set_ContactDetails does not write it, so changing it
    ''' has no effect on the database.
    ''' </summary>
    Private _guidOrganizationID As Guid

    ''' <summary>
    ''' Like OrganizationID, this comes only from the first row GetContactDetailsByName reads and is
    ''' never saved.
    ''' </summary>
    Private _guidAddressID As Guid

    ''' <summary>
    ''' Shared by every method, and each call overwrites the previous statement.
    ''' </summary>
    Private strSQL As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' Every method reads this when it builds its SqlDatabase, so a new value takes effect on the
    ''' next call.
    ''' </summary>
    Public Property ConnectionString() As String

        Get
            Return _strConnectionString
        End Get
        Set(Value As String)
            _strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting Guid.Empty before Set_ContactDetails makes it insert a new contact. Setting an
    ''' existing key selects the row that Get_ContactDetails loads and Set_ContactDetails updates.
    ''' </summary>
    Public Property ContactID() As Guid

        Get
            Return _guidContactID
        End Get
        Set(Value As Guid)
            _guidContactID = Value
        End Set
    End Property


    ''' <summary>
    ''' Set only by Get_ContactDetails and never written back from this class.
    ''' </summary>
    Public ReadOnly Property DateEntered() As DateTime

        Get
            ' On an instance that has never been loaded this is DateTime.MinValue, even after
            ' Set_ContactDetails has inserted the row.
            Return _datDateEntered
        End Get
    End Property


    ''' <summary>
    ''' Set only by Get_ContactDetails.
    ''' </summary>
    Public ReadOnly Property LastUpdated() As DateTime

        Get
            ' After a save this still shows the value from the last load, not the Now that was
            ' written to the row.
            Return _datLastUpdated
        End Get
    End Property


    ''' <summary>
    ''' Reaches the database only when Set_ContactDetails inserts a row.
    ''' </summary>
    Public Property CreatedBy() As Int32

        Get
            Return _intCreatedBy
        End Get
        Set(Value As Int32)
            _intCreatedBy = Value
        End Set
    End Property


    ''' <summary>
    ''' Sent with every save, both update and insert.
    ''' </summary>
    Public Property LastUpdatedBy() As Int32

        Get
            Return _intLastUpdatedBy
        End Get
        Set(Value As Int32)
            _intLastUpdatedBy = Value
        End Set
    End Property


    Public Property Username() As String

        Get
            Return _strUsername
        End Get
        Set(Value As String)
            _strUsername = Value
        End Set
    End Property


    Public Property Password() As String

        Get
            Return _strPassword
        End Get
        Set(Value As String)
            _strPassword = Value
        End Set
    End Property


    Public Property CanLogon() As Boolean

        Get
            Return _blnCanLogon
        End Get
        Set(Value As Boolean)
            _blnCanLogon = Value
        End Set
    End Property


    Public Property Salutation() As String

        Get
            Return _strSalutation
        End Get
        Set(Value As String)
            _strSalutation = Value
        End Set
    End Property


    Public Property FirstName() As String

        Get
            Return _strFirstName
        End Get
        Set(Value As String)
            _strFirstName = Value
        End Set
    End Property


    Public Property MiddleName() As String

        Get
            Return _strMiddleName
        End Get
        Set(Value As String)
            _strMiddleName = Value
        End Set
    End Property


    Public Property LastName() As String

        Get
            Return _strLastName
        End Get
        Set(Value As String)
            _strLastName = Value
        End Set
    End Property


    Public Property KnownAs() As String

        Get
            Return _strKnownAs
        End Get
        Set(Value As String)
            _strKnownAs = Value
        End Set
    End Property


    ''' <summary>
    ''' After a load, 0 can mean the column was NULL. Set_ContactDetails saves it as 0.
    ''' </summary>
    Public Property GenderID() As Int32

        Get
            Return _intGenderID
        End Get
        Set(Value As Int32)
            _intGenderID = Value
        End Set
    End Property


    Public Property MaritalID() As Int32

        Get
            Return _intMaritalID
        End Get
        Set(Value As Int32)
            _intMaritalID = Value
        End Set
    End Property


    Public Property Postnominals() As String

        Get
            Return _strPostnominals
        End Get
        Set(Value As String)
            _strPostnominals = Value
        End Set
    End Property


    Public Property SpousesName() As String

        Get
            Return _strSpousesName
        End Get
        Set(Value As String)
            _strSpousesName = Value
        End Set
    End Property


    Public Property Anniversary() As DateTime

        Get
            Return _datAnniversary
        End Get
        Set(Value As DateTime)
            _datAnniversary = Value
        End Set
    End Property


    Public Property Birthday() As DateTime

        Get
            Return _datBirthday
        End Get
        Set(Value As DateTime)
            _datBirthday = Value
        End Set
    End Property


    Public Property OwningGroupID() As Int32

        Get
            Return _intOwningGroupID
        End Get
        Set(Value As Int32)
            _intOwningGroupID = Value
        End Set
    End Property


    Public Property Notes() As String

        Get
            Return _strNotes
        End Get
        Set(Value As String)
            _strNotes = Value
        End Set
    End Property


    Public Property ContactTypeID() As Int32

        Get
            Return _intContactTypeID
        End Get
        Set(Value As Int32)
            _intContactTypeID = Value
        End Set
    End Property


    Public Property ContactMethodID() As Int32

        Get
            Return _intContactMethodID
        End Get
        Set(Value As Int32)
            _intContactMethodID = Value
        End Set
    End Property


    Public Property DoNotPhone() As Boolean

        Get
            Return _blnDoNotPhone
        End Get
        Set(Value As Boolean)
            _blnDoNotPhone = Value
        End Set
    End Property


    Public Property DoNotFax() As Boolean

        Get
            Return _blnDoNotFax
        End Get
        Set(Value As Boolean)
            _blnDoNotFax = Value
        End Set
    End Property


    Public Property DoNotMail() As Boolean

        Get
            Return _blnDoNotMail
        End Get
        Set(Value As Boolean)
            _blnDoNotMail = Value
        End Set
    End Property


    Public Property DoNotEMail() As Boolean

        Get
            Return _blnDoNotEmail
        End Get
        Set(Value As Boolean)
            _blnDoNotEmail = Value
        End Set
    End Property


    Public Property RatingID() As Int32

        Get
            Return _intRatingID
        End Get
        Set(Value As Int32)
            _intRatingID = Value
        End Set
    End Property


    Public Property ScheduledMaintenance() As DateTime

        Get
            Return _datScheduledMaintenance
        End Get
        Set(Value As DateTime)
            _datScheduledMaintenance = Value
        End Set
    End Property


    ''' <summary>
    ''' Backed by _strMaintenanceNotes. Both the loader and the saver map it to the
    ''' ScheduledMaintenanceNotes column.
    ''' </summary>
    Public Property ScheduledMaintenanceNotes() As String

        Get
            Return _strMaintenanceNotes
        End Get
        Set(Value As String)
            _strMaintenanceNotes = Value
        End Set
    End Property


    Public Property IsDisabled() As Boolean

        Get
            Return _blnIsDisabled
        End Get
        Set(Value As Boolean)
            _blnIsDisabled = Value
        End Set
    End Property


    Public Property ToBeDeleted() As Boolean

        Get
            Return _blnToBeDeleted
        End Get
        Set(Value As Boolean)
            _blnToBeDeleted = Value
        End Set
    End Property


    Public Property TrackName() As Boolean

        Get
            Return _blnTrackName
        End Get
        Set(Value As Boolean)
            _blnTrackName = Value
        End Set
    End Property


    Public Property TrackJob() As Boolean

        Get
            Return _blnTrackJob
        End Get
        Set(Value As Boolean)
            _blnTrackJob = Value
        End Set
    End Property


    ''' <summary>
    ''' After a GetContactDetailsByName match with no organization this is "". On an instance that
    ''' has never searched it is Nothing, so a test against "" alone misses that case.
    ''' </summary>
    Public Property OrganizationName() As String

        Get
            Return _strOrganizationName
        End Get
        Set(Value As String)
            _strOrganizationName = Value
        End Set
    End Property


    ''' <summary>
    ''' Stays Guid.Empty when the first matched row has no organization link, unless an earlier
    ''' search already set it.
    ''' </summary>
    Public Property OrganizationID() As Guid

        Get
            Return _guidOrganizationID
        End Get
        Set(Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property


    ''' <summary>
    ''' Filled only when the matched contact has a row in tbl_VCRMAddresses whose ParentID is its
    ''' ContactID.
    ''' </summary>
    Public Property AddressID() As Guid

        Get
            Return _guidAddressID
        End Get
        Set(Value As Guid)
            _guidAddressID = Value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Finds a contact whose e-mail address or displayed name starts with FullName. For example,
    ''' "Jane Smith" matches FirstName 'Jane' with LastName 'Smith', and "Jane Smith (Acme" also
    ''' matches when that is the organization name. Only the contact, address and organization IDs,
    ''' the organization name and the three name parts are filled. Returns False and changes no
    ''' field when nothing matches.
    ''' </summary>
    Public Function GetContactDetailsByName(FullName As String) As Boolean

        ' Becomes True only when a row is read, and the fields below are written only in that
        ' case.
        Dim blnFound As Boolean = False
        Dim sqlReader As SqlClient.SqlDataReader
        ' Only the connection string is needed here. The joins can yield one row per address and
        ' organization pair, and with no ORDER BY, which pair is read first is not fixed.
        Dim dbVCRM As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)

        ' SQL Server's default concatenation setting makes a NULL part give a NULL whole, so a
        ' contact with no MiddleName matches only the two-name forms. The forms with the
        ' organization in brackets match only when Name1 is not NULL.
        strSQL = "Select DISTINCT tbl_VCRMContact.ContactID, tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1, FirstName, MiddleName, LastName " _
        & "FROM tbl_VCRMContact " _
        & "LEFT OUTER JOIN tbl_VCRMAddresses ON " _
        & "tbl_VCRMContact.ContactID = tbl_VCRMAddresses.ParentID " _
        & "LEFT OUTER JOIN tbl_VCRMContactOrganization ON " _
        & "tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " _
        & "LEFT OUTER JOIN tbl_VCRMOrganization ON " _
        & "tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " _
        & "WHERE ((EmailAddress1 LIKE @FullName + '%') OR (EmailAddress2 LIKE @FullName + '%') OR (EmailAddress3 LIKE @FullName + '%')) " _
        & " OR (CONVERT(nvarchar(4000), FirstName + ' ' + MiddleName + ' ' + LastName + ' (' + tbl_VCRMOrganization.Name1 + ')') LIKE @FullName + '%') " _
        & "OR (CONVERT(nvarchar(4000), FirstName + ' ' + MiddleName + ' ' + LastName) LIKE @FullName + '%') " _
        & "OR (CONVERT(nvarchar(4000), FirstName + ' ' + LastName + ' (' + tbl_VCRMOrganization.Name1 + ')') LIKE @FullName + '%') " _
        & "OR (CONVERT(nvarchar(4000), FirstName + ' ' + LastName) LIKE @FullName + '%')"

        ' The statement text never changes. FullName travels only as @FullName, which all seven
        ' LIKE tests share.
        Dim sqlCommand As Common.DbCommand = dbVCRM.GetSqlStringCommand(strSQL)
        ' Nothing is sent as an empty prefix rather than DBNull, because a NULL parameter would
        ' make every LIKE test unknown. Characters such as % or _ in FullName act as LIKE
        ' wildcards.
        dbVCRM.AddInParameter(sqlCommand, "@FullName", DbType.String, If(FullName, ""))

        ' The reader must be closed before the method returns, which also releases its connection.
        sqlReader = dbVCRM.ExecuteReader(sqlCommand)
        ' Only the first matching row is used, even when several contacts share the prefix. For
        ' example, "Jo" matches both "John Smith" and "jo@…" e-mail addresses.
        If sqlReader.Read Then
            ' An empty or Nothing FullName gives the pattern '%', which matches any non-NULL
            ' e-mail or name. The method then returns True with whichever row the server reads
            ' first.
            blnFound = True

            ' A NULL column leaves the field's earlier value in place. Name1 is the exception: it
            ' resets OrganizationName to "".
            If Not (IsDBNull(sqlReader.Item("AddressID"))) Then
                ' A contact with no address keeps the previous AddressID, which is Guid.Empty on a
                ' new instance.
                _guidAddressID = sqlReader.Item("AddressID")
            End If

            If Not (IsDBNull(sqlReader.Item("Name1"))) Then
                _strOrganizationName = sqlReader.Item("Name1")
            Else
                _strOrganizationName = ""
            End If

            ' There is no Else here, unlike Name1. After a match without an organization,
            ' OrganizationName is "" while this ID still holds any value from an earlier search.
            If Not (IsDBNull(sqlReader.Item("OrganizationID"))) Then
                _guidOrganizationID = sqlReader.Item("OrganizationID")
            End If

            ' ContactID comes from tbl_VCRMContact itself, not from an outer join. The joins
            ' cannot make it NULL.
            If Not (IsDBNull(sqlReader.Item("ContactID"))) Then
                _guidContactID = sqlReader.Item("ContactID")
            End If

            If Not (IsDBNull(sqlReader.Item("FirstName"))) Then
                ' The three name parts are the same columns the WHERE clause joins into the
                ' displayed name. For "Jane Smith", FirstName becomes "Jane" and LastName becomes
                ' "Smith".
                _strFirstName = sqlReader.Item("FirstName")
            End If

            If Not (IsDBNull(sqlReader.Item("MiddleName"))) Then
                _strMiddleName = sqlReader.Item("MiddleName")
            End If

            If Not (IsDBNull(sqlReader.Item("LastName"))) Then
                _strLastName = sqlReader.Item("LastName")
            End If
        End If

        ' Closing the reader here releases the connection that ExecuteReader opened.
        sqlReader.Close()
        sqlReader = Nothing

        Return blnFound
    End Function

    ''' <summary>
    ''' Loads every column of the row whose ContactID equals the ContactID property, so that
    ''' property must be set first. Returns False and leaves all fields unchanged when no row
    ''' matches.
    ''' </summary>
    Public Function Get_ContactDetails() As Boolean
        Dim blnFound As Boolean = False
        Dim sqlReader As SqlClient.SqlDataReader
        ' utils1 is used here only to turn the stored Password column into the value kept in
        ' _strPassword.
        Dim utils As New utils1()

        ' Guid.ToString gives the 36-character hyphenated form, which SQL Server converts to
        ' uniqueidentifier for the comparison.
        strSQL = "Select * From tbl_VCRMContact Where ContactID = '" & _guidContactID.ToString & "'"

        ' This ExecuteReader overload runs strSQL exactly as written, with no parameters.
        Dim dbVCRM As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        sqlReader = dbVCRM.ExecuteReader(CommandType.Text, strSQL)

        ' The Try starts after the reader is open. The Finally therefore covers every column read
        ' and conversion below.
        Try
        ' Only the first row is read. Any later row with the same ContactID is ignored.
        If sqlReader.Read = True Then
            blnFound = True

            ' These columns and the four names below are converted without a NULL check, so a NULL
            ' in any of them throws on conversion.
            _datDateEntered = sqlReader.Item("DateEntered")
            ' LastUpdated is loaded as stored. It becomes the Now of the last save, because
            ' Set_ContactDetails writes that on every update.
            _datLastUpdated = sqlReader.Item("LastUpdated")
            _intCreatedBy = sqlReader.Item("CreatedBy")
            _intLastUpdatedBy = sqlReader.Item("LastUpdatedBy")

            ' When Username, CanLogon, Anniversary, Birthday or ScheduledMaintenance is NULL, the
            ' field keeps its earlier value. On a new instance that is "", False or
            ' DateTime.MinValue. The other nullable columns reset to 0, "" or False.
            If Not IsDBNull(sqlReader.Item("Username")) Then
                _strUsername = sqlReader.Item("Username")
            End If

            ' A NULL Password keeps the field's earlier value, "" on a new instance. The next save
            ' then passes that "" through EncryptString.
            If Not IsDBNull(sqlReader.Item("Password")) Then
                ' The stored value goes through utils1.DecryptString before it reaches Password.
                _strPassword = utils.DecryptString(sqlReader.Item("Password"))
            End If

            If Not IsDBNull(sqlReader.Item("CanLogon")) Then
                _blnCanLogon = sqlReader.Item("CanLogon")
            End If

            _strSalutation = sqlReader.Item("Salutation")
            _strFirstName = sqlReader.Item("FirstName")
            _strMiddleName = sqlReader.Item("MiddleName")
            _strLastName = sqlReader.Item("LastName")

            ' KnownAs and the other nullable string columns map NULL to "". Set_ContactDetails
            ' then writes that "" back, so after one load and save a NULL column holds an empty
            ' string.
            If Not (IsDBNull(sqlReader.Item("KnownAs"))) Then
                _strKnownAs = sqlReader.Item("KnownAs")
            Else
                _strKnownAs = ""
            End If
            ' NULL becomes 0 here, and Set_ContactDetails sends the Int32 as it is. A load
            ' followed by a save therefore turns a NULL GenderID into 0 in the row, and the same
            ' holds for the other ID columns below.
            If Not (IsDBNull(sqlReader.Item("GenderID"))) Then
                _intGenderID = sqlReader.Item("GenderID")
            Else
                _intGenderID = 0
            End If
            If Not (IsDBNull(sqlReader.Item("MaritalID"))) Then
                _intMaritalID = sqlReader.Item("MaritalID")
            Else
                _intMaritalID = 0
            End If
            If Not (IsDBNull(sqlReader.Item("Postnominals"))) Then
                _strPostnominals = sqlReader.Item("Postnominals")
            Else
                _strPostnominals = ""
            End If
            If Not (IsDBNull(sqlReader.Item("SpousesName"))) Then
                _strSpousesName = sqlReader.Item("SpousesName")
            Else
                _strSpousesName = ""
            End If
            ' Round trip: a NULL Anniversary leaves the field at DateTime.MinValue on a new
            ' instance. The saver turns MinValue back into NULL, so the column stays NULL through
            ' a load and save.
            If Not (IsDBNull(sqlReader.Item("Anniversary"))) Then
                _datAnniversary = sqlReader.Item("Anniversary")
            End If
            If Not (IsDBNull(sqlReader.Item("Birthday"))) Then
                _datBirthday = sqlReader.Item("Birthday")
            End If
            If Not (IsDBNull(sqlReader.Item("Notes"))) Then
                _strNotes = sqlReader.Item("Notes")
            Else
                _strNotes = ""
            End If
            ' OwningGroupID resets to 0 on NULL. The next save stores that 0.
            If Not (IsDBNull(sqlReader.Item("OwningGroupID"))) Then
                _intOwningGroupID = sqlReader.Item("OwningGroupID")
            Else
                _intOwningGroupID = 0
            End If
            If Not (IsDBNull(sqlReader.Item("ContactTypeID"))) Then
                _intContactTypeID = sqlReader.Item("ContactTypeID")
            Else
                _intContactTypeID = 0
            End If
            If Not (IsDBNull(sqlReader.Item("ContactMethodID"))) Then
                _intContactMethodID = sqlReader.Item("ContactMethodID")
            Else
                _intContactMethodID = 0
            End If
            ' The DoNot flags reset to False on NULL, so a NULL column reads the same as an
            ' explicit False. It is saved back as False.
            If Not (IsDBNull(sqlReader.Item("DoNotPhone"))) Then
                _blnDoNotPhone = sqlReader.Item("DoNotPhone")
            Else
                _blnDoNotPhone = False
            End If
            If Not (IsDBNull(sqlReader.Item("DoNotFax"))) Then
                _blnDoNotFax = sqlReader.Item("DoNotFax")
            Else
                _blnDoNotFax = False
            End If
            If Not (IsDBNull(sqlReader.Item("DoNotMail"))) Then
                _blnDoNotMail = sqlReader.Item("DoNotMail")
            Else
                _blnDoNotMail = False
            End If
            If Not (IsDBNull(sqlReader.Item("DoNotEmail"))) Then
                _blnDoNotEmail = sqlReader.Item("DoNotEmail")
            Else
                _blnDoNotEmail = False
            End If
            If Not (IsDBNull(sqlReader.Item("RatingID"))) Then
                _intRatingID = sqlReader.Item("RatingID")
            Else
                _intRatingID = 0
            End If
            ' Same rule as Anniversary. A NULL stays NULL through a load and save only while the
            ' field still holds DateTime.MinValue.
            If Not (IsDBNull(sqlReader.Item("ScheduledMaintenance"))) Then
                _datScheduledMaintenance = sqlReader.Item("ScheduledMaintenance")
            End If
            If Not (IsDBNull(sqlReader.Item("ScheduledMaintenanceNotes"))) Then
                _strMaintenanceNotes = sqlReader.Item("ScheduledMaintenanceNotes")
            Else
                _strMaintenanceNotes = ""
            End If
            ' IsDisabled and ToBeDeleted are loaded and saved as plain flags. No method in this
            ' class acts on either one.
            If Not (IsDBNull(sqlReader.Item("IsDisabled"))) Then
                _blnIsDisabled = sqlReader.Item("IsDisabled")
            Else
                _blnIsDisabled = False
            End If
            If Not (IsDBNull(sqlReader.Item("ToBeDeleted"))) Then
                _blnToBeDeleted = sqlReader.Item("ToBeDeleted")
            Else
                _blnToBeDeleted = False
            End If
            If Not (IsDBNull(sqlReader.Item("TrackName"))) Then
                _blnTrackName = sqlReader.Item("TrackName")
            Else
                _blnTrackName = False
            End If
            If Not (IsDBNull(sqlReader.Item("TrackJob"))) Then
                _blnTrackJob = sqlReader.Item("TrackJob")
            Else
                _blnTrackJob = False
            End If
        End If

        Finally
        ' This runs even when a conversion above throws. The exception reaches the caller with the
        ' reader already closed.
        sqlReader.Close()
        sqlReader = Nothing
        End Try

        ' False also means the instance still holds any values from earlier loads or assignments.
        Return blnFound
    End Function

    ''' <summary>
    ''' True when a row with this ContactID exists. No field of this instance is changed apart from
    ''' strSQL.
    ''' </summary>
    Public Function IsUpdateRecord(ContactID As Guid) As Boolean
        Dim blnFound As Boolean = False
        ' Same Guid-to-text comparison as Get_ContactDetails. Only the key column is fetched,
        ' since only whether a row exists matters.
        strSQL = "Select ContactID From tbl_VCRMContact Where ContactID = '" & ContactID.ToString & "'"

        Dim sqlReader As SqlClient.SqlDataReader
        Dim dbVCRM As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        sqlReader = dbVCRM.ExecuteReader(CommandType.Text, strSQL)

        If sqlReader.Read Then
            ' Any number of matching rows gives the same True.
            blnFound = True
        End If

        sqlReader.Close()
        sqlReader = Nothing
        ' Set_ContactDetails uses this result to choose between its update and insert statements.
        Return blnFound
    End Function

    ''' <summary>
    ''' Updates the row for ContactID, or inserts one (under a new ContactID when it is empty). The
    ''' password is stored through utils1.EncryptString, which Get_ContactDetails undoes.
    ''' </summary>
    Public Sub Set_ContactDetails()
        ' utils1 is used here only to turn Password into the value sent to the Password column.
        Dim utils As New utils1()
        Dim dbVCRM As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        ' AndAlso skips the lookup when ContactID is empty, so a new contact costs one database
        ' call instead of two. A non-empty key that the lookup does not find is inserted under
        ' that same key.
        Dim blnUpdate As Boolean = Not _guidContactID.Equals(Guid.Empty) AndAlso IsUpdateRecord(_guidContactID)

        ' The update text has no ContactID, CreatedBy or DateEntered assignment. Those columns
        ' keep their values from the original insert.
        If blnUpdate Then
            strSQL = "Update tbl_VCRMContact Set Username = @Username, Password = @Password, CanLogon = @CanLogon, Salutation = @Salutation, " _
                   & "FirstName = @FirstName, MiddleName = @MiddleName, LastName = @LastName, KnownAs = @KnownAs, Postnominals = @Postnominals, " _
                   & "SpousesName = @SpousesName, GenderID = @GenderID, MaritalID = @MaritalID, RatingID = @RatingID, ContactTypeID = @ContactTypeID, " _
                   & "ContactMethodID = @ContactMethodID, OwningGroupID = @OwningGroupID, Anniversary = @Anniversary, Birthday = @Birthday, Notes = @Notes, " _
                   & "DoNotPhone = @DoNotPhone, DoNotFax = @DoNotFax, DoNotMail = @DoNotMail, DoNotEmail = @DoNotEmail, IsDisabled = @IsDisabled, " _
                   & "ToBeDeleted = @ToBeDeleted, TrackName = @TrackName, TrackJob = @TrackJob, ScheduledMaintenance = @ScheduledMaintenance, " _
                   & "ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated " _
                   & "Where ContactID = @ContactID"
        Else
            ' The key is set before the parameters are built, so @ContactID and this instance hold
            ' the same new key once the insert runs.
            If _guidContactID.Equals(Guid.Empty) Then _guidContactID = Guid.NewGuid
            ' DateEntered and LastUpdated both take @LastUpdated, so a new row starts with both
            ' stamps equal.
            strSQL = "Insert Into tbl_VCRMContact (ContactID, Username, Password, CanLogon, Salutation, FirstName, MiddleName, LastName, KnownAs, " _
                   & "Postnominals, SpousesName, GenderID, MaritalID, RatingID, ContactTypeID, ContactMethodID, OwningGroupID, Anniversary, Birthday, " _
                   & "Notes, DoNotPhone, DoNotFax, DoNotMail, DoNotEmail, IsDisabled, ToBeDeleted, TrackName, TrackJob, ScheduledMaintenance, " _
                   & "ScheduledMaintenanceNotes, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated) Values (@ContactID, @Username, @Password, " _
                   & "@CanLogon, @Salutation, @FirstName, @MiddleName, @LastName, @KnownAs, @Postnominals, @SpousesName, @GenderID, @MaritalID, " _
                   & "@RatingID, @ContactTypeID, @ContactMethodID, @OwningGroupID, @Anniversary, @Birthday, @Notes, @DoNotPhone, @DoNotFax, " _
                   & "@DoNotMail, @DoNotEmail, @IsDisabled, @ToBeDeleted, @TrackName, @TrackJob, @ScheduledMaintenance, @ScheduledMaintenanceNotes, " _
                   & "@CreatedBy, @LastUpdatedBy, @LastUpdated, @LastUpdated)"
        End If

        ' Parameters are added by name, so their order here need not follow the column list in
        ' either statement.
        Dim sqlCommand As Common.DbCommand = dbVCRM.GetSqlStringCommand(strSQL)
        ' On update this is the WHERE key. On insert it becomes the new row's key.
        dbVCRM.AddInParameter(sqlCommand, "@ContactID", DbType.Guid, _guidContactID)
        dbVCRM.AddInParameter(sqlCommand, "@Username", DbType.String, _strUsername)
        ' EncryptString is called on every save, including when Password is "". Every save
        ' therefore rewrites the Password column.
        dbVCRM.AddInParameter(sqlCommand, "@Password", DbType.String, utils.EncryptString(_strPassword))
        dbVCRM.AddInParameter(sqlCommand, "@CanLogon", DbType.Boolean, _blnCanLogon)
        dbVCRM.AddInParameter(sqlCommand, "@Salutation", DbType.String, _strSalutation)
        dbVCRM.AddInParameter(sqlCommand, "@FirstName", DbType.String, _strFirstName)
        dbVCRM.AddInParameter(sqlCommand, "@MiddleName", DbType.String, _strMiddleName)
        dbVCRM.AddInParameter(sqlCommand, "@LastName", DbType.String, _strLastName)
        dbVCRM.AddInParameter(sqlCommand, "@KnownAs", DbType.String, _strKnownAs)
        dbVCRM.AddInParameter(sqlCommand, "@Postnominals", DbType.String, _strPostnominals)
        dbVCRM.AddInParameter(sqlCommand, "@SpousesName", DbType.String, _strSpousesName)
        ' The ID fields are sent as their Int32 values, so 0 is stored as 0, never as NULL.
        dbVCRM.AddInParameter(sqlCommand, "@GenderID", DbType.Int32, _intGenderID)
        dbVCRM.AddInParameter(sqlCommand, "@MaritalID", DbType.Int32, _intMaritalID)
        dbVCRM.AddInParameter(sqlCommand, "@RatingID", DbType.Int32, _intRatingID)
        dbVCRM.AddInParameter(sqlCommand, "@ContactTypeID", DbType.Int32, _intContactTypeID)
        dbVCRM.AddInParameter(sqlCommand, "@ContactMethodID", DbType.Int32, _intContactMethodID)
        dbVCRM.AddInParameter(sqlCommand, "@OwningGroupID", DbType.Int32, _intOwningGroupID)
        ' An unset date (0001-01-01) is stored as NULL, which the loader leaves unset.
        dbVCRM.AddInParameter(sqlCommand, "@Anniversary", DbType.DateTime, If(_datAnniversary = DateTime.MinValue, DBNull.Value, CObj(_datAnniversary)))
        dbVCRM.AddInParameter(sqlCommand, "@Birthday", DbType.DateTime, If(_datBirthday = DateTime.MinValue, DBNull.Value, CObj(_datBirthday)))
        dbVCRM.AddInParameter(sqlCommand, "@Notes", DbType.String, _strNotes)
        dbVCRM.AddInParameter(sqlCommand, "@DoNotPhone", DbType.Boolean, _blnDoNotPhone)
        dbVCRM.AddInParameter(sqlCommand, "@DoNotFax", DbType.Boolean, _blnDoNotFax)
        dbVCRM.AddInParameter(sqlCommand, "@DoNotMail", DbType.Boolean, _blnDoNotMail)
        dbVCRM.AddInParameter(sqlCommand, "@DoNotEmail", DbType.Boolean, _blnDoNotEmail)
        dbVCRM.AddInParameter(sqlCommand, "@IsDisabled", DbType.Boolean, _blnIsDisabled)
        dbVCRM.AddInParameter(sqlCommand, "@ToBeDeleted", DbType.Boolean, _blnToBeDeleted)
        dbVCRM.AddInParameter(sqlCommand, "@TrackName", DbType.Boolean, _blnTrackName)
        dbVCRM.AddInParameter(sqlCommand, "@TrackJob", DbType.Boolean, _blnTrackJob)
        ' Same MinValue-to-NULL rule as Anniversary and Birthday.
        dbVCRM.AddInParameter(sqlCommand, "@ScheduledMaintenance", DbType.DateTime, If(_datScheduledMaintenance = DateTime.MinValue, DBNull.Value, CObj(_datScheduledMaintenance)))
        dbVCRM.AddInParameter(sqlCommand, "@ScheduledMaintenanceNotes", DbType.String, _strMaintenanceNotes)
        ' Only the insert text uses @CreatedBy, so this parameter is added only on that path.
        If Not blnUpdate Then dbVCRM.AddInParameter(sqlCommand, "@CreatedBy", DbType.Int32, _intCreatedBy)
        dbVCRM.AddInParameter(sqlCommand, "@LastUpdatedBy", DbType.Int32, _intLastUpdatedBy)
        ' Now is the local clock of the machine running this code. It is not copied into
        ' _datLastUpdated, so LastUpdated keeps its loaded value until the next load.
        dbVCRM.AddInParameter(sqlCommand, "@LastUpdated", DbType.DateTime, Now)
        ' Nothing is returned to the caller. A failure reaches the caller only as an exception
        ' from ExecuteNonQuery.
        dbVCRM.ExecuteNonQuery(sqlCommand)
    End Sub
#End Region

End Class
