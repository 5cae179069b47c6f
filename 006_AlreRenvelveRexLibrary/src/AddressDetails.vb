' Holds one row of tbl_VCRMAddresses in memory and moves it to and from SQL Server through the
' Enterprise Library SqlDatabase wrapper. A caller sets ConnectionString, ParentID and
' ParentTypeID, plus either AddressID or AddressNumber. It then calls Get_AddressDetails to fill
' the fields, or sets the fields and calls Set_AddressDetails to write them. Set_AddressDetails
' uses IsUpdateRecord to choose between UPDATE and INSERT, Clear_IsMailingAddress_Status to reset
' the parent's mailing flags, and Get_NextAddressNumber to number new rows. Loading calls
' SetStateName and SetCountryName to resolve lookup names. Each method builds its own SqlDatabase
' from ConnectionString and writes its query text into the shared strSQL field.
Imports System.Data.SqlTypes
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient


''' <summary>
''' Each instance stands for a single address row; it keeps no open connection between calls, only
''' the connection string and the field values.
''' </summary>
Public Class AddressDetails
#Region " Private Members "
    ''' <summary>
    ''' Must be set before any method is called, because every method builds a new SqlDatabase from
    ''' this value.
    ''' </summary>
    Private _strConnectionString As String

    ''' <summary>
    ''' Guid.Empty means the row's ID is not known yet. Loading and IsUpdateRecord then match on
    ''' AddressNumber instead, and an insert assigns a new Guid.
    ''' </summary>
    Private _guidAddressID As Guid
    ''' <summary>
    ''' Only Get_AddressDetails fills these two dates. Saving writes Now to the columns but does not
    ''' copy it back here.
    ''' </summary>
    Private _datDateEntered As DateTime
    Private _datLastUpdated As DateTime
    Private _intCreatedBy As Integer
    Private _intLastUpdatedBy As Integer

    ''' <summary>
    ''' ParentID and ParentTypeID together identify the owning record. Every query filters on
    ''' ParentID, and all except Clear_IsMailingAddress_Status also filter on ParentTypeID.
    ''' </summary>
    Private _guidParentID As Guid
    Private _intParentTypeID As Integer
    ''' <summary>
    ''' Serves as the lookup key when AddressID is empty. On insert, a value below 1 is replaced by
    ''' Get_NextAddressNumber.
    ''' </summary>
    Private _intAddressNumber As Integer
    Private _intAddressTypeID As Integer

    Private _strAddressName As String = ""
    Private _strAddress1 As String = ""
    Private _strAddress2 As String = ""
    Private _strAddress3 As String = ""
    Private _strCity As String = ""
    Private _intStateID As Integer
    ''' <summary>
    ''' StateName and CountryName start as Nothing, not "", and are filled only by the lookup
    ''' methods or the setters. Set_AddressDetails never writes them.
    ''' </summary>
    Private _strStateName As String
    Private _intCountryID As Integer
    Private _strCountryName As String
    Private _strZip As String = ""

    Private _strEmailAddress1 As String = ""
    Private _strEmailAddress2 As String = ""
    Private _strEmailAddress3 As String = ""
    Private _strTelephone1 As String = ""
    Private _strTelephone2 As String = ""
    Private _strTelephone3 As String = ""
    Private _strFax1 As String = ""
    Private _strFax2 As String = ""
    Private _strWebSiteURL As String = ""
    Private _strFTPSiteURL As String = ""

    ''' <summary>
    ''' Starts as DateTime.MinValue. The loader leaves it unchanged when the column is NULL, and
    ''' saving turns MinValue back into NULL.
    ''' </summary>
    Private _datScheduledMaintenance As DateTime
    Private _strMaintenanceNotes As String = ""

    Private _blnIsPrivate As Boolean = False
    Private _blnIsMailingAddress As Boolean = False
    Private _blnIsDisabled As Boolean = False
    Private _blnLinkToOrganization As Boolean = False

    ''' <summary>
    ''' Scratch buffer for query text that every method overwrites. No method reads a value left by
    ''' another, so it carries no state between calls.
    ''' </summary>
    Private strSQL As String
