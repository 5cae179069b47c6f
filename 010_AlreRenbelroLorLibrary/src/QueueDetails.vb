Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' A helpdesk queue (a tbl_Queues row): its addresses, signature and mail templates.
''' </summary>
Public Class QueueDetails

#Region "Fields"
    ''' <summary>
    ''' Given to SqlDatabase on each GetQueueDetails call; nothing connects earlier, so it must be
    ''' set before loading.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' The only key GetQueueDetails uses; bound as an Int32 parameter rather than spliced into the
    ''' SQL text.
    ''' </summary>
    Private _intQueueID As Integer = 0
    ''' <summary>
    ''' The string fields start as "" so an unloaded or not-found queue reads as blank, not Nothing.
    ''' </summary>
    Private _strQueueName As String = ""
    Private _strPrimaryDisplayName As String = ""
    Private _strPrimaryAddress As String = ""
    Private _strSecondaryAddress As String = ""
    Private _strQueueSignature As String = ""
    ''' <summary>
    ''' QW, GW, CW and CAA each pair a subject with a message, loaded from the tbl_Queues columns of
    ''' the same names.
    ''' </summary>
    Private _strQWSubject As String = ""
    Private _strQWMessage As String = ""
    Private _strGWSubject As String = ""
    Private _strGWMessage As String = ""
    Private _strCWSubject As String = ""
    Private _strCWMessage As String = ""
    Private _strCAASubject As String = ""
    Private _strCAAMessage As String = ""
    ''' <summary>
    ''' The one non-string field the load sets; it starts False, the same value passed to
    ''' DBTools.ReadValue for it.
    ''' </summary>
    Private _blnOpenConfirmationOnAutoLog As Boolean = False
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
    ''' Setting it changes only the key; the other properties keep the old queue's values until
    ''' GetQueueDetails runs again.
    ''' </summary>
    Public Property QueueID() As Integer
        Get
            Return _intQueueID
        End Get
        Set(ByVal Value As Integer)
            _intQueueID = Value
        End Set
    End Property
    ''' <summary>
    ''' Like every property here, the setter changes only this object; nothing is written back to
    ''' tbl_Queues.
    ''' </summary>
    Public Property QueueName() As String
        Get
            Return _strQueueName
        End Get
        Set(ByVal Value As String)
            _strQueueName = Value
        End Set
    End Property
    Public Property PrimaryDisplayName() As String
        Get
            Return _strPrimaryDisplayName
        End Get
        Set(ByVal Value As String)
            _strPrimaryDisplayName = Value
        End Set
    End Property
    Public Property PrimaryAddress() As String
        Get
            Return _strPrimaryAddress
        End Get
        Set(ByVal Value As String)
            _strPrimaryAddress = Value
        End Set
    End Property
    Public Property SecondaryAddress() As String
        Get
            Return _strSecondaryAddress
        End Get
        Set(ByVal Value As String)
            _strSecondaryAddress = Value
        End Set
    End Property
    Public Property QueueSignature() As String
        Get
            Return _strQueueSignature
        End Get
        Set(ByVal Value As String)
            _strQueueSignature = Value
        End Set
    End Property
    Public Property QWSubject() As String
        Get
            Return _strQWSubject
        End Get
        Set(ByVal Value As String)
            _strQWSubject = Value
        End Set
    End Property
    Public Property QWMessage() As String
        Get
            Return _strQWMessage
        End Get
        Set(ByVal Value As String)
            _strQWMessage = Value
        End Set
    End Property
    Public Property GWSubject() As String
        Get
            Return _strGWSubject
        End Get
        Set(ByVal Value As String)
            _strGWSubject = Value
        End Set
    End Property
    Public Property GWMessage() As String
        Get
            Return _strGWMessage
        End Get
        Set(ByVal Value As String)
            _strGWMessage = Value
        End Set
    End Property
    Public Property CWSubject() As String
        Get
            Return _strCWSubject
        End Get
        Set(ByVal Value As String)
            _strCWSubject = Value
        End Set
    End Property
    Public Property CWMessage() As String
        Get
            Return _strCWMessage
        End Get
        Set(ByVal Value As String)
            _strCWMessage = Value
        End Set
    End Property
    Public Property CAASubject() As String
        Get
            Return _strCAASubject
        End Get
        Set(ByVal Value As String)
            _strCAASubject = Value
        End Set
    End Property
    Public Property CAAMessage() As String
        Get
            Return _strCAAMessage
        End Get
        Set(ByVal Value As String)
            _strCAAMessage = Value
        End Set
    End Property
    Public Property OpenConfirmationOnAutoLog() As Boolean
        Get
            Return _blnOpenConfirmationOnAutoLog
        End Get
        Set(ByVal Value As Boolean)
            _blnOpenConfirmationOnAutoLog = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Loads the row with QueueID. False when there is none (the fields then keep their values).
    ''' </summary>
    Public Function GetQueueDetails() As Boolean
        Dim blnFound As Boolean = False

        ' Every step from opening the connection to closing the reader sits inside this Try, so
        ' the method returns False instead of throwing.
        Try
            Dim db As New SqlDatabase(_strConnectionString)
            ' SELECT * lets each field be read by column name below, so the column order in
            ' tbl_Queues does not matter.
            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT * FROM tbl_Queues WHERE QueueID = @ID")
            db.AddInParameter(cmd, "@ID", DbType.Int32, _intQueueID)
            Dim objReader As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
            ' Read is called once, so at most one row is used even if several shared the QueueID.
            If objReader.Read Then
                ' Set before the fields are filled: if a later ReadValue throws, the Catch returns
                ' False while the fields read so far already hold the new row's values.
                blnFound = True
                ' Each column name is the field name without its prefix; renaming a tbl_Queues
                ' column means changing the matching string here.
                _strQueueName = DBTools.ReadValue(objReader, "QueueName", "")
                _strPrimaryDisplayName = DBTools.ReadValue(objReader, "PrimaryDisplayName", "")
                _strPrimaryAddress = DBTools.ReadValue(objReader, "PrimaryAddress", "")
                _strSecondaryAddress = DBTools.ReadValue(objReader, "SecondaryAddress", "")
                _strQueueSignature = DBTools.ReadValue(objReader, "QueueSignature", "")
                _strQWSubject = DBTools.ReadValue(objReader, "QWSubject", "")
                _strQWMessage = DBTools.ReadValue(objReader, "QWMessage", "")
                _strGWSubject = DBTools.ReadValue(objReader, "GWSubject", "")
                _strGWMessage = DBTools.ReadValue(objReader, "GWMessage", "")
                _strCWSubject = DBTools.ReadValue(objReader, "CWSubject", "")
                _strCWMessage = DBTools.ReadValue(objReader, "CWMessage", "")
                _strCAASubject = DBTools.ReadValue(objReader, "CAASubject", "")
                _strCAAMessage = DBTools.ReadValue(objReader, "CAAMessage", "")
                ' Passed False, so the call is read as Boolean to match the field's type.
                _blnOpenConfirmationOnAutoLog = DBTools.ReadValue(objReader, "OpenConfirmationOnAutoLog", False)
            End If
            objReader.Close()
        Catch ex As Exception
            ' A failed connect, query or read gives the same False as a missing row.
            blnFound = False
        End Try

        Return blnFound
    End Function

End Class
