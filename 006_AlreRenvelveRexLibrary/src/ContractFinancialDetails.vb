' Loads and saves one row of tbl_VCRMContractFinancials, keyed by TransactionID, through
' properties that mirror its columns. A caller sets ConnectionString and TransactionID and then
' takes one of two paths. Calling Get_ContractFinancials fills the other fields from the row.
' Alternatively the caller assigns the fields and calls Set_ContractFinancials, which asks
' IsUpdate whether the row exists and then issues an UPDATE or an INSERT. New keys come from
' Get_Next_TransactionID, which advances a counter row in tbl_VCRMCounters; the insert writes
' TransactionID as given, so it must be set before saving. Each database method opens its own
' SqlDatabase from the stored connection string.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Public Class ContractFinancialDetails

    ''' <summary>
    ''' Connection string for every SqlDatabase this class creates; each data method reads it at
    ''' call time, so it must be assigned before any of them runs.
    ''' </summary>
    Dim _strConnectionString As String
    ''' <summary>
    ''' Key of the row: used in the WHERE clause of the read, the existence check and the update,
    ''' and written as given on insert.
    ''' </summary>
    Dim _intTransactionID As Integer
    Dim _intContractID As Integer

    ''' <summary>
    ''' DateEntered and LastUpdated receive values only from Get_ContractFinancials;
    ''' Set_ContractFinancials stamps the row with Now() without copying that time back here, so
    ''' after a save these still hold whatever was last loaded.
    ''' </summary>
    Dim _datDateEntered As DateTime
    Dim _datLastUpdated As DateTime
    ''' <summary>
    ''' The update writes only LastUpdatedBy, while CreatedBy reaches the table only through the
    ''' insert.
    ''' </summary>
    Dim _intCreatedBy As Integer
    Dim _intLastUpdatedBy As Integer

    ''' <summary>
    ''' A value left at the DateTime default (year 1) is sent to the database as NULL by
    ''' Set_ContractFinancials rather than as a date.
    ''' </summary>
    Dim _datTransactionDate As DateTime
    Dim _strTransactionName As String
    Dim _strDescription As String
    Dim _intAccountCodeID As Integer
    ''' <summary>
    ''' Credit and Debit are held as Double here but bound as SqlDbType.Money when saved.
    ''' </summary>
    Dim _dblCredit As Double
    Dim _dblDebit As Double
    Dim _intTaxCodeID As Integer
    Dim _dblHours As Double
    Dim _strNotes As String


    Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    '
    ' TransactionID
    '

    Property TransactionID() As Integer
        Get
            Return _intTransactionID
        End Get
        Set(ByVal Value As Integer)
            _intTransactionID = Value
        End Set
    End Property

    '
    ' ContractID
    '

    Property ContractID() As Integer
        Get
            Return _intContractID
        End Get
        Set(ByVal Value As Integer)
            _intContractID = Value
        End Set
    End Property

    '
    ' Date And Time Record Was Entered
    '

    ReadOnly Property DateEntered() As DateTime
        Get
            Return _datDateEntered
        End Get
    End Property

    '
    ' Date And Time Record Was Last Updated
    '

    ReadOnly Property LastUpdated() As DateTime
        Get
            Return _datLastUpdated
        End Get
    End Property

    '
    ' User Record ID (Created By)
    '

    Property CreatedBy() As Integer
        Get
            Return _intCreatedBy
        End Get
        Set(ByVal Value As Integer)
            _intCreatedBy = Value
        End Set
    End Property

    '
    ' User Record ID (Last Updated By)
    '

    Property LastUpdatedBy() As Integer
        Get
            Return _intLastUpdatedBy
        End Get
        Set(ByVal Value As Integer)
            _intLastUpdatedBy = Value
        End Set
    End Property


    Property TransactionDate() As DateTime
        Get
            Return _datTransactionDate
        End Get
        Set(ByVal Value As DateTime)
            _datTransactionDate = Value
        End Set
    End Property


    '
    ' TransactionName
    '

    Property TransactionName() As String
        Get
            Return _strTransactionName
        End Get
        Set(ByVal Value As String)
            _strTransactionName = Value
        End Set
    End Property


    '
    ' Description
    '

    Property Description() As String
        Get
            Return _strDescription
        End Get
        Set(ByVal Value As String)
            _strDescription = Value
        End Set
    End Property


    '
    ' AccountCodeID
    '

    Property AccountCodeID() As Integer
        Get
            Return _intAccountCodeID
        End Get
        Set(ByVal Value As Integer)
            _intAccountCodeID = Value
        End Set
    End Property


    '
    ' Credit
    '

    Property Credit() As Double
        Get
            Return _dblCredit
        End Get
        Set(ByVal Value As Double)
            _dblCredit = Value
        End Set
    End Property


    '
    ' Debit
    '

    Property Debit() As Double
        Get
            Return _dblDebit
        End Get
        Set(ByVal Value As Double)
            _dblDebit = Value
        End Set
    End Property


    '
    ' TaxCodeID
    '

    Property TaxCodeID() As Integer
        Get
            Return _intTaxCodeID
        End Get
        Set(ByVal Value As Integer)
            _intTaxCodeID = Value
        End Set
    End Property


    '
    ' Hours
    '

    Property Hours() As Double
        Get
            Return _dblHours
        End Get
        Set(ByVal Value As Double)
            _dblHours = Value
        End Set
    End Property


    '
    ' Notes
    '

    Property Notes() As String
        Get
            Return _strNotes
        End Get
        Set(ByVal Value As String)
            _strNotes = Value
        End Set
    End Property


    ''' <summary>
    ''' Calls Read once, so only the first matching row is used. Returns True only when a row was
    ''' found; with no row every field keeps its earlier value and False is returned.
    ''' </summary>
    Public Function Get_ContractFinancials() As Boolean
        '
        ' Purpose:          Populate the ContractFinancialDetails object with data from the tbl_VCRMContractFinancials table
        '
        ' Inputs:           Contract's Financial Transactions ID (_TransactionID)
        ' Returns:          True = Success
        '                   False = Unsuccessful

        Dim dbSQLServer As SqlDatabase
        Dim cmdGetSQLCommand As Common.DbCommand
        Dim drContractFinancials As SqlClient.SqlDataReader
        Dim strGetSQL As String

        Dim blnResult As Boolean = False


        strGetSQL = "SELECT * FROM tbl_VCRMContractFinancials WHERE TransactionID = @TransactionID"

        dbSQLServer = New SqlDatabase(_strConnectionString)

        cmdGetSQLCommand = dbSQLServer.GetSqlStringCommand(strGetSQL)
        ' The name is given without the @ that appears in the SQL text; SqlDatabase adds the
        ' prefix when it builds the parameter.
        dbSQLServer.AddInParameter(cmdGetSQLCommand, "TransactionID", SqlDbType.Int, _intTransactionID)

        ' The reader holds its connection open until Close is called below.
        drContractFinancials = CType(dbSQLServer.ExecuteReader(cmdGetSQLCommand), SqlClient.SqlDataReader)

        If drContractFinancials.Read Then
            blnResult = True
            ' ContractID is converted without a DBNull check, so a NULL in that column fails the
            ' implicit conversion to Integer and raises an exception instead of returning False.
            _intContractID = drContractFinancials.Item("ContractID")

            ' For the remaining columns a NULL leaves the field's current value untouched rather
            ' than resetting it; for example, a NULL Notes column read after loading another
            ' transaction keeps that earlier transaction's notes.
            If Not IsDBNull(drContractFinancials.Item("DateEntered")) Then
                _datDateEntered = drContractFinancials.Item("DateEntered")
            End If

            If Not IsDBNull(drContractFinancials.Item("LastUpdated")) Then
                _datLastUpdated = drContractFinancials.Item("LastUpdated")
            End If

            If Not IsDBNull(drContractFinancials.Item("CreatedBy")) Then
                _intCreatedBy = drContractFinancials.Item("CreatedBy")
            End If

            If Not IsDBNull(drContractFinancials.Item("LastUpdatedBy")) Then
                _intLastUpdatedBy = drContractFinancials.Item("LastUpdatedBy")
            End If

            If Not IsDBNull(drContractFinancials.Item("TransactionDate")) Then
                _datTransactionDate = drContractFinancials.Item("TransactionDate")
            End If

            If Not IsDBNull(drContractFinancials.Item("TransactionName")) Then
                _strTransactionName = drContractFinancials.Item("TransactionName")
            End If

            If Not IsDBNull(drContractFinancials.Item("Description")) Then
                _strDescription = drContractFinancials.Item("Description")
            End If

            If Not IsDBNull(drContractFinancials.Item("AccountCodeID")) Then
                _intAccountCodeID = drContractFinancials.Item("AccountCodeID")
            End If

            If Not IsDBNull(drContractFinancials.Item("Credit")) Then
                _dblCredit = drContractFinancials.Item("Credit")
            End If

            If Not IsDBNull(drContractFinancials.Item("Debit")) Then
                _dblDebit = drContractFinancials.Item("Debit")
            End If

            If Not IsDBNull(drContractFinancials.Item("TaxCodeID")) Then
                _intTaxCodeID = drContractFinancials.Item("TaxCodeID")
            End If

            If Not IsDBNull(drContractFinancials.Item("Hours")) Then
                _dblHours = drContractFinancials.Item("Hours")
            End If

            If Not IsDBNull(drContractFinancials.Item("Notes")) Then
                _strNotes = drContractFinancials.Item("Notes")
            End If

        End If

        ' Closing the reader releases the connection held since ExecuteReader.
        drContractFinancials.Close()
        drContractFinancials = Nothing
        dbSQLServer = Nothing

        Return blnResult

    End Function


    ''' <summary>
    ''' Writes the current field values to tbl_VCRMContractFinancials. The choice between UPDATE and
    ''' INSERT rests on a separate IsUpdate query made before the statement is built.
    ''' </summary>
    Public Sub Set_ContractFinancials()
        '
        ' Purpose:  Add/Update record into the tbl_VCRMContractFinancials table
        '

        Dim dbSQLServer As SqlDatabase
        Dim cmdSetSQLCommand As Common.DbCommand
        Dim strFieldNames As String
        Dim strFieldValues As String
        Dim strSetSQL As String
        Dim intNumRows As Integer

        dbSQLServer = New SqlDatabase(_strConnectionString)

        ' IsUpdate opens its own connection and reader, so the existence check and the write below
        ' are two separate round trips to the server.
        If IsUpdate() Then

            ' The SET list leaves out DateEntered and CreatedBy, so the row's creation stamp is
            ' kept on update.
            strSetSQL = "Update tbl_VCRMContractFinancials " & _
                        "Set ContractID = @ContractID, " & _
                            "TransactionDate = @TransactionDate, " & _
                            "TransactionName = @TransactionName, " & _
                            "Description = @Description, " & _
                            "AccountCodeID = @AccountCodeID, " & _
                            "Credit = @Credit, " & _
                            "Debit = @Debit, " & _
                            "TaxCodeID = @TaxCodeID, " & _
                            "Hours = @Hours, " & _
                            "Notes = @Notes, " & _
                            "LastUpdated = @LastUpdated, " & _
                            "LastUpdatedBy = @LastUpdatedBy " & _
                        " Where TransactionID = @TransactionID"


            cmdSetSQLCommand = dbSQLServer.GetSqlStringCommand(strSetSQL)

            '
            ' Setup parameters with names identical to those in the SQL statement
            '
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "ContractID", SqlDbType.Int, _intContractID)

            ' A DateTime never assigned formats as 0001-01-01, which SQL Server's datetime type
            ' cannot store, so that case is sent as NULL. Any other value is passed as text in
            ' year/month/day hour:minute:second form for conversion to datetime.
            If Format(_datTransactionDate, "yyyy-MM-dd") = "0001-01-01" Then
                dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionDate", SqlDbType.DateTime, DBNull.Value)
            Else
                dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionDate", SqlDbType.DateTime, Format(_datTransactionDate, "yyyy/MM/dd HH:mm:ss"))
            End If

            dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionName", SqlDbType.NVarChar, _strTransactionName)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Description", SqlDbType.NText, _strDescription)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "AccountCodeID", SqlDbType.Int, _intAccountCodeID)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Credit", SqlDbType.Money, _dblCredit)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Debit", SqlDbType.Money, _dblDebit)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "TaxCodeID", SqlDbType.Int, _intTaxCodeID)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Hours", SqlDbType.Float, _dblHours)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Notes", SqlDbType.NText, _strNotes)

            ' LastUpdated is taken from the local clock at save time, not from the _datLastUpdated
            ' field.
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)

            ' TransactionID only selects the row to change; it is not itself in the SET list.
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionID", SqlDbType.Int, _intTransactionID)

        Else

            ' Every column is listed explicitly, including TransactionID, so the key is supplied
            ' by the caller rather than generated by the insert.
            strFieldNames = "(TransactionID, " & _
                            "ContractID, " & _
                            "TransactionDate, " & _
                            "TransactionName, " & _
                            "Description, " & _
                            "AccountCodeID, " & _
                            "Credit, " & _
                            "Debit, " & _
                            "TaxCodeID, " & _
                            "Hours, " & _
                            "Notes, " & _
                            "LastUpdated, " & _
                            "LastUpdatedBy, " & _
                            "DateEntered, " & _
                            "CreatedBy)"

            strFieldValues = "(@TransactionID, " & _
                             "@ContractID, " & _
                             "@TransactionDate, " & _
                             "@TransactionName, " & _
                             "@Description, " & _
                             "@AccountCodeID, " & _
                             "@Credit, " & _
                             "@Debit, " & _
                             "@TaxCodeID, " & _
                             "@Hours, " & _
                             "@Notes, " & _
                             "@LastUpdated, " & _
                             "@LastUpdatedBy, " & _
                             "@DateEntered, " & _
                             "@CreatedBy)"

            strSetSQL = "Insert Into tbl_VCRMContractFinancials " & strFieldNames & " Values " & strFieldValues
            cmdSetSQLCommand = dbSQLServer.GetSqlStringCommand(strSetSQL)

            '
            ' Setup parameters with names identical to those in the SQL statement
            '
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionID", SqlDbType.Int, _intTransactionID)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "ContractID", SqlDbType.Int, _intContractID)

            ' Same default-date-to-NULL rule as in the update branch.
            If Format(_datTransactionDate, "yyyy-MM-dd") = "0001-01-01" Then
                dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionDate", SqlDbType.DateTime, DBNull.Value)
            Else
                dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionDate", SqlDbType.DateTime, Format(_datTransactionDate, "yyyy/MM/dd HH:mm:ss"))
            End If

            dbSQLServer.AddInParameter(cmdSetSQLCommand, "TransactionName", SqlDbType.NVarChar, _strTransactionName)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Description", SqlDbType.NText, _strDescription)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "AccountCodeID", SqlDbType.Int, _intAccountCodeID)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Credit", SqlDbType.Money, _dblCredit)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Debit", SqlDbType.Money, _dblDebit)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "TaxCodeID", SqlDbType.Int, _intTaxCodeID)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Hours", SqlDbType.Float, _dblHours)
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "Notes", SqlDbType.NText, _strNotes)

            dbSQLServer.AddInParameter(cmdSetSQLCommand, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)

            ' DateEntered and LastUpdated come from two Now() calls formatted to whole seconds, so
            ' on a new row they normally hold the same value.
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "DateEntered", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "CreatedBy", SqlDbType.Int, _intCreatedBy)

        End If

        ' Executes whichever of the two prepared statements was built above.
        intNumRows = dbSQLServer.ExecuteNonQuery(cmdSetSQLCommand)

    End Sub

    ''' <summary>
    ''' Returns True when a row with the current TransactionID exists. Only the key column is read,
    ''' so no field of this object changes.
    ''' </summary>
    Public Function IsUpdate() As Boolean
        '
        ' Purpose:          Check to see if record exists in the database
        '
        ' Inputs:           Contact's Financial Transactions ID (_TransactionID)
        ' Returns:          True = Exists
        '                   False = Doesn't Exist

        Dim dbSQLServer As SqlDatabase
        Dim cmdGetSQLCommand As Common.DbCommand
        Dim drTransactions As SqlClient.SqlDataReader
        Dim strGetSQL As String

        Dim blnResult As Boolean = False


        strGetSQL = "SELECT TransactionID FROM tbl_VCRMContractFinancials WHERE TransactionID = @TransactionID"

        dbSQLServer = New SqlDatabase(_strConnectionString)

        cmdGetSQLCommand = dbSQLServer.GetSqlStringCommand(strGetSQL)
        dbSQLServer.AddInParameter(cmdGetSQLCommand, "TransactionID", SqlDbType.Int, _intTransactionID)

        drTransactions = CType(dbSQLServer.ExecuteReader(cmdGetSQLCommand), SqlClient.SqlDataReader)

        If drTransactions.Read Then
            blnResult = True
        End If

        drTransactions.Close()
        drTransactions = Nothing
        dbSQLServer = Nothing

        Return blnResult

    End Function


    ''' <summary>
    ''' Advances the counter row with RecID = 1 and reads it back in one batch wrapped in BEGIN
    ''' TRAN/COMMIT TRAN, returning the new value. For example, a stored counter of 41 becomes 42
    ''' and 42 is returned. If no row has RecID = 1, the UPDATE touches nothing, the SELECT returns
    ''' no row and the function returns 0.
    ''' </summary>
    Public Function Get_Next_TransactionID() As Integer
        '
        ' Purpose:          Get the next available ID for the tbl_VCRMContractFinancials table
        '
        ' Inputs:           None
        ' Returns:          Next TransactionID in the Counter table (tbl_VCRMCounters)

        Dim dbSQLServer As SqlDatabase
        Dim drCounters As SqlClient.SqlDataReader
        Dim strGetSQL As String
        Dim intResult As Integer = 0


        strGetSQL = "BEGIN TRAN; " & _
                    "Update tbl_VCRMCounters " & _
                    "SET TransactionID = TransactionID + 1 " & _
                    "WHERE RecID = 1; " & _
                    "SELECT TransactionID FROM tbl_VCRMCounters WHERE RecID = 1; COMMIT TRAN"

        dbSQLServer = New SqlDatabase(_strConnectionString)

        ' The UPDATE produces no result set, so the reader's first result is the single
        ' TransactionID value from the SELECT.
        drCounters = CType(dbSQLServer.ExecuteReader(CommandType.Text, strGetSQL), SqlClient.SqlDataReader)

        If drCounters.Read Then
            intResult = drCounters.Item("TransactionID")
        End If

        drCounters.Close()
        drCounters = Nothing
        dbSQLServer = Nothing

        Return intResult

    End Function

End Class