#End Region
#Region " Public Properties "

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    Public Property AddressID() As Guid
        Get
            Return _guidAddressID
        End Get
        Set(ByVal Value As Guid)
            _guidAddressID = Value
        End Set
    End Property

    Public Property AddressTypeID() As Integer
        Get
            Return _intAddressTypeID
        End Get
        Set(ByVal Value As Integer)
            _intAddressTypeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only for callers and filled only by Get_AddressDetails, so on a new or just-saved
    ''' object it is the last value loaded, or MinValue.
    ''' </summary>
    Public ReadOnly Property DateEntered() As DateTime
        Get
            Return _datDateEntered
        End Get
    End Property

    Public ReadOnly Property LastUpdated() As DateTime
        Get
            Return _datLastUpdated
        End Get
    End Property

    Public Property CreatedBy() As Integer
        Get
            Return _intCreatedBy
        End Get
        Set(ByVal Value As Integer)
            _intCreatedBy = Value
        End Set
    End Property

    Public Property LastUpdatedBy() As Integer
        Get
            Return _intLastUpdatedBy
        End Get
        Set(ByVal Value As Integer)
            _intLastUpdatedBy = Value
        End Set
    End Property

    Public Property ParentID() As Guid
        Get
            Return _guidParentID
        End Get
        Set(ByVal Value As Guid)
            _guidParentID = Value
        End Set
    End Property

    Public Property ParentTypeID() As Integer
        Get
            Return _intParentTypeID
        End Get
        Set(ByVal Value As Integer)
            _intParentTypeID = Value
        End Set
    End Property

    Public Property AddressNumber() As Integer
        Get
            Return _intAddressNumber
        End Get
        Set(ByVal Value As Integer)
            _intAddressNumber = Value
        End Set
    End Property

    Public Property AddressName() As String
        Get
            Return _strAddressName
        End Get
        Set(ByVal Value As String)
            _strAddressName = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return _strAddress1
        End Get
        Set(ByVal Value As String)
            _strAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return _strAddress2
        End Get
        Set(ByVal Value As String)
            _strAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Return _strAddress3
        End Get
        Set(ByVal Value As String)
            _strAddress3 = Value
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

    Public Property StateID() As Integer
        Get
            Return _intStateID
        End Get
        Set(ByVal Value As Integer)
            _intStateID = Value
        End Set
    End Property

    ''' <summary>
    ''' Not persisted. When a loaded row has a non-null StateID, SetStateName overwrites whatever
    ''' was set here.
    ''' </summary>
    Public Property StateName() As String
        Get
            Return _strStateName
        End Get
        Set(ByVal Value As String)
            _strStateName = Value
        End Set
    End Property

    Public Property CountryID() As Integer
        Get
            Return _intCountryID
        End Get
        Set(ByVal Value As Integer)
            _intCountryID = Value
        End Set
    End Property

    Public Property CountryName() As String
        Get
            Return _strCountryName
        End Get
        Set(ByVal Value As String)
            _strCountryName = Value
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

    Public Property EmailAddress1() As String
        Get
            Return _strEmailAddress1
        End Get
        Set(ByVal Value As String)
            _strEmailAddress1 = Value
        End Set
    End Property

    Public Property EmailAddress2() As String
        Get
            Return _strEmailAddress2
        End Get
        Set(ByVal Value As String)
            _strEmailAddress2 = Value
        End Set
    End Property

    Public Property EmailAddress3() As String
        Get
            Return _strEmailAddress3
        End Get
        Set(ByVal Value As String)
            _strEmailAddress3 = Value
        End Set
    End Property

    Public Property Telephone1() As String
        Get
            Return _strTelephone1
        End Get
        Set(ByVal Value As String)
            _strTelephone1 = Value
        End Set
    End Property

    Public Property Telephone2() As String
        Get
            Return _strTelephone2
        End Get
        Set(ByVal Value As String)
            _strTelephone2 = Value
        End Set
    End Property

    Public Property Telephone3() As String
        Get
            Return _strTelephone3
        End Get
        Set(ByVal Value As String)
            _strTelephone3 = Value
        End Set
    End Property

    Public Property Fax1() As String
        Get
            Return _strFax1
        End Get
        Set(ByVal Value As String)
            _strFax1 = Value
        End Set
    End Property

    Public Property Fax2() As String
        Get
            Return _strFax2
        End Get
        Set(ByVal Value As String)
            _strFax2 = Value
        End Set
    End Property

    Public Property WebSiteURL() As String
        Get
            Return _strWebSiteURL
        End Get
        Set(ByVal Value As String)
            _strWebSiteURL = Value
        End Set
    End Property

    Public Property FTPSiteURL() As String
        Get
            Return _strFTPSiteURL
        End Get
        Set(ByVal Value As String)
            _strFTPSiteURL = Value
        End Set
    End Property

    Public Property ScheduledMaintenance() As DateTime
        Get
            Return _datScheduledMaintenance
        End Get
        Set(ByVal Value As DateTime)
            _datScheduledMaintenance = Value
        End Set
    End Property

    Public Property MaintenanceNotes() As String
        Get
            Return _strMaintenanceNotes
        End Get
        Set(ByVal Value As String)
            _strMaintenanceNotes = Value
        End Set
    End Property

    Public Property IsPrivate() As Boolean
        Get
            Return _blnIsPrivate
        End Get
        Set(ByVal Value As Boolean)
            _blnIsPrivate = Value
        End Set
    End Property

    ''' <summary>
    ''' When this is True at save time, Set_AddressDetails first clears IsMailingAddress on every
    ''' row of the same ParentID, so this row ends as the parent's only mailing address.
    ''' </summary>
    Public Property IsMailingAddress() As Boolean
        Get
            Return _blnIsMailingAddress
        End Get
        Set(ByVal Value As Boolean)
            _blnIsMailingAddress = Value
        End Set
    End Property

    Public Property IsDisabled() As Boolean
        Get
            Return _blnIsDisabled
        End Get
        Set(ByVal Value As Boolean)
            _blnIsDisabled = Value
        End Set
    End Property

    Public Property LinkToOrganization() As Boolean
        Get
            Return _blnLinkToOrganization
        End Get
        Set(ByVal Value As Boolean)
            _blnLinkToOrganization = Value
        End Set
    End Property
