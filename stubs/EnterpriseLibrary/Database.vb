' Stands in for Microsoft.Practices.EnterpriseLibrary.Data (Database, UpdateBehavior): the members that the
' suite calls, over System.Data.SqlClient. ExecuteReader hands back the SqlDataReader itself.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Transactions

Namespace Microsoft.Practices.EnterpriseLibrary.Data

    Public Enum UpdateBehavior
        Standard
        [Continue]
        Transactional
    End Enum

    Public MustInherit Class Database
        Private ReadOnly strConnectionString As String
        ' One open connection per ambient transaction, as a TransactionScope may hold only one.
        Private Shared ReadOnly objScopeConnections As New Dictionary(Of String, SqlConnection)

        Protected Sub New(ByVal connectionString As String)
            ' Enterprise Library's Database constructor throws an ArgumentException for a null or
            ' empty connection string. This stub stores any value, so such a string fails only
            ' when a connection is opened.
            strConnectionString = connectionString
        End Sub

        Public ReadOnly Property ConnectionString() As String
            Get
                Return strConnectionString
            End Get
        End Property

        Public Function CreateConnection() As DbConnection
            Return New SqlConnection(strConnectionString)
        End Function

        Public Function GetSqlStringCommand(ByVal query As String) As DbCommand
            Return New SqlCommand(query) With {.CommandType = CommandType.Text}
        End Function

        Public Function GetStoredProcCommand(ByVal storedProcedureName As String) As DbCommand
            Return New SqlCommand(storedProcedureName) With {.CommandType = CommandType.StoredProcedure}
        End Function

        Protected Shared Function BuildParameterName(ByVal name As String) As String
            If name.StartsWith("@") Then Return name
            Return "@" & name
        End Function

        Protected Shared Function AddParameter(ByVal command As DbCommand, ByVal name As String, ByVal direction As ParameterDirection, ByVal value As Object) As SqlParameter
            Dim objParameter As New SqlParameter(BuildParameterName(name), If(value, DBNull.Value))
            objParameter.Direction = direction
            command.Parameters.Add(objParameter)
            Return objParameter
        End Function

        Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal value As Object)
            AddParameter(command, name, ParameterDirection.Input, value).DbType = dbType
        End Sub

        Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion)
            Dim objParameter As SqlParameter = AddParameter(command, name, ParameterDirection.Input, Nothing)
            objParameter.DbType = dbType
            objParameter.SourceColumn = sourceColumn
            objParameter.SourceVersion = sourceVersion
        End Sub

        Public Sub AddOutParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal size As Integer)
            Dim objParameter As SqlParameter = AddParameter(command, name, ParameterDirection.Output, Nothing)
            objParameter.DbType = dbType
            objParameter.Size = size
        End Sub

        Public Function GetParameterValue(ByVal command As DbCommand, ByVal name As String) As Object
            Return command.Parameters(BuildParameterName(name)).Value
        End Function

        ' Opens the connection for a command: the ambient transaction's one, or a new one that the caller closes.
        Private Function OpenConnection(ByVal command As DbCommand) As Boolean
            Dim objTransaction As Transaction = Transaction.Current
            If objTransaction Is Nothing Then
                command.Connection = New SqlConnection(strConnectionString)
                command.Connection.Open()
                Return True
            End If
            Dim strKey As String = objTransaction.TransactionInformation.LocalIdentifier & "|" & strConnectionString
            Dim objConnection As SqlConnection = Nothing
            SyncLock objScopeConnections
                If Not objScopeConnections.TryGetValue(strKey, objConnection) Then
                    objConnection = New SqlConnection(strConnectionString)
                    objConnection.Open()
                    objScopeConnections(strKey) = objConnection
                    AddHandler objTransaction.TransactionCompleted,
                        Sub(sender, e)
                            SyncLock objScopeConnections
                                objScopeConnections.Remove(strKey)
                            End SyncLock
                            objConnection.Dispose()
                        End Sub
                End If
            End SyncLock
            command.Connection = objConnection
            Return False
        End Function

        Private Function CreateTextCommand(ByVal commandType As CommandType, ByVal commandText As String) As DbCommand
            Return New SqlCommand(commandText) With {.CommandType = commandType}
        End Function

        Public Function ExecuteReader(ByVal command As DbCommand) As IDataReader
            Dim blnOwnConnection As Boolean = OpenConnection(command)
            Try
                Return command.ExecuteReader(If(blnOwnConnection, CommandBehavior.CloseConnection, CommandBehavior.Default))
            Catch
                If blnOwnConnection Then command.Connection.Close()
                Throw
            End Try
        End Function

        Public Function ExecuteReader(ByVal commandType As CommandType, ByVal commandText As String) As IDataReader
            Return ExecuteReader(CreateTextCommand(commandType, commandText))
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand) As Integer
            Dim blnOwnConnection As Boolean = OpenConnection(command)
            Try
                Return command.ExecuteNonQuery()
            Finally
                If blnOwnConnection Then command.Connection.Close()
            End Try
        End Function

        Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String) As Integer
            Return ExecuteNonQuery(CreateTextCommand(commandType, commandText))
        End Function

        ' Runs a stored procedure that takes no parameters.
        Public Function ExecuteNonQuery(ByVal storedProcedureName As String) As Integer
            Return ExecuteNonQuery(GetStoredProcCommand(storedProcedureName))
        End Function

        Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableName As String)
            Dim blnOwnConnection As Boolean = OpenConnection(command)
            Try
                Using objAdapter As New SqlDataAdapter(CType(command, SqlCommand))
                    objAdapter.Fill(dataSet, tableName)
                End Using
            Finally
                If blnOwnConnection Then command.Connection.Close()
            End Try
        End Sub

        Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
            ' Enterprise Library sets the new DataSet's Locale to the invariant culture. This stub
            ' keeps the default current culture, so string comparisons and sorts in Select and
            ' DataView on the returned tables follow the machine's culture.
            Dim objDataSet As New DataSet()
            LoadDataSet(command, objDataSet, "Table")
            Return objDataSet
        End Function

        Public Function ExecuteDataSet(ByVal commandType As CommandType, ByVal commandText As String) As DataSet
            Return ExecuteDataSet(CreateTextCommand(commandType, commandText))
        End Function

        Public Function UpdateDataSet(ByVal dataSet As DataSet, ByVal tableName As String, ByVal insertCommand As DbCommand, ByVal updateCommand As DbCommand, ByVal deleteCommand As DbCommand, ByVal updateBehavior As UpdateBehavior) As Integer
            ' The ambient transaction's connection when there is one, as for the other calls.
            Dim objOpen As New SqlCommand()
            Dim blnOwnConnection As Boolean = OpenConnection(objOpen)
            Dim objConnection As SqlConnection = objOpen.Connection
            Try
                Dim objTransaction As SqlTransaction = If(updateBehavior = UpdateBehavior.Transactional AndAlso blnOwnConnection, objConnection.BeginTransaction(), Nothing)
                Using objAdapter As New SqlDataAdapter()
                    objAdapter.ContinueUpdateOnError = (updateBehavior = UpdateBehavior.Continue)
                    For Each objCommand As DbCommand In {insertCommand, updateCommand, deleteCommand}
                        If objCommand IsNot Nothing Then
                            objCommand.Connection = objConnection
                            objCommand.Transaction = objTransaction
                        End If
                    Next
                    ' Enterprise Library's UpdateDataSet throws an ArgumentException when all
                    ' three commands are Nothing. This stub goes on, so such a call returns 0 for
                    ' a table with no changes and otherwise fails inside Update for the missing
                    ' command.
                    objAdapter.InsertCommand = CType(insertCommand, SqlCommand)
                    objAdapter.UpdateCommand = CType(updateCommand, SqlCommand)
                    objAdapter.DeleteCommand = CType(deleteCommand, SqlCommand)
                    Try
                        Dim intRows As Integer = objAdapter.Update(dataSet.Tables(tableName))
                        If objTransaction IsNot Nothing Then objTransaction.Commit()
                        Return intRows
                    Catch
                        If objTransaction IsNot Nothing Then objTransaction.Rollback()
                        Throw
                    End Try
                End Using
            Finally
                If blnOwnConnection Then objConnection.Close()
            End Try
        End Function
    End Class

End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql

    Public Class SqlDatabase
        Inherits Microsoft.Practices.EnterpriseLibrary.Data.Database

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Public Overloads Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As SqlDbType, ByVal value As Object)
            AddParameter(command, name, ParameterDirection.Input, value).SqlDbType = dbType
        End Sub

        Public Overloads Sub AddOutParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As SqlDbType, ByVal size As Integer)
            Dim objParameter As SqlParameter = AddParameter(command, name, ParameterDirection.Output, Nothing)
            objParameter.SqlDbType = dbType
            objParameter.Size = size
        End Sub
    End Class

End Namespace
