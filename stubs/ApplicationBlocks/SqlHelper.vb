' Stands in for Microsoft.ApplicationBlocks.Data (SqlHelper, SqlHelperParameterCache): the members that the
' suite calls, over System.Data.SqlClient.
Imports System.Data
Imports System.Data.SqlClient

Namespace Microsoft.ApplicationBlocks.Data

    Public NotInheritable Class SqlHelper
        Private Sub New()
        End Sub

        Private Shared Function CreateCommand(ByVal objConnection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As SqlCommand
            Dim objCommand As New SqlCommand(commandText, objConnection) With {.CommandType = commandType}
            If commandParameters IsNot Nothing Then
                For Each objParameter As SqlParameter In commandParameters
                    If objParameter Is Nothing Then Continue For
                    If objParameter.Value Is Nothing Then objParameter.Value = DBNull.Value
                    objCommand.Parameters.Add(objParameter)
                Next
            End If
            Return objCommand
        End Function

        Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
            Using objConnection As New SqlConnection(connectionString)
                objConnection.Open()
                Using objCommand As SqlCommand = CreateCommand(objConnection, commandType, commandText, commandParameters)
                    Dim intRows As Integer = objCommand.ExecuteNonQuery()
                    objCommand.Parameters.Clear()
                    Return intRows
                End Using
            End Using
        End Function

        Public Shared Function ExecuteDataset(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As DataSet
            Using objConnection As New SqlConnection(connectionString)
                objConnection.Open()
                Using objCommand As SqlCommand = CreateCommand(objConnection, commandType, commandText, commandParameters)
                    Dim objDataSet As New DataSet()
                    Using objAdapter As New SqlDataAdapter(objCommand)
                        objAdapter.Fill(objDataSet)
                    End Using
                    objCommand.Parameters.Clear()
                    Return objDataSet
                End Using
            End Using
        End Function

        ' The reader closes its connection when the caller closes it.
        Public Shared Function ExecuteReader(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As SqlDataReader
            Dim objConnection As New SqlConnection(connectionString)
            Try
                objConnection.Open()
                Dim objCommand As SqlCommand = CreateCommand(objConnection, commandType, commandText, commandParameters)
                ' The Application Block detaches input-only parameters from the command once the
                ' reader is open. This stub leaves them on the command, so reusing those
                ' SqlParameter objects in another call throws, since a parameter belongs to one
                ' collection at a time.
                Return objCommand.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                objConnection.Close()
                Throw
            End Try
        End Function
    End Class

    ' Imported by the forms that use SqlHelper; none of its members is called.
    Public NotInheritable Class SqlHelperParameterCache
        Private Sub New()
        End Sub
    End Class

End Namespace