#End Region
#Region " Public Methods "
    'This method is used to return the details from the DB based on the GUID passed into it.
    Public Function Get_AddressDetails() As Boolean
        ' Stays False when no row matches. In that case every field keeps its previous value
        ' instead of being reset.
        Dim blnResult As Boolean = False
        ' With no AddressID the row is found by position. For example, ParentTypeID 2 and
        ' AddressNumber 3 select the parent's third address. IsUpdateRecord uses the same two
        ' keys, so both methods agree on which row is meant.
        If _guidAddressID.Equals(Guid.Empty) Then
            strSQL = "Select * From tbl_VCRMAddresses Where ParentID = '" & _guidParentID.ToString & "'  And ParentTypeID = " & _intParentTypeID & " And AddressNumber = " & _intAddressNumber
        Else
            strSQL = "Select * From tbl_VCRMAddresses Where ParentID = '" & _guidParentID.ToString & "'  And ParentTypeID = " & _intParentTypeID & " And AddressID = '" & _guidAddressID.ToString() & "'"
        End If


        ' The reader is opened before Try. If ExecuteReader itself throws, there is nothing to
        ' close and the exception goes to the caller.
        Dim dbTempDatabase As New SqlDatabase(_strConnectionString)
        Dim objReader As SqlDataReader = DirectCast(dbTempDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        Try

        ' Only the first matching row is read. Any further matches are ignored.
        If objReader.Read() Then
            blnResult = True

            ' These key and audit columns are cast without a DBNull check, so a NULL in any of
            ' them throws InvalidCastException. The Finally block still closes the reader.
            _guidAddressID = CType(objReader("AddressID"), Guid)
            _datDateEntered = CType(objReader("DateEntered"), DateTime)
            _datLastUpdated = CType(objReader("LastUpdated"), DateTime)
            _intCreatedBy = CType(objReader("CreatedBy"), Integer)
            _intLastUpdatedBy = CType(objReader("LastUpdatedBy"), Integer)
            _guidParentID = CType(objReader("ParentID"), Guid)
            _intParentTypeID = CType(objReader("ParentTypeID"), Integer)
            _intAddressNumber = CType(objReader("AddressNumber"), Integer)

            ' AddressTypeID is also cast directly, so this column must not be NULL.
            _intAddressTypeID = CType(objReader("AddressTypeID"), Integer)
            ' Each nullable text column becomes "" when NULL, so these string properties never
            ' return Nothing after a successful load.
            If Not (IsDBNull(objReader("AddressName"))) Then
                _strAddressName = CType(objReader("AddressName"), String)
            Else
                _strAddressName = ""
            End If
            If Not (IsDBNull(objReader("Address1"))) Then
                _strAddress1 = CType(objReader("Address1"), String)
            Else
                _strAddress1 = ""
            End If
            If Not (IsDBNull(objReader("Address2"))) Then
                _strAddress2 = CType(objReader("Address2"), String)
            Else
                _strAddress2 = ""
            End If
            If Not (IsDBNull(objReader("Address3"))) Then
                _strAddress3 = CType(objReader("Address3"), String)
            Else
                _strAddress3 = ""
            End If
            If Not (IsDBNull(objReader("City"))) Then
                _strCity = CType(objReader("City"), String)
            Else
                _strCity = ""
            End If
            ' When StateID is NULL, StateID becomes 0 but StateName keeps whatever it held before.
            ' SetStateName runs its own query while this reader is still open.
            If Not (IsDBNull(objReader("StateID"))) Then
                _intStateID = CType(objReader("StateID"), Integer)
                SetStateName()
            Else
                _intStateID = 0
            End If
            ' Same pattern as StateID: CountryName is refreshed only for a non-null CountryID and
            ' is otherwise left as it was.
            If Not (IsDBNull(objReader("CountryID"))) Then
                _intCountryID = CType(objReader("CountryID"), Integer)
                SetCountryName()
            Else
                _intCountryID = 0
            End If

            If Not (IsDBNull(objReader("Zip"))) Then
                _strZip = CType(objReader("Zip"), String)
            Else
                _strZip = ""
            End If

            If Not (IsDBNull(objReader("EmailAddress1"))) Then
                _strEmailAddress1 = CType(objReader("EmailAddress1"), String)
            Else
                _strEmailAddress1 = ""
            End If
            If Not (IsDBNull(objReader("EmailAddress2"))) Then
                _strEmailAddress2 = CType(objReader("EmailAddress2"), String)
            Else
                _strEmailAddress2 = ""
            End If
            If Not (IsDBNull(objReader("EmailAddress3"))) Then
                _strEmailAddress3 = CType(objReader("EmailAddress3"), String)
            Else
                _strEmailAddress3 = ""
            End If

            If Not (IsDBNull(objReader("Telephone1"))) Then
                _strTelephone1 = CType(objReader("Telephone1"), String)
            Else
                _strTelephone1 = ""
            End If
            If Not (IsDBNull(objReader("Telephone2"))) Then
                _strTelephone2 = CType(objReader("Telephone2"), String)
            Else
                _strTelephone2 = ""
            End If
            If Not (IsDBNull(objReader("Telephone3"))) Then
                _strTelephone3 = CType(objReader("Telephone3"), String)
            Else
                _strTelephone3 = ""
            End If

            If Not (IsDBNull(objReader("Fax1"))) Then
                _strFax1 = CType(objReader("Fax1"), String)
            Else
                _strFax1 = ""
            End If
            If Not (IsDBNull(objReader("Fax2"))) Then
                _strFax2 = CType(objReader("Fax2"), String)
            Else
                _strFax2 = ""
            End If

            If Not (IsDBNull(objReader("WebSiteURL"))) Then
                If CType(objReader("WebSiteURL"), String) <> "" Then
                    If InStr(CType(objReader("WebSiteURL"), String), "http://") <> 0 OrElse InStr(CType(objReader("WebSiteURL"), String), "https://") <> 0 Then
                        _strWebSiteURL = CType(objReader("WebSiteURL"), String)
                    Else
                        _strWebSiteURL = "http://" & CType(objReader("WebSiteURL"), String)
                    End If
                Else
                    _strWebSiteURL = ""
                End If
            Else
                _strWebSiteURL = ""
            End If
            ' Unlike WebSiteURL, the FTP address gets no prefix and is stored exactly as read.
            If Not (IsDBNull(objReader("FTPSiteURL"))) Then
                _strFTPSiteURL = CType(objReader("FTPSiteURL"), String)
            Else
                _strFTPSiteURL = ""
            End If

            ' On NULL the field keeps its earlier value, which is MinValue on a fresh object but a
            ' previous row's date on a reused one.
            If Not (IsDBNull(objReader("ScheduledMaintenance"))) Then
                _datScheduledMaintenance = CType(objReader("ScheduledMaintenance"), DateTime)
            Else
                'Nothing to do in this case
            End If
            ' The column ScheduledMaintenanceNotes feeds the MaintenanceNotes property.
            ' Set_AddressDetails writes it back under the same column name.
            If Not (IsDBNull(objReader("ScheduledMaintenanceNotes"))) Then
                _strMaintenanceNotes = CType(objReader("ScheduledMaintenanceNotes"), String)
            Else
                _strMaintenanceNotes = ""
            End If

            ' NULL bit columns are read as False, matching the field defaults.
            If Not (IsDBNull(objReader("IsPrivate"))) Then
                _blnIsPrivate = CType(objReader("IsPrivate"), Boolean)
            Else
                _blnIsPrivate = False
            End If

            If Not (IsDBNull(objReader("IsMailingAddress"))) Then
                _blnIsMailingAddress = CType(objReader("IsMailingAddress"), Boolean)
            Else
                _blnIsMailingAddress = False
            End If

            If Not (IsDBNull(objReader("IsDisabled"))) Then
                _blnIsDisabled = CType(objReader("IsDisabled"), Boolean)
            Else
                _blnIsDisabled = False
            End If

            If Not (IsDBNull(objReader("LinkToOrganization"))) Then
                _blnLinkToOrganization = CType(objReader("LinkToOrganization"), Boolean)
            Else
                _blnLinkToOrganization = False
            End If

        End If
        Finally
            ' Runs whether the row was found, missing, or a cast failed, so the reader and its
            ' connection are released in every case.
            objReader.Close()
            objReader = Nothing
        End Try
        Return blnResult
    End Function
    ''' <summary>
    ''' This function will get the next available addres number to be used when a new address need to be linked to a parent record.
    ''' </summary>
    ''' <returns>
    ''' Returns an Integer value (the number after the highest address number used for that parent record)
    ''' </returns>
    Public Function Get_NextAddressNumber() As Integer
        ' Returned when the parent has no address rows at all, whatever its ParentTypeID.
        Dim intResult As Integer = 3
        ' TOP 1 with descending order yields the parent's highest AddressNumber, or no row when
        ' there are none.
        strSQL = "Select Top 1 AddressNumber From tbl_VCRMAddresses Where ParentID = '" & _guidParentID.ToString & "' And ParentTypeID = " & _intParentTypeID & " Order By AddressNumber DESC"

        Dim dbTempDatabase As New SqlDatabase(_strConnectionString)
        Dim objReader As SqlDataReader = DirectCast(dbTempDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' For ParentTypeID 1, the number is at least 2: a highest of 1 gives 2 and a highest of 5
        ' gives 6. For ParentTypeID 2, it is at least 3: a highest of 2 gives 3. Any other type
        ' gets highest plus one, so a highest of 7 gives 8.
        If objReader.Read() Then
            If _intParentTypeID = 1 Then
                If CType(objReader("AddressNumber"), Integer) < 2 Then
                    intResult = 2
                Else
                    intResult = CType(objReader("AddressNumber"), Integer) + 1
                End If
            ElseIf _intParentTypeID = 2 Then
                If CType(objReader("AddressNumber"), Integer) < 3 Then
                    intResult = 3
                Else
                    intResult = CType(objReader("AddressNumber"), Integer) + 1
                End If
            Else
                intResult = CType(objReader("AddressNumber"), Integer) + 1
            End If
        End If

        ' Closed without a Try block. The reader is released here only when the reads above
        ' complete.
        objReader.Close()
        objReader = Nothing
        Return intResult
    End Function
    'This method will run checks against the parent record ID to remove any addresses randomly set as the mailing address when none should be.
    'There should only be ONE mailing address link to a parent for that address with Is_MailingAddress = 1 set.
    Public Sub Clear_IsMailingAddress_Status()
        ' Filters only on ParentID, so it clears the flag on the parent's rows of every
        ' ParentTypeID, including the row about to be saved. Set_AddressDetails then writes that
        ' row's own flag back.
        strSQL = "Update tbl_VCRMAddresses Set IsMailingAddress = 0 Where ParentID = '" & _guidParentID.ToString & "'"

        Dim dbTempDatabase As New SqlDatabase(_strConnectionString)
        Dim intRecordsAffected As Integer = dbTempDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub
    ''' <summary>
    ''' This function is used to check whether or not the address already has a record in the tbl_VCRMAddresses or not 
    ''' by querying for the current AddressID or ParentID, ParentTypeID & AddressNumber for this address record.
    ''' </summary>
    ''' <returns>
    ''' Returns a Boolean value (False/True) indicating if this is a First Time INSERT or An UPDATE of an existing address
    ''' False if no values at all were returned (first INSERT) and True If Any record(s) are found (UPDATE is done).
    ''' </returns>
    Public Function IsUpdateRecord() As Boolean
        ' Only checks that a row exists, using the same AddressID-or-AddressNumber key as
        ' Get_AddressDetails. No field is changed.
        Dim blnResult As Boolean = False
        If _guidAddressID.Equals(Guid.Empty) Then
            strSQL = "Select AddressID From tbl_VCRMAddresses Where ParentID = '" & _guidParentID.ToString & "'  And ParentTypeID = " & _intParentTypeID & " And AddressNumber = " & _intAddressNumber
        Else
            strSQL = "Select AddressID From tbl_VCRMAddresses Where ParentID = '" & _guidParentID.ToString & "'  And ParentTypeID = " & _intParentTypeID & " And AddressID = '" & _guidAddressID.ToString() & "'"
        End If

        Dim dbTempDatabase As New SqlDatabase(_strConnectionString)
        Dim objReader As SqlDataReader = DirectCast(dbTempDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' A single matching row is enough for True. Set_AddressDetails then issues an UPDATE
        ' instead of an INSERT.
        If objReader.Read() Then
            blnResult = True

        End If
        objReader.Close()
        objReader = Nothing
        Return blnResult
    End Function
    Public Sub SetStateName()
        ' When no state row matches, StateName keeps its previous value rather than being cleared.
        ' Being public, it can also be called after setting StateID directly.
        strSQL = "Select StateName From tbl_VCRMStateProvince Where StateID = " & _intStateID

        Dim dbTempDatabase As New SqlDatabase(_strConnectionString)
        Dim objReader As SqlDataReader = DirectCast(dbTempDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objReader.Read() Then
            ' Casts without a DBNull check, so a NULL StateName in the lookup table throws here.
            _strStateName = CType(objReader("StateName"), String)
        End If
        objReader.Close()
        objReader = Nothing
    End Sub
    Public Sub SetCountryName()
        ' Same lookup as SetStateName, but against the countries table: CountryName is unchanged
        ' when no row matches.
        strSQL = "Select CountryName From tbl_VCRMCountries Where CountryID = " & _intCountryID

        Dim dbTempDatabase As New SqlDatabase(_strConnectionString)
        Dim objReader As SqlDataReader = DirectCast(dbTempDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objReader.Read() Then
            _strCountryName = CType(objReader("CountryName"), String)
        End If
        objReader.Close()
        objReader = Nothing
    End Sub
    ''' <summary>
    ''' Updates the address (found as IsUpdateRecord finds it) or inserts it under a new AddressID, with
    ''' the next AddressNumber when none is set. A mailing address first clears the parent's other
    ''' mailing flags. AddressID and AddressNumber then hold the stored values.
    ''' </summary>
    Public Sub Set_AddressDetails()
        Dim dbTempDatabase As New SqlDatabase(_strConnectionString)
        Dim cmdSave As Common.DbCommand
        ' The decision is taken before AddressID or AddressNumber is filled in below. It therefore
        ' reflects the keys exactly as the caller left them.
        Dim blnUpdate As Boolean = IsUpdateRecord()

        ' Runs before the main write. The UPDATE or INSERT below then sets IsMailingAddress = 1 on
        ' this row alone among the parent's rows.
        If _blnIsMailingAddress Then Clear_IsMailingAddress_Status()
        If blnUpdate Then
            ' The UPDATE's WHERE clause uses only AddressID, so a row found by AddressNumber must
            ' have its Guid fetched first. This query binds parameters, unlike the lookup in
            ' IsUpdateRecord.
            If _guidAddressID.Equals(Guid.Empty) Then
                strSQL = "Select AddressID From tbl_VCRMAddresses Where ParentID = @ParentID And ParentTypeID = @ParentTypeID And AddressNumber = @AddressNumber"
                Dim cmdFind As Common.DbCommand = dbTempDatabase.GetSqlStringCommand(strSQL)
                dbTempDatabase.AddInParameter(cmdFind, "ParentID", SqlDbType.UniqueIdentifier, _guidParentID)
                dbTempDatabase.AddInParameter(cmdFind, "ParentTypeID", SqlDbType.Int, _intParentTypeID)
                dbTempDatabase.AddInParameter(cmdFind, "AddressNumber", SqlDbType.Int, _intAddressNumber)
                Dim objReader As SqlDataReader = DirectCast(dbTempDatabase.ExecuteReader(cmdFind), SqlDataReader)
                ' After this line AddressID holds the stored Guid, so the object is keyed by ID
                ' for later calls.
                If objReader.Read() Then _guidAddressID = CType(objReader("AddressID"), Guid)
                objReader.Close()
            End If
            ' The UPDATE never touches ParentID, ParentTypeID, AddressNumber, CreatedBy or
            ' DateEntered, so saving an existing row cannot move it to another parent or position.
            strSQL = "Update tbl_VCRMAddresses Set AddressTypeID = @AddressTypeID, AddressName = @AddressName, Address1 = @Address1, Address2 = @Address2, " _
                   & "Address3 = @Address3, City = @City, StateID = @StateID, Zip = @Zip, CountryID = @CountryID, EmailAddress1 = @EmailAddress1, " _
                   & "EmailAddress2 = @EmailAddress2, EmailAddress3 = @EmailAddress3, Telephone1 = @Telephone1, Telephone2 = @Telephone2, " _
                   & "Telephone3 = @Telephone3, Fax1 = @Fax1, Fax2 = @Fax2, WebSiteURL = @WebSiteURL, FTPSiteURL = @FTPSiteURL, IsPrivate = @IsPrivate, " _
                   & "IsMailingAddress = @IsMailingAddress, IsDisabled = @IsDisabled, LinkToOrganization = @LinkToOrganization, " _
                   & "ScheduledMaintenance = @ScheduledMaintenance, ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, " _
                   & "LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated Where AddressID = @AddressID"
        Else
            ' Numbers a new row only when the caller left AddressNumber at 0 or below. For
            ' example, a ParentTypeID 1 parent whose highest number is 4 gets 5.
            If _intAddressNumber < 1 Then _intAddressNumber = Get_NextAddressNumber()
            ' A caller-supplied AddressID is kept for the insert. Only an empty one is replaced by
            ' a new Guid, which then stays in the field.
            If _guidAddressID.Equals(Guid.Empty) Then _guidAddressID = Guid.NewGuid
            ' DateEntered and LastUpdated both take the single @LastUpdated parameter, so a new
            ' row starts with equal creation and update times.
            strSQL = "Insert Into tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, AddressName, Address1, Address2, " _
                   & "Address3, City, StateID, Zip, CountryID, EmailAddress1, EmailAddress2, EmailAddress3, Telephone1, Telephone2, Telephone3, Fax1, " _
                   & "Fax2, WebSiteURL, FTPSiteURL, IsPrivate, IsMailingAddress, IsDisabled, LinkToOrganization, ScheduledMaintenance, " _
                   & "ScheduledMaintenanceNotes, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated) Values (@AddressID, @ParentID, @ParentTypeID, " _
                   & "@AddressNumber, @AddressTypeID, @AddressName, @Address1, @Address2, @Address3, @City, @StateID, @Zip, @CountryID, " _
                   & "@EmailAddress1, @EmailAddress2, @EmailAddress3, @Telephone1, @Telephone2, @Telephone3, @Fax1, @Fax2, @WebSiteURL, " _
                   & "@FTPSiteURL, @IsPrivate, @IsMailingAddress, @IsDisabled, @LinkToOrganization, @ScheduledMaintenance, " _
                   & "@ScheduledMaintenanceNotes, @CreatedBy, @LastUpdatedBy, @LastUpdated, @LastUpdated)"
        End If

        cmdSave = dbTempDatabase.GetSqlStringCommand(strSQL)
        ' AddressID is needed in both branches: as the WHERE key for UPDATE and as the new key for
        ' INSERT.
        dbTempDatabase.AddInParameter(cmdSave, "AddressID", SqlDbType.UniqueIdentifier, _guidAddressID)
        ' These four parameters are added only for INSERT, because the UPDATE text does not
        ' reference them.
        If Not blnUpdate Then
            dbTempDatabase.AddInParameter(cmdSave, "ParentID", SqlDbType.UniqueIdentifier, _guidParentID)
            dbTempDatabase.AddInParameter(cmdSave, "ParentTypeID", SqlDbType.Int, _intParentTypeID)
            dbTempDatabase.AddInParameter(cmdSave, "AddressNumber", SqlDbType.Int, _intAddressNumber)
            dbTempDatabase.AddInParameter(cmdSave, "CreatedBy", SqlDbType.Int, _intCreatedBy)
        End If
        dbTempDatabase.AddInParameter(cmdSave, "AddressTypeID", SqlDbType.Int, _intAddressTypeID)
        ' Strings are sent as they stand. The "" defaults and the loader's NULL-to-"" mapping mean
        ' text columns receive empty strings rather than NULL.
        dbTempDatabase.AddInParameter(cmdSave, "AddressName", SqlDbType.NVarChar, _strAddressName)
        dbTempDatabase.AddInParameter(cmdSave, "Address1", SqlDbType.NVarChar, _strAddress1)
        dbTempDatabase.AddInParameter(cmdSave, "Address2", SqlDbType.NVarChar, _strAddress2)
        dbTempDatabase.AddInParameter(cmdSave, "Address3", SqlDbType.NVarChar, _strAddress3)
        dbTempDatabase.AddInParameter(cmdSave, "City", SqlDbType.NVarChar, _strCity)
        dbTempDatabase.AddInParameter(cmdSave, "StateID", SqlDbType.Int, _intStateID)
        dbTempDatabase.AddInParameter(cmdSave, "Zip", SqlDbType.NVarChar, _strZip)
        dbTempDatabase.AddInParameter(cmdSave, "CountryID", SqlDbType.Int, _intCountryID)
        dbTempDatabase.AddInParameter(cmdSave, "EmailAddress1", SqlDbType.NVarChar, _strEmailAddress1)
        dbTempDatabase.AddInParameter(cmdSave, "EmailAddress2", SqlDbType.NVarChar, _strEmailAddress2)
        dbTempDatabase.AddInParameter(cmdSave, "EmailAddress3", SqlDbType.NVarChar, _strEmailAddress3)
        dbTempDatabase.AddInParameter(cmdSave, "Telephone1", SqlDbType.NVarChar, _strTelephone1)
        dbTempDatabase.AddInParameter(cmdSave, "Telephone2", SqlDbType.NVarChar, _strTelephone2)
        dbTempDatabase.AddInParameter(cmdSave, "Telephone3", SqlDbType.NVarChar, _strTelephone3)
        dbTempDatabase.AddInParameter(cmdSave, "Fax1", SqlDbType.NVarChar, _strFax1)
        dbTempDatabase.AddInParameter(cmdSave, "Fax2", SqlDbType.NVarChar, _strFax2)
        dbTempDatabase.AddInParameter(cmdSave, "WebSiteURL", SqlDbType.NVarChar, _strWebSiteURL)
        dbTempDatabase.AddInParameter(cmdSave, "FTPSiteURL", SqlDbType.NVarChar, _strFTPSiteURL)
        dbTempDatabase.AddInParameter(cmdSave, "IsPrivate", SqlDbType.Bit, _blnIsPrivate)
        dbTempDatabase.AddInParameter(cmdSave, "IsMailingAddress", SqlDbType.Bit, _blnIsMailingAddress)
        dbTempDatabase.AddInParameter(cmdSave, "IsDisabled", SqlDbType.Bit, _blnIsDisabled)
        dbTempDatabase.AddInParameter(cmdSave, "LinkToOrganization", SqlDbType.Bit, _blnLinkToOrganization)
        ' An unset date (0001-01-01) is stored as NULL, which the loader leaves unset.
        dbTempDatabase.AddInParameter(cmdSave, "ScheduledMaintenance", SqlDbType.DateTime, If(_datScheduledMaintenance = DateTime.MinValue, DBNull.Value, CObj(_datScheduledMaintenance)))
        ' Bound as NText, unlike the other text columns, which are NVarChar.
        dbTempDatabase.AddInParameter(cmdSave, "ScheduledMaintenanceNotes", SqlDbType.NText, _strMaintenanceNotes)
        dbTempDatabase.AddInParameter(cmdSave, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
        ' Local time from Now is written to the database, but _datLastUpdated is not updated. The
        ' LastUpdated property shows the old value until Get_AddressDetails runs again.
        dbTempDatabase.AddInParameter(cmdSave, "LastUpdated", SqlDbType.DateTime, Now)
        ' Nothing is returned and exceptions are not caught, so a failed write reaches the caller.
        ' By then the mailing-flag reset above has already been committed.
        dbTempDatabase.ExecuteNonQuery(cmdSave)
    End Sub
#End Region



End Class
