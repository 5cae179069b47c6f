Imports System.Data.Common
Imports System.Globalization
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Date text for SQL literals, plus the row helpers the library's classes share. DBDateFormat is
''' process-wide: the services set it once from their DBDateFormat appSetting.
''' </summary>
Public Class DBTools
    Shared strDBDateFormat As String = "yyyy/MM/dd HH:mm:ss"

    Public Shared Property DBDateFormat() As String
        Get
            Return strDBDateFormat
        End Get
        Set(ByVal Value As String)
            strDBDateFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' The date in DBDateFormat with the invariant culture, so "/" and ":" stay as written
    ''' whatever the thread culture is: 15 Dec 2026 14:05:09 gives "2026/12/15 14:05:09".
    ''' </summary>
    Public Shared Function DBDateWriteFormat(ByVal datDate As Date) As String
        Return datDate.ToString(strDBDateFormat, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The column's value, or objDefault when it is NULL.
    ''' </summary>
    Friend Shared Function ReadValue(ByVal objReader As IDataRecord, ByVal strColumn As String, ByVal objDefault As Object) As Object
        Dim objValue As Object = objReader.Item(strColumn)
        If IsDBNull(objValue) Then Return objDefault
        Return objValue
    End Function

    ''' <summary>
    ''' Updates the row of strTable whose key columns (the first intKeys entries) match, or inserts
    ''' it when there is none. Every value goes in as a parameter. Returns the rows written.
    ''' </summary>
    Friend Shared Function SaveRow(ByVal strConnectionString As String, ByVal strTable As String, ByVal intKeys As Integer, ByVal objColumns As List(Of KeyValuePair(Of String, Object))) As Integer
        Dim db As New SqlDatabase(strConnectionString)
        Dim strWhere As String = ""
        Dim strSet As String = ""
        Dim strNames As String = ""
        Dim strValues As String = ""
        Dim strSQL As String

        For i As Integer = 0 To objColumns.Count - 1
            Dim strName As String = objColumns(i).Key
            If i < intKeys Then
                strWhere &= If(strWhere = "", "", " AND ") & strName & " = @" & strName
            Else
                strSet &= If(strSet = "", "", ", ") & strName & " = @" & strName
            End If
            strNames &= If(i = 0, "", ", ") & strName
            strValues &= If(i = 0, "", ", ") & "@" & strName
        Next

        strSQL = "SELECT COUNT(*) FROM " & strTable & " WHERE " & strWhere
        If CInt(db.ExecuteDataSet(AddParameters(db, db.GetSqlStringCommand(strSQL), objColumns, intKeys)).Tables(0).Rows(0)(0)) > 0 Then
            strSQL = "UPDATE " & strTable & " SET " & strSet & " WHERE " & strWhere
        Else
            strSQL = "INSERT INTO " & strTable & " (" & strNames & ") VALUES (" & strValues & ")"
        End If
        Return db.ExecuteNonQuery(AddParameters(db, db.GetSqlStringCommand(strSQL), objColumns, objColumns.Count))
    End Function

    Private Shared Function AddParameters(ByVal db As SqlDatabase, ByVal cmd As DbCommand, ByVal objColumns As List(Of KeyValuePair(Of String, Object)), ByVal intCount As Integer) As DbCommand
        For i As Integer = 0 To intCount - 1
            Dim objValue As Object = objColumns(i).Value
            Select Case True
                Case TypeOf objValue Is Integer : db.AddInParameter(cmd, objColumns(i).Key, DbType.Int32, objValue)
                Case TypeOf objValue Is Boolean : db.AddInParameter(cmd, objColumns(i).Key, DbType.Boolean, objValue)
                ' An unset date (Nothing) is written as NULL.
                Case TypeOf objValue Is Date : db.AddInParameter(cmd, objColumns(i).Key, DbType.DateTime, If(CDate(objValue) = Nothing, DBNull.Value, objValue))
                Case Else : db.AddInParameter(cmd, objColumns(i).Key, DbType.String, If(objValue, DBNull.Value))
            End Select
        Next
        Return cmd
    End Function
End Class
