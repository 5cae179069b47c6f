' Loads and saves one correspondence record in tbl_VCRMCorrespondence, keyed by a Guid, and links
' attachment rows to it. GetCorrespondenceDetails fills the fields from the record joined with its
' attachments. SetCorrepondenceDetails first asks IsUpdateRecord whether the key exists, then
' updates or inserts. When UpdateGUID is set, it calls SetAttachmentWithID to claim attachment
' rows uploaded under that Guid. GetValidContactEmailAddress turns a semicolon-separated recipient
' string into an address list, looking up bracketed contact entries through AddressDetails.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class CorrespondenceDetails

    ''' <summary>
    ''' Connection string for every SqlDatabase created here; it must be set before any data method
    ''' is called.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' Guid.Empty means there is no record yet: the read and the existence check skip the database,
    ''' and the save generates a new Guid.
    ''' </summary>
    Private _guidCorrespondenceID As Guid
    Private _guidOrganizationID As Guid
    Private _guidContactID As Guid
    Private _intCorrespondenceTypeID As Integer
    Private _intCorrespondenceStatusID As Integer
    Private _guidParentID As Guid

    Private _datDateEntered As DateTime
    Private _datLastUpdated As DateTime
    Private _intCreatedBy As Integer
    Private _intLastUpdatedBy As Integer

    Private _datPerformedOn As DateTime
    Private _intDuration As Integer

    ''' <summary>
    ''' Text fields start as empty strings, so a save with nothing assigned writes empty text rather
    ''' than NULL.
    ''' </summary>
    Private _strSubject As String = ""
    Private _strMessage As String = ""

    Private _strMailFrom As String = ""
    Private _strMailTo As String = ""
    Private _strMailCc As String = ""
    Private _strMailBcc As String = ""
    Private _blnSendMail As Boolean = False

    ''' <summary>
    ''' Tag shared with attachment rows; SetAttachmentWithID claims the rows carrying this value for
    ''' the current CorrespondenceID.
    ''' </summary>
    Private _guidUpdateGuid As Guid

    ''' <summary>
    ''' Statement text shared by all database methods. SetCorrepondenceDetails calls IsUpdateRecord,
    ''' which overwrites it, before building its own statement. SetAttachmentWithID overwrites it
    ''' again afterwards, so each statement must be turned into a command before the next method
    ''' runs.
    ''' </summary>
    Dim strSQL As String

    Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    Property CorrespondenceID() As Guid
        Get
            Return _guidCorrespondenceID
        End Get
        Set(ByVal Value As Guid)
            _guidCorrespondenceID = Value
        End Set
    End Property


    Property OrganizationID() As Guid
        Get
            Return _guidOrganizationID
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property


    Property ContactID() As Guid
        Get
            Return _guidContactID
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property


    Property CorrespondenceTypeID() As Integer
        Get
            Return _intCorrespondenceTypeID
        End Get
        Set(ByVal Value As Integer)
            _intCorrespondenceTypeID = Value
        End Set
    End Property


    Property CorrespondenceStatusID() As Integer
        Get
            Return _intCorrespondenceStatusID
        End Get
        Set(ByVal Value As Integer)
            _intCorrespondenceStatusID = Value
        End Set
    End Property


    Property ParentID() As Guid
        Get
            Return _guidParentID
        End Get
        Set(ByVal Value As Guid)
            _guidParentID = Value
        End Set
    End Property

    '
    ' Date and time record was entered
    '

    Property DateEntered() As DateTime
        Get
            Return _datDateEntered
        End Get
        Set(ByVal Value As DateTime)
            _datDateEntered = Value
        End Set
    End Property

    '
    ' Date and time record was last updated
    '

    Property LastUpdated() As DateTime
        Get
            Return _datLastUpdated
        End Get
        Set(ByVal Value As DateTime)
            _datLastUpdated = Value
        End Set
    End Property

    '
    ' User record ID (Created by)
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
    ' User record ID (Last updated by)
    '

    Property LastUpdatedBy() As Integer
        Get
            Return _intLastUpdatedBy
        End Get
        Set(ByVal Value As Integer)
            _intLastUpdatedBy = Value
        End Set
    End Property


    Property PerformedOn() As DateTime
        Get
            Return _datPerformedOn
        End Get
        Set(ByVal Value As DateTime)
            _datPerformedOn = Value
        End Set
    End Property


    Property Duration() As Integer
        Get
            Return _intDuration
        End Get
        Set(ByVal Value As Integer)
            _intDuration = Value
        End Set
    End Property

    Property Subject() As String
        Get
            Return _strSubject
        End Get
        Set(ByVal Value As String)
            _strSubject = Value
        End Set
    End Property

    Property Message() As String
        Get
            Return _strMessage
        End Get
        Set(ByVal Value As String)
            _strMessage = Value
        End Set
    End Property

    Property MailFrom() As String
        Get
            Return _strMailFrom
        End Get
        Set(ByVal Value As String)
            _strMailFrom = Value
        End Set
    End Property

    Property MailTo() As String
        Get
            Return _strMailTo
        End Get
        Set(ByVal Value As String)
            _strMailTo = Value
        End Set
    End Property

    Property MailCc() As String
        Get
            Return _strMailCc
        End Get
        Set(ByVal Value As String)
            _strMailCc = Value
        End Set
    End Property

    Property MailBcc() As String
        Get
            Return _strMailBcc
        End Get
        Set(ByVal Value As String)
            _strMailBcc = Value
        End Set
    End Property


    Property SendMail() As Boolean
        Get
            Return _blnSendMail
        End Get
        Set(ByVal Value As Boolean)
            _blnSendMail = Value
        End Set
    End Property


    Property UpdateGUID() As Guid
        Get
            Return _guidUpdateGuid
        End Get
        Set(ByVal Value As Guid)
            _guidUpdateGuid = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns False without a query when CorrespondenceID is Guid.Empty. Otherwise only the first
    ''' row of the join is read; a record with several attachments yields one row per attachment,
    ''' and the rest are ignored.
    ''' </summary>
    Public Function GetCorrespondenceDetails() As Boolean
        '
        ' Purpose:			Populate the ContactCorrespondenceDetails object with data from
        '                   the tbl_VCRMCorrespondence table
        '
        ' Inputs:			CorrespondenceID (intCorrespondenceID)
        ' Returns:			True = Success
        '                   False = Unsuccessful

        Dim dbSQLServer As SqlDatabase
        Dim cmdGetSQLCommand As Common.DbCommand
        Dim drGetDetails As SqlClient.SqlDataReader
        Dim blnResult As Boolean = False

        If Not _guidCorrespondenceID.Equals(Guid.Empty) Then 'Validate the CorrespondenceID

            ' Because of the LEFT OUTER JOIN, a record without attachments still returns one row,
            ' with NULLs in the attachment columns. Both tables contribute a CorrespondenceID
            ' column; reading it by name yields the first such column in the result, which is the
            ' correspondence table's, since its columns come first in the *.
            strSQL = "Select *, UpdateGUID " & _
                     "From tbl_VCRMCorrespondence " & _
                        "LEFT OUTER JOIN tbl_VCRMContactCorrespondenceAttachments " & _
                            "ON tbl_VCRMContactCorrespondenceAttachments.CorrespondenceID = tbl_VCRMCorrespondence.CorrespondenceID " & _
                     "Where tbl_VCRMCorrespondence.CorrespondenceID = @CorrespondenceID"

            dbSQLServer = New SqlDatabase(_strConnectionString)
            cmdGetSQLCommand = dbSQLServer.GetSqlStringCommand(strSQL)
            dbSQLServer.AddInParameter(cmdGetSQLCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, _guidCorrespondenceID)
            drGetDetails = CType(dbSQLServer.ExecuteReader(cmdGetSQLCommand), SqlClient.SqlDataReader)

            Try
            If drGetDetails.Read Then
                blnResult = True
                If Not IsDBNull(drGetDetails.Item("CorrespondenceID")) Then
                    _guidCorrespondenceID = CType(drGetDetails.Item("CorrespondenceID"), Guid)
                End If
                If Not IsDBNull(drGetDetails.Item("OrganizationID")) Then
                    _guidOrganizationID = CType(drGetDetails.Item("OrganizationID"), Guid)
                End If
                If Not IsDBNull(drGetDetails.Item("ContactID")) Then
                    _guidContactID = CType(drGetDetails.Item("ContactID"), Guid)
                End If
                If Not IsDBNull(drGetDetails.Item("ParentID")) Then
                    _guidParentID = CType(drGetDetails.Item("ParentID"), Guid)
                End If
                ' UpdateGUID comes from the joined result and may be NULL; the field then keeps
                ' its previous value.
                If Not IsDBNull(drGetDetails.Item("UpdateGUID")) Then
                    _guidUpdateGuid = CType(drGetDetails.Item("UpdateGUID"), Guid)
                End If
                ' From here on every column except PerformedOn is read without a DBNull check, so
                ' a NULL in any of them raises a conversion error. The exception propagates out of
                ' the method, and the Finally block still closes the reader.
                _intCorrespondenceTypeID = drGetDetails.Item("CorrespondenceTypeID")
                _intCorrespondenceStatusID = drGetDetails.Item("CorrespondenceStatusID")

                _datDateEntered = drGetDetails.Item("DateEntered")
                _datLastUpdated = drGetDetails.Item("LastUpdated")
                _intCreatedBy = drGetDetails.Item("CreatedBy")
                _intLastUpdatedBy = drGetDetails.Item("LastUpdatedBy")

                If Not IsDBNull(drGetDetails.Item("PerformedOn")) Then
                    _datPerformedOn = drGetDetails.Item("PerformedOn")
                End If

                _intDuration = drGetDetails.Item("Duration")


                _strSubject = drGetDetails.Item("Subject")
                _strMessage = drGetDetails.Item("Message")
                _strMailFrom = drGetDetails.Item("MailFrom")
                _strMailTo = drGetDetails.Item("MailTo")
                _strMailCc = drGetDetails.Item("MailCc")
                _strMailBcc = drGetDetails.Item("MailBcc")
                _blnSendMail = drGetDetails.Item("SendMail")

            End If

            Finally
            ' Runs both after a successful read and after a conversion error, releasing the
            ' reader's connection.
            drGetDetails.Close()
            drGetDetails = Nothing
            End Try

        End If

        Return blnResult

    End Function

    ''' <summary>
    ''' Moves attachment rows tagged with UpdateGUID onto the current CorrespondenceID. Only rows
    ''' with no CorrespondenceID or a negative SeqNum are touched, and ABS clears the negative mark.
    ''' For example, a row with SeqNum -3 ends with SeqNum 3 and no longer matches the second
    ''' condition.
    ''' </summary>
    Public Sub SetAttachmentWithID()
        '
        ' Purpose:          Associate unassigned attachments with the current correspondence record
        '
        ' Inputs:           None
        ' Returns:          Nothing

        Dim dbSQLServer As SqlDatabase
        Dim cmdSetSQLCommand As Common.DbCommand
        Dim intNumRows As Integer

        dbSQLServer = New SqlDatabase(_strConnectionString)


        strSQL = "Update tbl_VCRMContactCorrespondenceAttachments " & _
                 "Set CorrespondenceID = @CorrespondenceID, " & _
                     "SeqNum = ABS(SeqNum) " & _
                 " Where UpdateGUID = @UpdateGUID " & _
                 " And (CorrespondenceID IS NULL OR SeqNum < 0)"


        cmdSetSQLCommand = dbSQLServer.GetSqlStringCommand(strSQL)

        '
        ' Setup parameters with names identical to those in the SQL statement
        '
        If _guidCorrespondenceID.Equals(Guid.Empty) Then
            ' An empty CorrespondenceID is written as NULL, so the rows stay unassigned and are
            ' matched again by the IS NULL condition on a later call.
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, DBNull.Value)
        Else
            dbSQLServer.AddInParameter(cmdSetSQLCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, _guidCorrespondenceID)
        End If

        dbSQLServer.AddInParameter(cmdSetSQLCommand, "UpdateGUID", SqlDbType.UniqueIdentifier, _guidUpdateGuid)

        ' Zero updated rows is a normal outcome when nothing was uploaded under UpdateGUID.
        intNumRows = dbSQLServer.ExecuteNonQuery(cmdSetSQLCommand)

    End Sub


    ''' <summary>
    ''' Existence test for the current CorrespondenceID; Guid.Empty returns False without a query.
    ''' On a match the key is read back into the field, leaving it with the same value.
    ''' </summary>
    Public Function IsUpdateRecord() As Boolean
        '
        ' Purpose:			Check for the existence of a record
        '
        ' Inputs:			Correspondence's ID (intCorrespondenceID)
        ' Returns:			True = Record exists
        '                   False = Record does not exist

        Dim dbSQLServer As SqlDatabase
        Dim cmdGetSQLCommand As Common.DbCommand
        Dim drGetDetails As SqlClient.SqlDataReader
        Dim blnResult As Boolean = False

        If Not _guidCorrespondenceID.Equals(Guid.Empty) Then

            strSQL = "Select CorrespondenceID " & _
                     "From tbl_VCRMCorrespondence " & _
                     "Where CorrespondenceID = @CorrespondenceID"

            dbSQLServer = New SqlDatabase(_strConnectionString)
            cmdGetSQLCommand = dbSQLServer.GetSqlStringCommand(strSQL)
            dbSQLServer.AddInParameter(cmdGetSQLCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, _guidCorrespondenceID)
            drGetDetails = CType(dbSQLServer.ExecuteReader(cmdGetSQLCommand), SqlClient.SqlDataReader)

            If drGetDetails.Read Then
                blnResult = True
                If Not IsDBNull(drGetDetails.Item("CorrespondenceID")) Then
                    _guidCorrespondenceID = CType(drGetDetails.Item("CorrespondenceID"), Guid)
                End If
            End If

            drGetDetails.Close()
            drGetDetails = Nothing

        End If

        Return blnResult

    End Function

    ''' <summary>
    ''' Builds an address list from Recipients, split on ';'. Entries for which utils1.IsValidEmail
    ''' returns True are kept as written. For any other entry, the first comma-separated item inside
    ''' [ ] is parsed as a Guid and looked up through AddressDetails. That lookup contributes the
    ''' record's EmailAddress1 when Get_AddressDetails returns True; entries that match neither way
    ''' are dropped without error.
    ''' </summary>
    Public Function GetValidContactEmailAddress(ByVal Recipients As String) As String

        Dim i As Integer
        Dim intBlockStart As Integer = 0
        Dim intBlockSize As Integer = 0

        Dim strTmpReturnValue As String = ""

        Dim utils1 As New utils1
        Dim RecipientList(), RecipientDetails() As String

        Dim addDetails1 As AddressDetails


        RecipientList = Split(Recipients, ";")
        intBlockStart = 0
        intBlockSize = 0

        utils1.ConnectionString = _strConnectionString

        For i = 0 To RecipientList.Length - 1
            RecipientDetails = Nothing

            If utils1.IsValidEmail(RecipientList(i)) Then
                'The Email Address Is Valid
                strTmpReturnValue = strTmpReturnValue & RecipientList(i) & ";"
            Else
                '
                ' Process the contact address data found between the square brackets ([])
                '
                intBlockStart = InStr(RecipientList(i), "[", CompareMethod.Text) + 1
                ' InStr is 1-based and returns 0 when the character is absent. For 'Jo [G,1]' the
                ' '[' is at 4, so the block starts at 5; the ']' is at 8, so the size is 3 and Mid
                ' gives 'G,1'. With neither bracket present the size is 0 - 1 = -1 and the entry
                ' is skipped.
                intBlockSize = InStr(RecipientList(i), "]", CompareMethod.Text) - intBlockStart

                If intBlockSize > 0 Then
                    'Get the contents between the square brackets ([ ])
                    RecipientDetails = Split(Mid(RecipientList(i), intBlockStart, intBlockSize), ",")

                    Try

                        addDetails1 = New AddressDetails
                        addDetails1.ConnectionString = _strConnectionString

                        ' Only the first item inside the brackets is used. Text that is not a
                        ' valid Guid makes the constructor throw, and the empty Catch below
                        ' discards the entry. ParentTypeID and AddressNumber take the same fixed
                        ' values for every lookup.
                        addDetails1.ParentID = New Guid(RecipientDetails(0))
                        addDetails1.ParentTypeID = 2

                        addDetails1.AddressNumber = 1


                        ' An address is appended only when the lookup reports a record;
                        ' EmailAddress1 is appended as returned, without passing through
                        ' IsValidEmail.
                        If addDetails1.Get_AddressDetails Then

                            'Email address 1 is valid.
                            strTmpReturnValue = strTmpReturnValue & addDetails1.EmailAddress1 & ";"


                        End If

                    Catch ex As Exception

                    End Try
                End If

            End If

        Next i


        'Remove the trailing semicolon
        If Len(strTmpReturnValue) > 0 Then
            ' Drops the separator after the last address; for 'a@x;b@y;' the length is 8 and Left
            ' keeps 7 characters. An empty result is returned unchanged.
            strTmpReturnValue = Left(strTmpReturnValue, Len(strTmpReturnValue) - 1)
        End If

        Return strTmpReturnValue

    End Function

    ''' <summary>
    ''' Updates the row for CorrespondenceID, or inserts one (under a new CorrespondenceID when it is
    ''' empty), then claims the attachments uploaded under UpdateGUID with SetAttachmentWithID.
    ''' </summary>
    Public Sub SetCorrepondenceDetails()
        Dim dbSQLServer As New SqlDatabase(_strConnectionString)
        Dim cmdSetSQLCommand As Common.DbCommand
        ' The existence check runs first and decides both the statement and whether CreatedBy is
        ' bound. A non-empty CorrespondenceID that is not in the table is inserted under that same
        ' value.
        Dim blnUpdate As Boolean = IsUpdateRecord()

        If blnUpdate Then
            strSQL = "Update tbl_VCRMCorrespondence Set OrganizationID = @OrganizationID, ContactID = @ContactID, ParentID = @ParentID, " & _
                     "CorrespondenceTypeID = @CorrespondenceTypeID, CorrespondenceStatusID = @CorrespondenceStatusID, Duration = @Duration, " & _
                     "PerformedOn = @PerformedOn, Subject = @Subject, MailFrom = @MailFrom, MailTo = @MailTo, MailCc = @MailCc, MailBcc = @MailBcc, " & _
                     "Message = @Message, SendMail = @SendMail, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated " & _
                     "Where CorrespondenceID = @CorrespondenceID"
        Else
            ' A new Guid is generated only on the insert path and is kept in the field.
            ' CorrespondenceID therefore holds the new key after the save, and SetAttachmentWithID
            ' below uses it.
            If _guidCorrespondenceID.Equals(Guid.Empty) Then _guidCorrespondenceID = Guid.NewGuid
            ' DateEntered and LastUpdated both take @LastUpdated, so a new record gets one
            ' timestamp for both. CreatedBy and DateEntered appear only in this statement, so an
            ' update leaves them unchanged.
            strSQL = "Insert Into tbl_VCRMCorrespondence (CorrespondenceID, OrganizationID, ContactID, ParentID, CorrespondenceTypeID, " & _
                     "CorrespondenceStatusID, Duration, PerformedOn, Subject, MailFrom, MailTo, MailCc, MailBcc, Message, SendMail, CreatedBy, " & _
                     "LastUpdatedBy, DateEntered, LastUpdated) Values (@CorrespondenceID, @OrganizationID, @ContactID, @ParentID, " & _
                     "@CorrespondenceTypeID, @CorrespondenceStatusID, @Duration, @PerformedOn, @Subject, @MailFrom, @MailTo, @MailCc, @MailBcc, " & _
                     "@Message, @SendMail, @CreatedBy, @LastUpdatedBy, @LastUpdated, @LastUpdated)"
        End If

        cmdSetSQLCommand = dbSQLServer.GetSqlStringCommand(strSQL)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "CorrespondenceID", SqlDbType.UniqueIdentifier, _guidCorrespondenceID)
        ' An empty Guid is stored as NULL, as is an unset PerformedOn.
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "OrganizationID", SqlDbType.UniqueIdentifier, If(_guidOrganizationID.Equals(Guid.Empty), DBNull.Value, CObj(_guidOrganizationID)))
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "ContactID", SqlDbType.UniqueIdentifier, If(_guidContactID.Equals(Guid.Empty), DBNull.Value, CObj(_guidContactID)))
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "ParentID", SqlDbType.UniqueIdentifier, If(_guidParentID.Equals(Guid.Empty), DBNull.Value, CObj(_guidParentID)))
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "CorrespondenceTypeID", SqlDbType.Int, _intCorrespondenceTypeID)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "CorrespondenceStatusID", SqlDbType.Int, _intCorrespondenceStatusID)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "Duration", SqlDbType.Int, _intDuration)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "PerformedOn", SqlDbType.DateTime, If(_datPerformedOn = DateTime.MinValue, DBNull.Value, CObj(_datPerformedOn)))
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "Subject", SqlDbType.NVarChar, _strSubject)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "MailFrom", SqlDbType.NVarChar, _strMailFrom)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "MailTo", SqlDbType.NVarChar, _strMailTo)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "MailCc", SqlDbType.NVarChar, _strMailCc)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "MailBcc", SqlDbType.NVarChar, _strMailBcc)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "Message", SqlDbType.NText, _strMessage)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "SendMail", SqlDbType.Bit, _blnSendMail)
        ' Bound only for the insert, because the UPDATE text has no @CreatedBy.
        If Not blnUpdate Then dbSQLServer.AddInParameter(cmdSetSQLCommand, "CreatedBy", SqlDbType.Int, _intCreatedBy)
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
        ' Local time at save; the LastUpdated field of this object is not changed to match it.
        dbSQLServer.AddInParameter(cmdSetSQLCommand, "LastUpdated", SqlDbType.DateTime, Now)
        dbSQLServer.ExecuteNonQuery(cmdSetSQLCommand)

        ' Attachments are linked only after the main write, so the record exists and a newly
        ' generated CorrespondenceID is already in the field.
        If Not _guidUpdateGuid.Equals(Guid.Empty) Then SetAttachmentWithID()
    End Sub

End Class
