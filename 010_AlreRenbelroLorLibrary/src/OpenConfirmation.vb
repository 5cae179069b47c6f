Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' The open confirmation of a queue (its tbl_OpenConfirmation row): the subject and text of the
''' mail that tells a requester a call was logged. SetOpenConfirmation loads it by QueueID.
''' </summary>
Public Class OpenConfirmation

#Region "Fields"
    Private _strConnectionString As String
    Private _intQueueID As Integer = 0
    Private _strSubject As String = ""
    Private _strMessage As String = ""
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

    Public Property QueueID() As Integer
        Get
            Return _intQueueID
        End Get
        Set(ByVal Value As Integer)
            _intQueueID = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return _strSubject
        End Get
        Set(ByVal Value As String)
            _strSubject = Value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return _strMessage
        End Get
        Set(ByVal Value As String)
            _strMessage = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Loads the row with QueueID. False when there is none (the fields then keep their values).
    ''' </summary>
    Public Function SetOpenConfirmation() As Boolean
        Dim blnFound As Boolean = False

        Try
            Dim db As New SqlDatabase(_strConnectionString)
            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT * FROM tbl_OpenConfirmation WHERE QueueID = @ID")
            db.AddInParameter(cmd, "@ID", DbType.Int32, _intQueueID)
            Dim objReader As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
            If objReader.Read Then
                blnFound = True
                _strSubject = DBTools.ReadValue(objReader, "Subject", "")
                _strMessage = DBTools.ReadValue(objReader, "Message", "")
            End If
            objReader.Close()
        Catch ex As Exception
            blnFound = False
        End Try

        Return blnFound
    End Function

End Class
