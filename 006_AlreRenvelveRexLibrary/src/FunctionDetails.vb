' Holds one row of tbl_VCRMFunction in memory and moves it to and from SQL Server through the
' Enterprise Library SqlDatabase. Set ConnectionString and FunctionID first: GetFunctionDetails
' fills the fields from that row, and SetFunctionDetails writes them back, asking IsUpdateRecord
' whether to update or insert. DateEntered and LastUpdated are read-only and change only when
' GetFunctionDetails runs. ToBeDeleted lives only in memory: neither the read nor the save touches
' it.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class FunctionDetails
    ''' <summary>
    ''' Each database method opens its own SqlDatabase from this value, so it must be set before any
    ''' of them is called.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' Guid.Empty marks a record that has never been saved. SetFunctionDetails swaps it for a new
    ''' Guid when it inserts.
    ''' </summary>
    Private _guidFunctionID As System.Guid
    Private _guidVenueID As System.Guid
    Private _strFunctionName As String = ""
    Private _strFunctionDescription As String = ""
    Private _intFunctionCategoryID As Integer
    ''' <summary>
    ''' The default Date.MinValue counts as "no date" and is saved as NULL.
    ''' </summary>
    Private _datFunctionDate As Date
    Private _strFunctionNotes As String = ""
    Private _blnFunctionGuests As Boolean = False
    Private _datDateEntered As Date
    Private _datLastUpdated As Date
    Private _intCreatedBy As Integer
    Private _intLastUpdatedBy As Integer
    Private _intOwningGroupID As Integer
    Private _blnToBeDeleted As Boolean = False

    ''' <summary>
    ''' Shared by every method. IsUpdateRecord overwrites it, which is why SetFunctionDetails calls
    ''' that method before building its own statement.
    ''' </summary>
    Private strSQL As String


    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get

        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property
    Public Property FunctionID() As System.Guid
        Get
            Return _guidFunctionID
        End Get

        Set(ByVal Value As System.Guid)
            _guidFunctionID = Value
        End Set
    End Property
    Public Property VenueID() As System.Guid
        Get
            Return _guidVenueID
        End Get

        Set(ByVal Value As System.Guid)
            _guidVenueID = Value
        End Set
    End Property
    Public Property FunctionName() As String
        Get
            Return _strFunctionName
        End Get

        Set(ByVal Value As String)
            _strFunctionName = Value
        End Set
    End Property
    Public Property FunctionDescription() As String
        Get
            Return _strFunctionDescription
        End Get

        Set(ByVal Value As String)
            _strFunctionDescription = Value
        End Set
    End Property
    Public Property FunctionCategoryID() As Integer
        Get
            Return _intFunctionCategoryID
        End Get

        Set(ByVal Value As Integer)
            _intFunctionCategoryID = Value
        End Set
    End Property
    Public Property FunctionDate() As Date
        Get
            Return _datFunctionDate
        End Get

        Set(ByVal Value As Date)
            _datFunctionDate = Value
        End Set
    End Property
    Public Property FunctionNotes() As String
        Get
            Return _strFunctionNotes
        End Get

        Set(ByVal Value As String)
            _strFunctionNotes = Value
        End Set
    End Property
    Public Property FunctionGuests() As Boolean
        Get
            Return _blnFunctionGuests
        End Get

        Set(ByVal Value As Boolean)
            _blnFunctionGuests = Value
        End Set
    End Property
    Public ReadOnly Property DateEntered() As Date
        Get
            Return _datDateEntered
        End Get
    End Property
    Public ReadOnly Property LastUpdated() As Date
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
    Public Property OwningGroupID() As Integer
        Get
            Return _intOwningGroupID
        End Get

        Set(ByVal Value As Integer)
            _intOwningGroupID = Value
        End Set
    End Property
    Public Property ToBeDeleted() As Boolean
        Get
            Return _blnToBeDeleted
        End Get

        Set(ByVal Value As Boolean)
            _blnToBeDeleted = Value
        End Set
    End Property

    ''' <summary>
    ''' If no row matches, every field keeps its current value. A NULL column also leaves its field
    ''' untouched, so values from an earlier load or assignment can remain.
    ''' </summary>
    Public Sub GetFunctionDetails()
        strSQL = "Select * From tbl_VCRMFunction " & _
                    " Where FunctionID = '" & _guidFunctionID.ToString & "'"
        Dim cmdDetails As SqlDataReader
        Dim dbDetails As New SqlDatabase(_strConnectionString)
        ' The cast relies on SqlDatabase handing back a SqlDataReader for a SQL Server connection.
        cmdDetails = CType(dbDetails.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If cmdDetails.Read Then
            If Not IsDBNull(cmdDetails("VenueID")) Then
                _guidVenueID = CType(cmdDetails("VenueID"), System.Guid)
            End If
            If Not IsDBNull(cmdDetails("FunctionName")) Then
                _strFunctionName = CType(cmdDetails("FunctionName"), String)
            End If
            If Not IsDBNull(cmdDetails("FunctionDescription")) Then
                _strFunctionDescription = CType(cmdDetails("FunctionDescription"), String)
            End If
            If Not IsDBNull(cmdDetails("FunctionCategoryID")) Then
                _intFunctionCategoryID = CType(cmdDetails("FunctionCategoryID"), Integer)
            End If
            If Not IsDBNull(cmdDetails("FunctionDate")) Then
                _datFunctionDate = CType(cmdDetails("FunctionDate"), Date)
            End If
            If Not IsDBNull(cmdDetails("FunctionNotes")) Then
                _strFunctionNotes = CType(cmdDetails("FunctionNotes"), String)
            End If
            If Not IsDBNull(cmdDetails("FunctionGuests")) Then
                _blnFunctionGuests = CType(cmdDetails("FunctionGuests"), Boolean)
            End If
            If Not IsDBNull(cmdDetails("DateEntered")) Then
                _datDateEntered = CType(cmdDetails("DateEntered"), Date)
            End If
            If Not IsDBNull(cmdDetails("LastUpdated")) Then
                _datLastUpdated = CType(cmdDetails("LastUpdated"), Date)
            End If
            If Not IsDBNull(cmdDetails("CreatedBy")) Then
                _intCreatedBy = CType(cmdDetails("CreatedBy"), Integer)
            End If
            If Not IsDBNull(cmdDetails("LastUpdatedBy")) Then
                _intLastUpdatedBy = CType(cmdDetails("LastUpdatedBy"), Integer)
            End If
            If Not IsDBNull(cmdDetails("OwningGroupID")) Then
                _intOwningGroupID = CType(cmdDetails("OwningGroupID"), Integer)
            End If
        End If
        ' Closing the reader releases the connection opened for it, and the connection stays held
        ' until this runs.
        cmdDetails.Close()
        cmdDetails = Nothing
    End Sub
    ''' <summary>
    ''' Returns True only when a row with the current FunctionID already exists. It does not compare
    ''' any other column.
    ''' </summary>
    Public Function IsUpdateRecord() As Boolean
        Dim blnOK As Boolean = False
        strSQL = "Select FunctionID From tbl_VCRMFunction " & _
                    " Where FunctionID = '" & _guidFunctionID.ToString & "'"
        Dim cmdCheck As SqlDataReader
        Dim dbCheck As New SqlDatabase(_strConnectionString)
        cmdCheck = CType(dbCheck.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If cmdCheck.Read Then
            blnOK = True
        End If
        cmdCheck.Close()
        cmdCheck = Nothing
        Return blnOK
    End Function
    ''' <summary>
    ''' Updates the row for FunctionID, or inserts one (under a new FunctionID when it is empty). An
    ''' empty VenueID and an unset FunctionDate are stored as NULL.
    ''' </summary>
    Public Sub SetFunctionDetails()
        ' AndAlso skips the lookup for an empty ID. A new object with Guid.Empty is inserted under
        ' a fresh Guid, while an object whose non-empty ID is absent from the table is inserted
        ' under that same ID.
        Dim blnUpdate As Boolean = Not _guidFunctionID.Equals(Guid.Empty) AndAlso IsUpdateRecord()
        If blnUpdate Then
            strSQL = "Update tbl_VCRMFunction Set VenueID = @VenueID, FunctionName = @FunctionName, FunctionDescription = @FunctionDescription, " & _
                     "FunctionNotes = @FunctionNotes, FunctionCategoryID = @FunctionCategoryID, FunctionDate = @FunctionDate, " & _
                     "FunctionGuests = @FunctionGuests, OwningGroupID = @OwningGroupID, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated " & _
                     "Where FunctionID = @FunctionID"
        Else
            If _guidFunctionID.Equals(Guid.Empty) Then _guidFunctionID = Guid.NewGuid
            ' DateEntered and LastUpdated both take the @LastUpdated value, so a new row gets one
            ' identical timestamp in both.
            strSQL = "Insert Into tbl_VCRMFunction (FunctionID, VenueID, FunctionName, FunctionDescription, FunctionNotes, FunctionCategoryID, " & _
                     "FunctionDate, FunctionGuests, OwningGroupID, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated) Values (@FunctionID, @VenueID, " & _
                     "@FunctionName, @FunctionDescription, @FunctionNotes, @FunctionCategoryID, @FunctionDate, @FunctionGuests, @OwningGroupID, " & _
                     "@CreatedBy, @LastUpdatedBy, @LastUpdated, @LastUpdated)"
        End If
        Dim dbSave As New SqlDatabase(_strConnectionString)
        Dim cmdSave As System.Data.Common.DbCommand = dbSave.GetSqlStringCommand(strSQL)
        dbSave.AddInParameter(cmdSave, "FunctionID", SqlDbType.UniqueIdentifier, _guidFunctionID)
        ' Added only for inserts, because the update text has no @CreatedBy placeholder. An
        ' existing row's creator is therefore never changed.
        If Not blnUpdate Then dbSave.AddInParameter(cmdSave, "CreatedBy", SqlDbType.Int, _intCreatedBy)
        ' CObj makes both branches Object, so Option Strict accepts mixing DBNull and Guid in one
        ' If expression.
        dbSave.AddInParameter(cmdSave, "VenueID", SqlDbType.UniqueIdentifier, If(_guidVenueID.Equals(Guid.Empty), DBNull.Value, CObj(_guidVenueID)))
        dbSave.AddInParameter(cmdSave, "FunctionName", SqlDbType.NVarChar, _strFunctionName)
        dbSave.AddInParameter(cmdSave, "FunctionDescription", SqlDbType.NVarChar, _strFunctionDescription)
        dbSave.AddInParameter(cmdSave, "FunctionNotes", SqlDbType.NText, _strFunctionNotes)
        dbSave.AddInParameter(cmdSave, "FunctionCategoryID", SqlDbType.Int, _intFunctionCategoryID)
        dbSave.AddInParameter(cmdSave, "FunctionDate", SqlDbType.DateTime, If(_datFunctionDate = Date.MinValue, DBNull.Value, CObj(_datFunctionDate)))
        dbSave.AddInParameter(cmdSave, "FunctionGuests", SqlDbType.Bit, _blnFunctionGuests)
        dbSave.AddInParameter(cmdSave, "OwningGroupID", SqlDbType.Int, _intOwningGroupID)
        dbSave.AddInParameter(cmdSave, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
        ' The timestamp comes from this machine's clock. It is not copied into _datLastUpdated, so
        ' the LastUpdated property shows the old value until GetFunctionDetails runs again.
        dbSave.AddInParameter(cmdSave, "LastUpdated", SqlDbType.DateTime, Now)
        ' The rows-affected count is ignored, so an update that matches nothing still completes
        ' without error.
        dbSave.ExecuteNonQuery(cmdSave)
    End Sub
End Class
