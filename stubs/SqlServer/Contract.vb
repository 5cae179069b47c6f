' Stand-in for Microsoft SQL Server: the contract between the TDS listener (Tds*.vb) and the
' T-SQL engine that runs the statements on SQLite (Engine*.vb).

''' <summary>One parameter of an RPC request (stored procedure or sp_executesql).</summary>
Public Class SqlParam
    Public Name As String = ""          ' with its leading "@"; "" for a positional parameter
    Public Value As Object = DBNull.Value
    Public SqlType As String = "nvarchar" ' lower-case base type name, as in SqlColumn.SqlType
    Public Size As Integer              ' declared length in characters/bytes (-1 = max)
    Public Precision As Byte
    Public Scale As Byte
    Public IsOutput As Boolean
End Class

''' <summary>One column of a result set.</summary>
Public Class SqlColumn
    Public Name As String = ""
    ' int, bigint, smallint, tinyint, bit, decimal, money, float, real, datetime, smalldatetime,
    ' uniqueidentifier, char, varchar, nchar, nvarchar, text, ntext, varbinary, image
    Public SqlType As String = "nvarchar"
    Public Size As Integer = 4000       ' characters for char types, bytes for binary, -1 = max
    Public Precision As Byte = 18
    Public Scale As Byte = 0
    Public Nullable As Boolean = True
End Class

''' <summary>What one statement gave back: a result set, a row count or an error.</summary>
Public Class SqlResultItem
    Public Columns As List(Of SqlColumn)         ' Nothing unless this is a result set
    ' Row values as .NET values: Integer, Long, Short, Byte, Boolean, Decimal, Double, Single,
    ' DateTime, Guid, String, Byte() or DBNull.Value, in the type that the column declares.
    Public Rows As List(Of Object())
    Public RowCount As Integer = -1               ' rows affected (or selected); -1 = none to report
    Public ErrorNumber As Integer                 ' 0 = no error
    Public ErrorMessage As String
End Class

''' <summary>Everything a batch or RPC produced, in order.</summary>
Public Class SqlExecResult
    Public Items As New List(Of SqlResultItem)
    Public OutputValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) ' "@name" -> value
    Public ReturnStatus As Integer? = Nothing     ' a stored procedure's RETURN value
End Class

''' <summary>One client connection's view of the engine.</summary>
Public Interface ISqlSession
    ''' <summary>The current catalog; USE and the login's Initial Catalog change it.</summary>
    Property Database As String
    Function ExecuteBatch(sql As String) As SqlExecResult
    ''' <summary>procName is sp_executesql (first parameter the statement, second the declarations) or a stored procedure.</summary>
    Function ExecuteRpc(procName As String, params As List(Of SqlParam)) As SqlExecResult
    Sub BeginTransaction()
    Sub CommitTransaction()
    Sub RollbackTransaction()
    ReadOnly Property InTransaction As Boolean
    Sub Close()
End Interface

' The engine side provides:   Public Class SqlEngine : Sub New(dataFolder As String) : Function OpenSession() As ISqlSession
' The listener side provides:  Module Program : Sub Main(args)   (SqlServer --port N --data folder)
