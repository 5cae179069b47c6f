' Loads and saves one row of tbl_VCRMContactOrganization. Each row links a contact to an
' organization and adds business fields such as job title, four organization levels, assistant and
' manager details, and a maintenance schedule. Callers set ConnectionString, ContactID and
' OrganizationNumber first. GetContactOrganization then copies the row into the private fields,
' and SetContactOrganization writes them back, using IsUpdateRecord to choose between an UPDATE
' and an INSERT. A linked organization supplies the display names through GetManagedOrgInfo. A
' save flagged primary then calls UpdatePrimaryOrganization. Every method builds its query in the
' shared strSQL field.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Holds one contact-organization row in memory. The row is identified by the pair ContactID and
''' OrganizationNumber, and no database method works until ConnectionString is set, because each
''' method builds its own SqlDatabase from it.
''' </summary>
Public Class BusinessDetails
    Private _strConnectionString As String
    ''' <summary>
    ''' Together with _intOrganizationNumber this is the row key used in the WHERE clause of every
    ''' select and update in the class.
    ''' </summary>
    Private _guidContactID As Guid
    Private _intOrganizationNumber As Integer
    ''' <summary>
    ''' Guid.Empty means the row has no linked organization. Both save paths write it as NULL, and a
    ''' NULL column read back sets it to Guid.Empty again.
    ''' </summary>
    Private _guidOrganizationID As Guid
    Private _strName1 As String = ""
    Private _strName2 As String = ""
    ''' <summary>
    ''' Only the insert path turns Guid.Empty into NULL. The update path passes this value as it
    ''' stands.
    ''' </summary>
    Private _guidAddressID As Guid
    ''' <summary>
    ''' Filled only by GetContactOrganization. Saving stamps DateEntered and LastUpdated in the
    ''' database with the current time but leaves these two fields unchanged, so reload after a save
    ''' if current values are needed.
    ''' </summary>
    Private _datDateEntered As DateTime
    Private _datLastUpdated As DateTime
    Private _intCreatedBy As Integer
    Private _intLastUpdatedBy As Integer
    ''' <summary>
    ''' Neither the INSERT nor the UPDATE writes this column. A True value only reaches the database
    ''' through UpdatePrimaryOrganization, and setting it to False never clears the column.
    ''' </summary>
    Private _blnIsPrimaryOrganization As Boolean = False
    Private _strNotes As String = ""
    '-----Business Specific Fields
    Private _strJobTitle As String = ""
    Private _strEmployeeID As String = ""
    Private _strOrganizationLevel1 As String = ""
    Private _strOrganizationLevel2 As String = ""
    Private _strOrganizationLevel3 As String = ""
    Private _strOrganizationLevel4 As String = ""
    Private _strAssistantName As String = ""
    Private _strAssistantPhone As String = ""
    Private _strManagerName As String = ""
    Private _strManagerPhone As String = ""
    ''' <summary>
    ''' The default DateTime value, which formats as 0001-01-01, means "not scheduled" and is saved
    ''' as NULL. A NULL column on load leaves the field at its previous value.
    ''' </summary>
    Private _datScheduledMaintenance As DateTime
    Private _strMaintenanceNotes As String = ""
    Dim intRegion As Integer
    ''' <summary>
    ''' Shared by every method, so it holds only the text of the most recently built query. A nested
    ''' call such as GetManagedOrgInfo overwrites it.
    ''' </summary>
    Dim strSQL As String

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property
    Public Property ContactID() As Guid
        Get
            Return _guidContactID
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property
    Public Property OrganizationNumber() As Integer
        Get
            Return _intOrganizationNumber
        End Get
        Set(ByVal Value As Integer)
            _intOrganizationNumber = Value
        End Set
    End Property
    Public Property OrganizationID() As Guid
        Get
            Return _guidOrganizationID
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property
    Public Property Name1() As String
        Get
            Return _strName1
        End Get
        Set(ByVal Value As String)
            _strName1 = Value
        End Set
    End Property
    Public Property Name2() As String
        Get
            Return _strName2
        End Get
        Set(ByVal Value As String)
            _strName2 = Value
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
    ''' <summary>
    ''' Read-only because only a load from the database sets it.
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
    Public Property IsPrimaryOrganization() As Boolean
        Get
            Return _blnIsPrimaryOrganization
        End Get
        Set(ByVal Value As Boolean)
            _blnIsPrimaryOrganization = Value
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
    Public Property JobTitle() As String
        Get
            Return _strJobTitle
        End Get
        Set(ByVal Value As String)
            _strJobTitle = Value
        End Set
    End Property
    Public Property EmployeeID() As String
        Get
            Return _strEmployeeID
        End Get
        Set(ByVal Value As String)
            _strEmployeeID = Value
        End Set
    End Property
    Public Property OrganizationLevel1() As String
        Get
            Return _strOrganizationLevel1
        End Get
        Set(ByVal Value As String)
            _strOrganizationLevel1 = Value
        End Set
    End Property
    Public Property OrganizationLevel2() As String
        Get
            Return _strOrganizationLevel2
        End Get
        Set(ByVal Value As String)
            _strOrganizationLevel2 = Value
        End Set
    End Property
    Public Property OrganizationLevel3() As String
        Get
            Return _strOrganizationLevel3
        End Get
        Set(ByVal Value As String)
            _strOrganizationLevel3 = Value
        End Set
    End Property
    Public Property OrganizationLevel4() As String
        Get
            Return _strOrganizationLevel4
        End Get
        Set(ByVal Value As String)
            _strOrganizationLevel4 = Value
        End Set
    End Property
    Public Property AssistantName() As String
        Get
            Return _strAssistantName
        End Get
        Set(ByVal Value As String)
            _strAssistantName = Value
        End Set
    End Property
    Public Property AssistantPhone() As String
        Get
            Return _strAssistantPhone
        End Get
        Set(ByVal Value As String)
            _strAssistantPhone = Value
        End Set
    End Property
    Public Property ManagerName() As String
        Get
            Return _strManagerName
        End Get
        Set(ByVal Value As String)
            _strManagerName = Value
        End Set
    End Property
    Public Property ManagerPhone() As String
        Get
            Return _strManagerPhone
        End Get
        Set(ByVal Value As String)
            _strManagerPhone = Value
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
    ''' <summary>
    ''' Maps to the ScheduledMaintenanceNotes column through _strMaintenanceNotes.
    ''' </summary>
    Public Property ScheduledMaintenanceNotes() As String
        Get
            Return _strMaintenanceNotes
        End Get
        Set(ByVal Value As String)
            _strMaintenanceNotes = Value
        End Set
    End Property
    ''' <summary>
    ''' Requires ContactID and OrganizationNumber to be set. When no row matches, nothing is
    ''' assigned, so every field keeps whatever value it had before the call.
    ''' </summary>
    Public Sub GetContactOrganization()
        strSQL = "Select OrganizationID, Name1, Name2, AddressID, DateEntered, LastUpdated, CreatedBy, LastUpdatedBy, " _
               & "IsPrimaryOrganization, Notes, JobTitle, EmployeeID, OrganizationLevel1, OrganizationLevel2, OrganizationLevel3, " _
               & "OrganizationLevel4, AssistantName, AssistantPhone, ManagerName, ManagerPhone, ScheduledMaintenance, ScheduledMaintenanceNotes " _
               & "From tbl_VCRMContactOrganization Where ContactID = '" & _guidContactID.ToString & "' And OrganizationNumber = " & _intOrganizationNumber.ToString
        Dim CODr As SqlDataReader
        Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
        CODr = db.ExecuteReader(CommandType.Text, strSQL)
        Try
        ' Only the first row is read. The key pair is expected to identify at most one row.
        If CODr.Read Then
            ' With a linked organization, the names come from tbl_VCRMOrganization and the row's
            ' own Name1 and Name2 columns are ignored. GetManagedOrgInfo opens its own connection
            ' while this reader is still open.
            If Not IsDBNull(CODr("OrganizationID")) Then
                _guidOrganizationID = CODr("OrganizationID")
                GetManagedOrgInfo()
            Else
                ' Without a linked organization, the names stored on the contact row are used, and
                ' NULL names become empty strings.
                _guidOrganizationID = Guid.Empty
                If Not IsDBNull(CODr("Name1")) Then
                    _strName1 = CODr("Name1")
                Else
                    _strName1 = ""
                End If
                If Not IsDBNull(CODr("Name2")) Then
                    _strName2 = CODr("Name2")
                Else
                    _strName2 = ""
                End If
            End If
            ' AddressID, DateEntered, LastUpdated and ScheduledMaintenance keep their previous
            ' values when the column is NULL. The string, integer and boolean fields are reset to
            ' "", 0 or False instead.
            If Not IsDBNull(CODr("AddressID")) Then
                _guidAddressID = CODr("AddressID")
            End If
            If Not IsDBNull(CODr("DateEntered")) Then
                _datDateEntered = CODr("DateEntered")
            End If
            If Not IsDBNull(CODr("LastUpdated")) Then
                _datLastUpdated = CODr("LastUpdated")
            End If
            If Not IsDBNull(CODr("CreatedBy")) Then
                _intCreatedBy = CODr("CreatedBy")
            Else
                _intCreatedBy = 0
            End If
            If Not IsDBNull(CODr("LastUpdatedBy")) Then
                _intLastUpdatedBy = CODr("LastUpdatedBy")
            Else
                _intLastUpdatedBy = 0
            End If
            If Not IsDBNull(CODr("IsPrimaryOrganization")) Then
                _blnIsPrimaryOrganization = CODr("IsPrimaryOrganization")
            Else
                _blnIsPrimaryOrganization = False
            End If
            If Not IsDBNull(CODr("Notes")) Then
                _strNotes = CODr("Notes")
            Else
                _strNotes = ""
            End If
            '-----Business Specific Fields
            If Not IsDBNull(CODr("JobTitle")) Then
                _strJobTitle = CODr("JobTitle")
            Else
                _strJobTitle = ""
            End If
            If Not IsDBNull(CODr("EmployeeID")) Then
                _strEmployeeID = CODr("EmployeeID")
            Else
                _strEmployeeID = ""
            End If
            If Not IsDBNull(CODr("OrganizationLevel1")) Then
                _strOrganizationLevel1 = CODr("OrganizationLevel1")
            Else
                _strOrganizationLevel1 = ""
            End If
            If Not IsDBNull(CODr("OrganizationLevel2")) Then
                _strOrganizationLevel2 = CODr("OrganizationLevel2")
            Else
                _strOrganizationLevel2 = ""
            End If
            If Not IsDBNull(CODr("OrganizationLevel3")) Then
                _strOrganizationLevel3 = CODr("OrganizationLevel3")
            Else
                _strOrganizationLevel3 = ""
            End If
            If Not IsDBNull(CODr("OrganizationLevel4")) Then
                _strOrganizationLevel4 = CODr("OrganizationLevel4")
            Else
                _strOrganizationLevel4 = ""
            End If
            If Not IsDBNull(CODr("AssistantName")) Then
                _strAssistantName = CODr("AssistantName")
            Else
                _strAssistantName = ""
            End If
            If Not IsDBNull(CODr("AssistantPhone")) Then
                _strAssistantPhone = CODr("AssistantPhone")
            Else
                _strAssistantPhone = ""
            End If
            If Not IsDBNull(CODr("ManagerName")) Then
                _strManagerName = CODr("ManagerName")
            Else
                _strManagerName = ""
            End If
            If Not IsDBNull(CODr("ManagerPhone")) Then
                _strManagerPhone = CODr("ManagerPhone")
            Else
                _strManagerPhone = ""
            End If
            If Not IsDBNull(CODr("ScheduledMaintenance")) Then
                _datScheduledMaintenance = CODr("ScheduledMaintenance")
            End If
            If Not IsDBNull(CODr("ScheduledMaintenanceNotes")) Then
                _strMaintenanceNotes = CODr("ScheduledMaintenanceNotes")
            Else
                _strMaintenanceNotes = ""
            End If
        End If
        Finally
            ' Closing in Finally releases the reader even when a column cannot be converted to its
            ' field's type. An exception from ExecuteReader itself happens before the Try, when
            ' there is no reader to close.
            CODr.Close()
        End Try
        CODr = Nothing
    End Sub
    ''' <summary>
    ''' Writes the in-memory fields to the row for ContactID and OrganizationNumber. It updates the
    ''' row when one exists; otherwise it inserts one, possibly renumbering it first.
    ''' </summary>
    Public Sub SetContactOrganization()
        Dim intReturn As Integer

        Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(_strConnectionString)
        Dim cmdODbCommand As Common.DbCommand

        ' Existence is checked with a separate query before the write. The check and the write are
        ' not combined into one statement.
        If IsUpdateRecord(_guidContactID) Then
            ' The update leaves DateEntered, CreatedBy and IsPrimaryOrganization untouched, so
            ' only LastUpdated and LastUpdatedBy record this change.
            strSQL = "Update tbl_VCRMContactOrganization Set OrganizationID = @OrganizationID, Name1 = @Name1, Name2 = @Name2, AddressID = @AddressID, " _
                   & "LastUpdated = @LastUpdated, LastUpdatedBy = @LastUpdatedBy, JobTitle = @JobTitle, " _
                   & "EmployeeID = @EmployeeID, AssistantName = @AssistantName, AssistantPhone = @AssistantPhone, " _
                   & "ManagerName = @ManagerName, ManagerPhone = @ManagerPhone, OrganizationLevel1 = @OrganizationLevel1, " _
                   & "OrganizationLevel2 = @OrganizationLevel2, OrganizationLevel3 = @OrganizationLevel3, OrganizationLevel4 = @OrganizationLevel4, " _
                   & "ScheduledMaintenance = @ScheduledMaintenance, ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, Notes = @Notes " _
                   & "Where ContactID = '" & _guidContactID.ToString & "' And OrganizationNumber = " & _intOrganizationNumber.ToString
            cmdODbCommand = db.GetSqlStringCommand(strSQL)
            If _guidOrganizationID.Equals(Guid.Empty) Then
                db.AddInParameter(cmdODbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, DBNull.Value)
            Else
                db.AddInParameter(cmdODbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, _guidOrganizationID)
            End If
            db.AddInParameter(cmdODbCommand, "Name1", SqlDbType.NVarChar, _strName1)
            db.AddInParameter(cmdODbCommand, "Name2", SqlDbType.NVarChar, _strName2)
            db.AddInParameter(cmdODbCommand, "AddressID", SqlDbType.UniqueIdentifier, _guidAddressID)
            ' The current time is passed as a formatted string on a DateTime parameter, and the
            ' provider converts it when the command runs.
            db.AddInParameter(cmdODbCommand, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            db.AddInParameter(cmdODbCommand, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
            '-----Business Specific Fields
            db.AddInParameter(cmdODbCommand, "JobTitle", SqlDbType.NVarChar, _strJobTitle)
            db.AddInParameter(cmdODbCommand, "EmployeeID", SqlDbType.NVarChar, _strEmployeeID)
            db.AddInParameter(cmdODbCommand, "AssistantName", SqlDbType.NVarChar, _strAssistantName)
            db.AddInParameter(cmdODbCommand, "AssistantPhone", SqlDbType.NVarChar, _strAssistantPhone)
            db.AddInParameter(cmdODbCommand, "ManagerName", SqlDbType.NVarChar, _strManagerName)
            db.AddInParameter(cmdODbCommand, "ManagerPhone", SqlDbType.NVarChar, _strManagerPhone)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel1", SqlDbType.NVarChar, _strOrganizationLevel1)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel2", SqlDbType.NVarChar, _strOrganizationLevel2)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel3", SqlDbType.NVarChar, _strOrganizationLevel3)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel4", SqlDbType.NVarChar, _strOrganizationLevel4)
            ' Comparing the formatted date detects the unset default. For example, an object that
            ' was never loaded or assigned a schedule formats as 0001-01-01 and stores NULL, while
            ' 2020-05-01 is stored as given.
            If Format(_datScheduledMaintenance, "yyyy-MM-dd") = "0001-01-01" Then
                db.AddInParameter(cmdODbCommand, "ScheduledMaintenance", SqlDbType.DateTime, DBNull.Value)
            Else
                db.AddInParameter(cmdODbCommand, "ScheduledMaintenance", SqlDbType.DateTime, _datScheduledMaintenance)
            End If
            db.AddInParameter(cmdODbCommand, "ScheduledMaintenanceNotes", SqlDbType.NText, _strMaintenanceNotes)
            db.AddInParameter(cmdODbCommand, "Notes", SqlDbType.NText, _strNotes)
        Else
            ' Number 1 is kept as the caller gave it, and any other number is replaced. For
            ' example, a contact with rows 1 and 3 that saves a new row numbered 0 gets 4; a
            ' contact with no rows gets 2.
            If _intOrganizationNumber <> 1 Then
                ' The field is overwritten so that the later UpdatePrimaryOrganization call, and
                ' any later load, target the row just inserted.
                _intOrganizationNumber = Get_NextOrganizationNumber()
            End If

            Dim strFields As String = "(ContactID, OrganizationNumber, OrganizationID, Name1, Name2, AddressID, DateEntered, LastUpdated, " _
                                    & "CreatedBy, LastUpdatedBy, JobTitle, EmployeeID, AssistantName, AssistantPhone, ManagerName, ManagerPhone, " _
                                    & "OrganizationLevel1, OrganizationLevel2, OrganizationLevel3, OrganizationLevel4, " _
                                    & "ScheduledMaintenance, ScheduledMaintenanceNotes, Notes)"
            Dim strValues As String = "(@ContactID, @OrganizationNumber, @OrganizationID, @Name1, @Name2, @AddressID, @DateEntered, @LastUpdated, " _
                                    & "@CreatedBy, @LastUpdatedBy, @JobTitle, @EmployeeID, @AssistantName, @AssistantPhone, @ManagerName, @ManagerPhone, " _
                                    & "@OrganizationLevel1, @OrganizationLevel2, @OrganizationLevel3, @OrganizationLevel4, " _
                                    & "@ScheduledMaintenance, @ScheduledMaintenanceNotes, @Notes)"
            strSQL = "Insert Into tbl_VCRMContactOrganization " & strFields & " Values " & strValues
            cmdODbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdODbCommand, "ContactID", SqlDbType.UniqueIdentifier, _guidContactID)
            db.AddInParameter(cmdODbCommand, "OrganizationNumber", SqlDbType.Int, _intOrganizationNumber)
            If _guidOrganizationID.Equals(Guid.Empty) Then
                db.AddInParameter(cmdODbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, DBNull.Value)
            Else
                db.AddInParameter(cmdODbCommand, "OrganizationID", SqlDbType.UniqueIdentifier, _guidOrganizationID)
            End If
            db.AddInParameter(cmdODbCommand, "Name1", SqlDbType.NVarChar, _strName1)
            db.AddInParameter(cmdODbCommand, "Name2", SqlDbType.NVarChar, _strName2)
            If _guidAddressID.Equals(Guid.Empty) Then
                db.AddInParameter(cmdODbCommand, "AddressID", SqlDbType.UniqueIdentifier, DBNull.Value)
            Else
                db.AddInParameter(cmdODbCommand, "AddressID", SqlDbType.UniqueIdentifier, _guidAddressID)
            End If
            ' DateEntered and LastUpdated get separate calls to Now, so the two values can differ
            ' slightly.
            db.AddInParameter(cmdODbCommand, "DateEntered", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            db.AddInParameter(cmdODbCommand, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))

            db.AddInParameter(cmdODbCommand, "CreatedBy", SqlDbType.Int, _intCreatedBy)
            db.AddInParameter(cmdODbCommand, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
            '-----Business Specific Fields
            db.AddInParameter(cmdODbCommand, "JobTitle", SqlDbType.NVarChar, _strJobTitle)
            db.AddInParameter(cmdODbCommand, "EmployeeID", SqlDbType.NVarChar, _strEmployeeID)
            db.AddInParameter(cmdODbCommand, "AssistantName", SqlDbType.NVarChar, _strAssistantName)
            db.AddInParameter(cmdODbCommand, "AssistantPhone", SqlDbType.NVarChar, _strAssistantPhone)
            db.AddInParameter(cmdODbCommand, "ManagerName", SqlDbType.NVarChar, _strManagerName)
            db.AddInParameter(cmdODbCommand, "ManagerPhone", SqlDbType.NVarChar, _strManagerPhone)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel1", SqlDbType.NVarChar, _strOrganizationLevel1)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel2", SqlDbType.NVarChar, _strOrganizationLevel2)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel3", SqlDbType.NVarChar, _strOrganizationLevel3)
            db.AddInParameter(cmdODbCommand, "OrganizationLevel4", SqlDbType.NVarChar, _strOrganizationLevel4)
            If Format(_datScheduledMaintenance, "yyyy-MM-dd") = "0001-01-01" Then
                db.AddInParameter(cmdODbCommand, "ScheduledMaintenance", SqlDbType.DateTime, DBNull.Value)
            Else
                db.AddInParameter(cmdODbCommand, "ScheduledMaintenance", SqlDbType.DateTime, _datScheduledMaintenance)
            End If
            db.AddInParameter(cmdODbCommand, "ScheduledMaintenanceNotes", SqlDbType.NText, _strMaintenanceNotes)
            db.AddInParameter(cmdODbCommand, "Notes", SqlDbType.NText, _strNotes)
        End If
        ' The single command built by whichever branch ran is executed here. Its affected-row
        ' count is stored but not checked.
        intReturn = db.ExecuteNonQuery(cmdODbCommand)
        ' This runs after the write because UpdatePrimaryOrganization only changes rows that
        ' already exist, and a newly inserted row must be present before it can be flagged.
        If _blnIsPrimaryOrganization Then
            UpdatePrimaryOrganization()
        End If
    End Sub
    ''' <summary>
    ''' Replaces Name1 and Name2 with the names of the organization in _guidOrganizationID. When
    ''' that organization has no row, both names keep their current values.
    ''' </summary>
    Public Sub GetManagedOrgInfo()
        strSQL = "Select Name1, Name2 From tbl_VCRMOrganization Where OrganizationID = '" & _guidOrganizationID.ToString & "'"
        Dim MIDr As SqlDataReader
        Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
        MIDr = db.ExecuteReader(CommandType.Text, strSQL)
        Try
            ' At most one organization row is read. NULL names become empty strings.
            If MIDr.Read Then
                If Not IsDBNull(MIDr("Name1")) Then
                    _strName1 = MIDr("Name1")
                Else
                    _strName1 = ""
                End If
                If Not IsDBNull(MIDr("Name2")) Then
                    _strName2 = MIDr("Name2")
                Else
                    _strName2 = ""
                End If
            End If
        Finally
            MIDr.Close()
        End Try
        MIDr = Nothing
    End Sub
    ''' <summary>
    ''' Makes the current row the contact's primary organization with two separate statements. The
    ''' first clears the flag on all of the contact's rows; the second sets it on the row for the
    ''' current OrganizationNumber.
    ''' </summary>
    Public Sub UpdatePrimaryOrganization()
        Dim intReturn As Integer
        Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
        ' When the flag is False, only the second statement runs, so this row is still set to 1
        ' and the contact's other rows keep their flags.
        If _blnIsPrimaryOrganization Then
            strSQL = "Update tbl_VCRMContactOrganization Set IsPrimaryOrganization = 0 Where ContactID = '" & _guidContactID.ToString & "'"
            intReturn = db.ExecuteNonQuery(CommandType.Text, strSQL)
        End If
        ' The statements are not wrapped in a transaction. Between the two, none of the contact's
        ' rows is marked primary.
        strSQL = "Update tbl_VCRMContactOrganization Set IsPrimaryOrganization = 1 Where ContactID = '" & _guidContactID.ToString & "' And OrganizationNumber = " & _intOrganizationNumber
        intReturn = db.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub
    ''' <summary>
    ''' Checks the given ContactID against the field _intOrganizationNumber, so the organization
    ''' number must be set before calling. Returns True as soon as one matching row is read.
    ''' </summary>
    Public Function IsUpdateRecord(ByVal ContactID As Guid) As Boolean
        IsUpdateRecord = False
        ' EmployeeID is selected only to test whether a row exists; its value is never read.
        strSQL = "Select EmployeeID From tbl_VCRMContactOrganization Where ContactID = '" & ContactID.ToString & "' And OrganizationNumber = " & _intOrganizationNumber
        Dim BDDr As SqlDataReader
        Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
        BDDr = db.ExecuteReader(CommandType.Text, strSQL)
        If BDDr.Read Then
            IsUpdateRecord = True
        End If
        BDDr.Close()
        BDDr = Nothing
    End Function
    ''' <summary>
    ''' Returns one more than the contact's highest OrganizationNumber, or 2 when the contact has no
    ''' rows. For example, existing numbers 1, 2 and 5 give 6. Number 1 is therefore assigned only
    ''' when a caller asks for it explicitly.
    ''' </summary>
    Public Function Get_NextOrganizationNumber() As Integer
        Get_NextOrganizationNumber = 2
        ' Sorting descending and taking the top row gives the highest number in use without
        ' reading the other rows.
        strSQL = "Select Top 1 OrganizationNumber From tbl_VCRMContactOrganization Where ContactID = '" & _guidContactID.ToString & "' Order By OrganizationNumber DESC"
        Dim DDr As SqlDataReader
        Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
        DDr = db.ExecuteReader(CommandType.Text, strSQL)
        If DDr.Read Then
            ' The value read is converted with CInt before the addition, so the result is an
            ' Integer for the OrganizationNumber parameter of the insert.
            Get_NextOrganizationNumber = CInt(DDr("OrganizationNumber")) + 1
        End If
        DDr.Close()
        DDr = Nothing
    End Function

End Class
