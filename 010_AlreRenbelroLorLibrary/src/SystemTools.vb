Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Hands out the next call, audit-entry and task numbers from tbl_Counters. The master counters
''' (row RecID 1) number records for every site; the local ones are this site's row, RecID
''' 1 + GlobalSettings.SiteID, so on the master site (SiteID 0) both are the same row.
''' </summary>
Public Class SystemTools
    Private _strConnectionString As String

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    Public Function Get_NewCall(ByVal blnUseMasterCounters As Boolean) As Integer
        Return NextNumber("CallID", blnUseMasterCounters)
    End Function

    Public Function Get_NewActionCount(ByVal blnUseMasterCounters As Boolean) As Integer
        Return NextNumber("ActionCount", blnUseMasterCounters)
    End Function

    Public Function Get_NewCallAction(ByVal blnUseMasterCounters As Boolean) As Integer
        Return NextNumber("CallActionID", blnUseMasterCounters)
    End Function

    ''' <summary>
    ''' Adds one to the counter and returns the new value, which is then taken: a caller that never
    ''' saves a record leaves a gap. 0 when the counters row is missing.
    ''' </summary>
    Private Function NextNumber(ByVal strCounter As String, ByVal blnUseMasterCounters As Boolean) As Integer
        Dim intID As Integer = 0
        Dim strSQL As String = "BEGIN TRAN; UPDATE tbl_Counters SET " & strCounter & " = " & strCounter & " + 1 WHERE RecID = @RecID; " & _
            "SELECT " & strCounter & " FROM tbl_Counters WHERE RecID = @RecID; COMMIT TRAN"

        Dim db As New SqlDatabase(_strConnectionString)
        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecID", DbType.Int32, If(blnUseMasterCounters, 1, 1 + New GlobalSettings().SiteID))
        Dim objReader As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        If objReader.Read Then intID = CInt(objReader.Item(0))
        objReader.Close()

        Return intID
    End Function
End Class
