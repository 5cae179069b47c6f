Imports System
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' One invitation row from tbl_VCRMInvitation, looked up by CorrespondenceID. Set ConnectionString
''' and CorrespondenceID before calling GetInvitationDetails or IsUpdateRecord. Database errors in
''' either method are not caught here and reach the caller.
''' </summary>
Public Class InvitationDetails
    ''' <summary>
    ''' Each database method builds a new SqlDatabase from this value, so it must be set before any
    ''' of them is called; nothing here checks it.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' Stays Guid.Empty until a row is loaded or the caller sets it. SetInvitationDetails writes it
    ''' only on insert, so a value assigned before an update never reaches the row.
    ''' </summary>
    Private _guidInvitationID As Guid
    Private _guidFunctionID As Guid
    Private _guidAddressID As Guid
    Private _guidOrganizationID As Guid
    ''' <summary>
    ''' The only lookup key for all three database methods. The update in SetInvitationDetails
    ''' matches on it alone, so every invitation row with this CorrespondenceID is changed by one
    ''' save.
    ''' </summary>
    Private _guidCorrespondenceID As Guid
    ''' <summary>
    ''' Keeps Date.MinValue until GetInvitationDetails reads a non-NULL DateEntered. The insert
    ''' stores the same timestamp in DateEntered and LastUpdated.
    ''' </summary>
    Private _datDateEntered As Date
    Private _datLastUpdated As Date
    Private _intCreatedBy As Integer
    Private _intLastUpdatedBy As Integer
    ''' <summary>
    ''' These Boolean flags start False, and SetInvitationDetails always writes them as they stand.
    ''' A fresh instance saved without setting them stores False, never NULL.
    ''' </summary>
    Private _blnUseSalutation As Boolean = False
    Private _blnUsePostnominals As Boolean = False
    Private _blnUseTitle As Boolean = False
    ''' <summary>
    ''' Date.MinValue, the default of Date, is the "not sent" marker. SetInvitationDetails turns it
    ''' into NULL, so a new instance saved without InvitationSent leaves the column NULL.
    ''' </summary>
    Private _datInvitationSent As Date
    Private _blnReplied As Boolean = False
    Private _blnPresent As Boolean = False
    ''' <summary>
    ''' Written as a plain integer on every save, so an unset value is stored as 0 rather than NULL.
    ''' </summary>
    Private _intAttendance As Integer
    ''' <summary>
    ''' Shared by all three database methods and overwritten by each. SetInvitationDetails calls
    ''' IsUpdateRecord first, which leaves its own query here. The insert or update text must
    ''' therefore be assigned after that call returns.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Starts as an empty string, so a save without a value stores an empty string rather than
    ''' NULL.
    ''' </summary>
    Private _strAttendingWith As String = ""

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    Public Property InvitationID() As Guid
        Get
            Return _guidInvitationID
        End Get
        Set(ByVal Value As Guid)
            _guidInvitationID = Value
        End Set
    End Property

    Public Property FunctionID() As Guid
        Get
            Return _guidFunctionID
        End Get
        Set(ByVal Value As Guid)
            _guidFunctionID = Value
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

    Public Property OrganizationID() As Guid
        Get
            Return _guidOrganizationID
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property

    Public Property CorrespondenceID() As Guid
        Get
            Return _guidCorrespondenceID
        End Get
        Set(ByVal Value As Guid)
            _guidCorrespondenceID = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only by GetInvitationDetails; there is no setter.
    ''' </summary>
    Public ReadOnly Property DateEntered() As Date
        Get
            Return _datDateEntered
        End Get
    End Property

    ''' <summary>
    ''' Like DateEntered, this changes only when a row is loaded. SetInvitationDetails writes Now to
    ''' the database but not to this field, so after a save it still holds the previously loaded
    ''' value.
    ''' </summary>
    Public ReadOnly Property LastUpdated() As Date
        Get
            Return _datLastUpdated
        End Get
    End Property

    ''' <summary>
    ''' Sent to the database only when SetInvitationDetails inserts; an update ignores it.
    ''' </summary>
    Public Property CreatedBy() As Integer
        Get
            Return _intCreatedBy
        End Get
        Set(ByVal Value As Integer)
            _intCreatedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Written on both insert and update, next to the LastUpdated timestamp that
    ''' SetInvitationDetails supplies itself.
    ''' </summary>
    Public Property LastUpdatedBy() As Integer
        Get
            Return _intLastUpdatedBy
        End Get
        Set(ByVal Value As Integer)
            _intLastUpdatedBy = Value
        End Set
    End Property

    Public Property UseSalutation() As Boolean
        Get
            Return _blnUseSalutation
        End Get
        Set(ByVal Value As Boolean)
            _blnUseSalutation = Value
        End Set
    End Property

    Public Property UsePostnominals() As Boolean
        Get
            Return _blnUsePostnominals
        End Get
        Set(ByVal Value As Boolean)
            _blnUsePostnominals = Value
        End Set
    End Property

    Public Property UseTitle() As Boolean
        Get
            Return _blnUseTitle
        End Get
        Set(ByVal Value As Boolean)
            _blnUseTitle = Value
        End Set
    End Property

    Public Property InvitationSent() As Date
        Get
            Return _datInvitationSent
        End Get
        Set(ByVal Value As Date)
            _datInvitationSent = Value
        End Set
    End Property

    Public Property Replied() As Boolean
        Get
            Return _blnReplied
        End Get
        Set(ByVal Value As Boolean)
            _blnReplied = Value
        End Set
    End Property

    Public Property Present() As Boolean
        Get
            Return _blnPresent
        End Get
        Set(ByVal Value As Boolean)
            _blnPresent = Value
        End Set
    End Property

    Public Property Attendance() As Integer
        Get
            Return _intAttendance
        End Get
        Set(ByVal Value As Integer)
            _intAttendance = Value
        End Set
    End Property

    Public Property AttendingWith() As String
        Get
            Return _strAttendingWith
        End Get
        Set(ByVal Value As String)
            _strAttendingWith = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the fields from the first invitation joined to the correspondence and returns True.
    ''' Returns False and changes nothing when no row matches. NULL columns leave the field as it
    ''' was, so reusing an instance for another correspondence can carry over values from the
    ''' previous one.
    ''' </summary>
    Public Function GetInvitationDetails() As Boolean
        ' Stays False unless the reader yields a row, which is how a missing invitation is
        ' reported.
        Dim blnOK As Boolean = False

        ' The query has no ORDER BY, so if several invitations share a CorrespondenceID, which one
        ' is read is not fixed. With SELECT * over the join, a column name present in both tables
        ' is read from the tbl_VCRMInvitation column, since that table comes first.
        strSQL = "Select * From tbl_VCRMInvitation INNER JOIN tbl_VCRMCorrespondence ON tbl_VCRMCorrespondence.CorrespondenceID = tbl_VCRMInvitation.CorrespondenceID " & _
                 " Where tbl_VCRMInvitation.CorrespondenceID = @CorrespondenceID"

        ' A new database object is made on every call, so the instance holds no open connection
        ' between calls.
        Dim oDBase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        Dim oCommand As DbCommand = oDBase.GetSqlStringCommand(strSQL)
        oDBase.AddInParameter(oCommand, "@CorrespondenceID", DbType.Guid, _guidCorrespondenceID)
        ' ExecuteReader returns an IDataReader; this line casts it to SqlDataReader. Closing it
        ' below is what releases the underlying connection.
        Dim oDRCursor As SqlDataReader = CType(oDBase.ExecuteReader(oCommand), SqlDataReader)

        ' Only the first row is consumed. Any further rows for the same CorrespondenceID are left
        ' unread and discarded when the reader closes.
        If oDRCursor.Read Then
            blnOK = True

            ' Each column is read by name and converted with CType only when it is not NULL. A
            ' column missing from the result, or holding a value that cannot convert, throws out
            ' of this method.
            If Not IsDBNull(oDRCursor.Item("InvitationID")) Then _guidInvitationID = CType(oDRCursor.Item("InvitationID"), Guid)
            If Not IsDBNull(oDRCursor.Item("FunctionID")) Then _guidFunctionID = CType(oDRCursor.Item("FunctionID"), Guid)
            If Not IsDBNull(oDRCursor.Item("AddressID")) Then _guidAddressID = CType(oDRCursor.Item("AddressID"), Guid)
            If Not IsDBNull(oDRCursor.Item("OrganizationID")) Then _guidOrganizationID = CType(oDRCursor.Item("OrganizationID"), Guid)
            If Not IsDBNull(oDRCursor.Item("DateEntered")) Then _datDateEntered = CType(oDRCursor.Item("DateEntered"), Date)
            If Not IsDBNull(oDRCursor.Item("LastUpdated")) Then _datLastUpdated = CType(oDRCursor.Item("LastUpdated"), Date)
            If Not IsDBNull(oDRCursor.Item("CreatedBy")) Then _intCreatedBy = CType(oDRCursor.Item("CreatedBy"), Integer)
            If Not IsDBNull(oDRCursor.Item("LastUpdatedBy")) Then _intLastUpdatedBy = CType(oDRCursor.Item("LastUpdatedBy"), Integer)
            If Not IsDBNull(oDRCursor.Item("UseSalutation")) Then _blnUseSalutation = CType(oDRCursor.Item("UseSalutation"), Boolean)
            If Not IsDBNull(oDRCursor.Item("UsePostnominals")) Then _blnUsePostnominals = CType(oDRCursor.Item("UsePostnominals"), Boolean)
            If Not IsDBNull(oDRCursor.Item("UseTitle")) Then _blnUseTitle = CType(oDRCursor.Item("UseTitle"), Boolean)
            ' A NULL InvitationSent leaves the field as it was, so on a fresh instance it stays
            ' Date.MinValue and a later save writes NULL back.
            If Not IsDBNull(oDRCursor.Item("InvitationSent")) Then _datInvitationSent = CType(oDRCursor.Item("InvitationSent"), Date)
            If Not IsDBNull(oDRCursor.Item("Replied")) Then _blnReplied = CType(oDRCursor.Item("Replied"), Boolean)
            If Not IsDBNull(oDRCursor.Item("Present")) Then _blnPresent = CType(oDRCursor.Item("Present"), Boolean)
            If Not IsDBNull(oDRCursor.Item("Attendance")) Then _intAttendance = CType(oDRCursor.Item("Attendance"), Integer)
            If Not IsDBNull(oDRCursor.Item("AttendingWith")) Then _strAttendingWith = CType(oDRCursor.Item("AttendingWith"), String)

        End If

        ' Reached on both branches, so the reader is closed whether or not a row was found.
        oDRCursor.Close()
        oDRCursor = Nothing

        Return blnOK
    End Function

    ''' <summary>
    ''' Returns True when at least one invitation exists for CorrespondenceID whose correspondence
    ''' row also exists; because of the inner join, an invitation without a matching
    ''' tbl_VCRMCorrespondence row counts as absent. Loads no fields.
    ''' </summary>
    Public Function IsUpdateRecord() As Boolean

        Dim blnOK As Boolean = False

        ' Only InvitationID is selected, since the caller needs to know whether a row exists, not
        ' its contents.
        strSQL = "Select InvitationID From tbl_VCRMInvitation INNER JOIN tbl_VCRMCorrespondence ON tbl_VCRMCorrespondence.CorrespondenceID = tbl_VCRMInvitation.CorrespondenceID " & _
         " Where tbl_VCRMInvitation.CorrespondenceID = @CorrespondenceID"

        Dim oDBase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        Dim oCommand As DbCommand = oDBase.GetSqlStringCommand(strSQL)
        oDBase.AddInParameter(oCommand, "@CorrespondenceID", DbType.Guid, _guidCorrespondenceID)
        ' Same reader pattern as GetInvitationDetails; it must be closed below to free the
        ' connection.
        Dim oDRCursor As SqlDataReader = CType(oDBase.ExecuteReader(oCommand), SqlDataReader)

        ' Reading one row is enough; further matches are not counted.
        If oDRCursor.Read Then blnOK = True

        oDRCursor.Close()
        oDRCursor = Nothing

        Return blnOK

    End Function

    ''' <summary>
    ''' Updates the invitation of CorrespondenceID, or inserts one (under a new InvitationID when it is
    ''' empty). Empty Guids and an unset InvitationSent are stored as NULL.
    ''' </summary>
    Public Sub SetInvitationDetails()
        ' The choice between update and insert rests entirely on IsUpdateRecord. An invitation
        ' whose tbl_VCRMCorrespondence row is missing therefore takes the insert branch.
        Dim blnUpdate As Boolean = IsUpdateRecord()
        If blnUpdate Then
            ' Leaves InvitationID, CorrespondenceID, CreatedBy and DateEntered untouched. It sets
            ' the listed columns on every row with this CorrespondenceID.
            strSQL = "Update tbl_VCRMInvitation Set FunctionID = @FunctionID, AddressID = @AddressID, OrganizationID = @OrganizationID, " & _
                     "InvitationSent = @InvitationSent, Attendance = @Attendance, UseSalutation = @UseSalutation, UsePostnominals = @UsePostnominals, " & _
                     "UseTitle = @UseTitle, Replied = @Replied, Present = @Present, AttendingWith = @AttendingWith, LastUpdatedBy = @LastUpdatedBy, " & _
                     "LastUpdated = @LastUpdated Where CorrespondenceID = @CorrespondenceID"
        Else
            ' The generated Guid is kept in the field, so after an insert the caller can read the
            ' new key through InvitationID. A caller-supplied non-empty InvitationID is used as
            ' is.
            If _guidInvitationID.Equals(Guid.Empty) Then _guidInvitationID = Guid.NewGuid
            ' @LastUpdated appears twice in the VALUES list, once for DateEntered and once for
            ' LastUpdated. Both columns therefore receive the same Now value.
            strSQL = "Insert Into tbl_VCRMInvitation (InvitationID, CorrespondenceID, FunctionID, AddressID, OrganizationID, InvitationSent, " & _
                     "Attendance, UseSalutation, UsePostnominals, UseTitle, Replied, Present, AttendingWith, CreatedBy, LastUpdatedBy, DateEntered, " & _
                     "LastUpdated) Values (@InvitationID, @CorrespondenceID, @FunctionID, @AddressID, @OrganizationID, @InvitationSent, @Attendance, " & _
                     "@UseSalutation, @UsePostnominals, @UseTitle, @Replied, @Present, @AttendingWith, @CreatedBy, @LastUpdatedBy, @LastUpdated, @LastUpdated)"
        End If
        Dim oDBase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        Dim oCommand As DbCommand = oDBase.GetSqlStringCommand(strSQL)
        ' These two parameters exist only in the insert text. Adding them for the update is
        ' avoided, so the parameter set matches whichever statement was chosen.
        If Not blnUpdate Then
            oDBase.AddInParameter(oCommand, "@InvitationID", DbType.Guid, _guidInvitationID)
            oDBase.AddInParameter(oCommand, "@CreatedBy", DbType.Int32, _intCreatedBy)
        End If
        oDBase.AddInParameter(oCommand, "@CorrespondenceID", DbType.Guid, _guidCorrespondenceID)
        ' CObj makes both branches of If an Object, so DBNull.Value and the boxed Guid can share
        ' one expression. An empty FunctionID, AddressID or OrganizationID is stored as NULL.
        oDBase.AddInParameter(oCommand, "@FunctionID", DbType.Guid, If(_guidFunctionID.Equals(Guid.Empty), DBNull.Value, CObj(_guidFunctionID)))
        oDBase.AddInParameter(oCommand, "@AddressID", DbType.Guid, If(_guidAddressID.Equals(Guid.Empty), DBNull.Value, CObj(_guidAddressID)))
        oDBase.AddInParameter(oCommand, "@OrganizationID", DbType.Guid, If(_guidOrganizationID.Equals(Guid.Empty), DBNull.Value, CObj(_guidOrganizationID)))
        ' Example: a caller that never assigns InvitationSent leaves Date.MinValue, so NULL is
        ' sent. Any other date is sent as a DateTime.
        oDBase.AddInParameter(oCommand, "@InvitationSent", DbType.DateTime, If(_datInvitationSent = Date.MinValue, DBNull.Value, CObj(_datInvitationSent)))
        oDBase.AddInParameter(oCommand, "@Attendance", DbType.Int32, _intAttendance)
        oDBase.AddInParameter(oCommand, "@UseSalutation", DbType.Boolean, _blnUseSalutation)
        oDBase.AddInParameter(oCommand, "@UsePostnominals", DbType.Boolean, _blnUsePostnominals)
        oDBase.AddInParameter(oCommand, "@UseTitle", DbType.Boolean, _blnUseTitle)
        oDBase.AddInParameter(oCommand, "@Replied", DbType.Boolean, _blnReplied)
        oDBase.AddInParameter(oCommand, "@Present", DbType.Boolean, _blnPresent)
        ' Passed as DbType.String whatever its length.
        oDBase.AddInParameter(oCommand, "@AttendingWith", DbType.String, _strAttendingWith)
        oDBase.AddInParameter(oCommand, "@LastUpdatedBy", DbType.Int32, _intLastUpdatedBy)
        ' Now is the local clock of the machine running this code, not the database server time.
        ' That same instant is used for every timestamp in the statement.
        oDBase.AddInParameter(oCommand, "@LastUpdated", DbType.DateTime, Now)
        ' The affected row count is not checked and nothing is returned. An update that matches no
        ' rows, or a database error, is not reported by a return value; errors propagate as
        ' exceptions.
        oDBase.ExecuteNonQuery(oCommand)
    End Sub

End Class
