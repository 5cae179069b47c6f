Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' A skill group (a tbl_Groups row). SetGroupDetails loads it by GroupID.
''' </summary>
Public Class GroupDetails

#Region "Fields"
    ''' <summary>
    ''' Given to SqlDatabase each time SetGroupDetails runs; nothing connects before that call, so
    ''' it must be set first.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' The key SetGroupDetails binds as an Int32 parameter; changing it later does not reload
    ''' GroupName, so call SetGroupDetails again.
    ''' </summary>
    Private _intGroupID As Integer = 0
    Private _strGroupName As String = ""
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

    Public Property GroupID() As Integer
        Get
            Return _intGroupID
        End Get
        Set(ByVal Value As Integer)
            _intGroupID = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            Return _strGroupName
        End Get
        Set(ByVal Value As String)
            _strGroupName = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Loads the row with GroupID. False when there is none (the fields then keep their values).
    ''' </summary>
    Public Function SetGroupDetails() As Boolean
        Dim blnFound As Boolean = False

        Try
            Dim db As New SqlDatabase(_strConnectionString)
            ' The query filters only on GroupID, and the reader is advanced once below, so only
            ' the first matching row would ever be used.
            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT * FROM tbl_Groups WHERE GroupID = @ID")
            db.AddInParameter(cmd, "@ID", DbType.Int32, _intGroupID)
            Dim objReader As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
            If objReader.Read Then
                ' Set before GroupName is read, so a failure in that read still lands in the Catch
                ' and turns the result back to False.
                blnFound = True
                _strGroupName = DBTools.ReadValue(objReader, "GroupName", "")
            End If
            objReader.Close()
        Catch ex As Exception
            blnFound = False
        End Try

        Return blnFound
    End Function

End Class
