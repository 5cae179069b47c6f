' Stand-in for Microsoft SQL Server: the engine. Each database is one SQLite file in the data folder;
' batches and stored procedures are interpreted statement by statement, queries run on SQLite.
Imports System.Data
Imports System.IO
Imports Microsoft.Data.Sqlite

Public Class SqlEngine
    Friend ReadOnly DataFolder As String

    Public Sub New(dataFolder As String)
        Me.DataFolder = Path.GetFullPath(dataFolder)
        Directory.CreateDirectory(Me.DataFolder)
        If FindDb("master") Is Nothing Then
            Using oConn As New SqliteConnection("Data Source=" & Path.Combine(Me.DataFolder, "master.db") & ";Pooling=False")
                oConn.Open()
                Dim oCmd As SqliteCommand = oConn.CreateCommand()
                oCmd.CommandText = "CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT)"
                oCmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    Public Function OpenSession() As ISqlSession
        Return New EngineSession(Me)
    End Function

    ''' <summary>Database names (file names without .db), master first.</summary>
    Friend Function DbNames() As List(Of String)
        Dim lstNames As List(Of String) = Directory.GetFiles(DataFolder, "*.db").Select(Function(x) Path.GetFileNameWithoutExtension(x)).
            Where(Function(x) Not x.Equals("master", StringComparison.OrdinalIgnoreCase)).OrderBy(Function(x) x, StringComparer.OrdinalIgnoreCase).ToList()
        lstNames.Insert(0, "master")
        Return lstNames
    End Function

    Friend Function FindDb(strName As String) As String
        For Each strFile As String In Directory.GetFiles(DataFolder, "*.db")
            If Path.GetFileNameWithoutExtension(strFile).Equals(strName, StringComparison.OrdinalIgnoreCase) Then Return strFile
        Next
        Return Nothing
    End Function
End Class

Friend Class VarSlot
    Public TypeName As String
    Public Value As Object = DBNull.Value
End Class

Friend Class Frame
    Public Vars As New Dictionary(Of String, VarSlot)(StringComparer.OrdinalIgnoreCase)
    Public ReturnValue As Integer = 0
    Public Sub [Declare](strName As String, strType As String, Optional vValue As Object = Nothing)
        Vars(strName) = New VarSlot With {.TypeName = strType, .Value = If(vValue Is Nothing, DBNull.Value, Coerce(vValue, strType))}
    End Sub
End Class

Friend Class ProcArg
    Public Name As String = ""
    Public Value As Object = DBNull.Value
    Public IsOutput As Boolean
    Public OutValue As Object = DBNull.Value
    Public OutType As String = "sql_variant"
End Class

Friend Enum Flow
    Normal
    Break
    [Continue]
    [Return]
End Enum

Friend Class EngineSession
    Implements ISqlSession

    Private ReadOnly m_oEngine As SqlEngine
    Private m_oConn As SqliteConnection
    Private m_strDb As String = "master"
    Private m_intTranCount As Integer
    Private m_blnNoCount As Boolean
    Private m_oLastIdentity As Object = DBNull.Value
    Private m_lngRowCount As Long
    Private m_intError As Integer
    Private m_dicNameDecl As Dictionary(Of String, String)
    Private ReadOnly m_dicDecl As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly s_dicProcCache As New Dictionary(Of String, List(Of Stmt))

    Public Sub New(oEngine As SqlEngine)
        m_oEngine = oEngine
        Open("master")
    End Sub

    Private Sub Open(strDb As String)
        Dim strPath As String = m_oEngine.FindDb(strDb)
        If strPath Is Nothing Then Throw New SqlError(911, "Database '" & strDb & "' does not exist. Make sure that the name is entered correctly.")
        If m_oConn IsNot Nothing Then m_oConn.Dispose()
        m_oConn = New SqliteConnection("Data Source=" & strPath & ";Pooling=False")
        m_oConn.Open()
        Register(m_oConn)
        Exec("PRAGMA busy_timeout = 30000")
        Exec("PRAGMA journal_mode = WAL")
        m_strDb = Path.GetFileNameWithoutExtension(strPath)
        ' Switching database disposes the connection, so any open transaction is lost and the
        ' count goes back to zero. In SQL Server, a USE inside a transaction leaves that
        ' transaction open.
        m_intTranCount = 0
        m_dicDecl.Clear() : m_dicNameDecl = Nothing
    End Sub

    Private Sub Exec(strSql As String)
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = strSql
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Property Database As String Implements ISqlSession.Database
        Get
            Return m_strDb
        End Get
        Set(value As String)
            If m_oEngine.FindDb(value) Is Nothing Then Throw New SqlError(4060, "Cannot open database """ & value & """ requested by the login. The login failed.")
            Open(value)
        End Set
    End Property

    Public ReadOnly Property InTransaction As Boolean Implements ISqlSession.InTransaction
        Get
            Return m_intTranCount > 0
        End Get
    End Property

    Public Sub BeginTransaction() Implements ISqlSession.BeginTransaction
        If m_intTranCount = 0 Then Exec("BEGIN IMMEDIATE")
        m_intTranCount += 1
    End Sub

    Public Sub CommitTransaction() Implements ISqlSession.CommitTransaction
        If m_intTranCount = 0 Then Throw New SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        m_intTranCount -= 1
        If m_intTranCount = 0 Then Exec("COMMIT")
    End Sub

    Public Sub RollbackTransaction() Implements ISqlSession.RollbackTransaction
        If m_intTranCount = 0 Then Throw New SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        m_intTranCount = 0
        Exec("ROLLBACK")
    End Sub

    Public Sub Close() Implements ISqlSession.Close
        If m_oConn IsNot Nothing Then m_oConn.Dispose()
        m_oConn = Nothing
    End Sub

    Public Function ExecuteBatch(sql As String) As SqlExecResult Implements ISqlSession.ExecuteBatch
        Dim oRes As New SqlExecResult
        ' Any error stops the rest of the batch here. In SQL Server, many errors, such as a
        ' duplicate key, end only the failing statement, and the batch goes on unless XACT_ABORT
        ' is ON.
        Guard(oRes, Sub() RunList(New StmtParser(sql).ParseAll(), New Frame, oRes))
        Return oRes
    End Function

    Public Function ExecuteRpc(procName As String, params As List(Of SqlParam)) As SqlExecResult Implements ISqlSession.ExecuteRpc
        Dim oRes As New SqlExecResult
        Dim lstArgs As List(Of ProcArg) = params.Select(Function(p) New ProcArg With {.Name = If(p.Name, ""), .Value = ToStorage(p.Value), .IsOutput = p.IsOutput}).ToList()
        Guard(oRes, Sub()
                        Dim lngStatus As Integer = CallProc(procName, lstArgs, oRes)
                        If Not procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then oRes.ReturnStatus = lngStatus
                    End Sub)
        For k As Integer = 0 To lstArgs.Count - 1
            If lstArgs(k).IsOutput Then
                Dim strName As String = If(params(k).Name <> "", params(k).Name, "@" & k)
                oRes.OutputValues(If(strName.StartsWith("@"), strName, "@" & strName)) = ToNet(lstArgs(k).OutValue, If(lstArgs(k).OutType = "sql_variant", params(k).SqlType, lstArgs(k).OutType))
            End If
        Next
        Return oRes
    End Function

    Private Sub Guard(oRes As SqlExecResult, oAction As Action)
        Try
            oAction()
        Catch ex As Exception
            Dim oErr As SqlError = MapError(ex)
            m_intError = oErr.Number
            oRes.Items.Add(New SqlResultItem With {.ErrorNumber = oErr.Number, .ErrorMessage = oErr.Message})
        End Try
    End Sub

    Private Shared Function MapError(ex As Exception) As SqlError
        If TypeOf ex Is SqlError Then Return CType(ex, SqlError)
        If TypeOf ex.InnerException Is SqlError Then Return CType(ex.InnerException, SqlError)
        Dim strMsg As String = ex.Message
        If TypeOf ex Is SqliteException Then
            Dim intA As Integer = strMsg.IndexOf("'"c), intB As Integer = strMsg.LastIndexOf("'"c)
            If intA >= 0 AndAlso intB > intA Then strMsg = strMsg.Substring(intA + 1, intB - intA - 1)
        End If
        Dim Tail = Function(strPrefix As String) strMsg.Substring(strMsg.IndexOf(strPrefix) + strPrefix.Length).Trim()
        If strMsg.Contains("no such table:") Then Return New SqlError(208, "Invalid object name '" & Tail("no such table:").Replace("main.", "") & "'.")
        If strMsg.Contains("ambiguous column name:") Then Return New SqlError(209, "Ambiguous column name '" & Tail("ambiguous column name:") & "'.")
        If strMsg.Contains("no such column:") Then Return New SqlError(207, "Invalid column name '" & Tail("no such column:") & "'.")
        If strMsg.Contains("UNIQUE constraint failed:") Then Return New SqlError(2627, "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key (" & Tail("UNIQUE constraint failed:") & ").")
        If strMsg.Contains("NOT NULL constraint failed:") Then Return New SqlError(515, "Cannot insert the value NULL into column '" & Tail("NOT NULL constraint failed:") & "'; column does not allow nulls.")
        If strMsg.Contains("already exists") Then Return New SqlError(2714, "There is already an object named " & strMsg.Replace(" already exists", "").Replace("table ", "").Replace("index ", "") & " in the database.")
        If strMsg.Contains("no such function:") Then Return New SqlError(195, "'" & Tail("no such function:") & "' is not a recognized built-in function name.")
        If strMsg.Contains("syntax error") Then Return New SqlError(102, "Incorrect syntax: " & strMsg)
        Return New SqlError(50000, strMsg)
    End Function

    ' ---- statements ----

    Private Function RunList(lstStmts As List(Of Stmt), f As Frame, r As SqlExecResult) As Flow
        For Each s As Stmt In lstStmts
            Dim eFlow As Flow = RunStmt(s, f, r)
            If eFlow <> Flow.Normal Then Return eFlow
        Next
        Return Flow.Normal
    End Function

    Private Function RunStmt(s As Stmt, f As Frame, r As SqlExecResult) As Flow
        Select Case s.Kind
            Case "BLOCK" : Return RunList(s.Body, f, r)
            Case "IF"
                If EvalBool(s.Toks, f) Then Return RunStmt(s.Body(0), f, r)
                If s.ElseBody IsNot Nothing Then Return RunStmt(s.ElseBody, f, r)
            Case "WHILE"
                While EvalBool(s.Toks, f)
                    Dim eFlow As Flow = RunStmt(s.Body(0), f, r)
                    If eFlow = Flow.Break Then Exit While
                    If eFlow = Flow.Return Then Return eFlow
                End While
            Case "TRY"
                Try
                    Return RunList(s.Body, f, r)
                Catch ex As Exception When TypeOf ex Is SqlError OrElse TypeOf ex Is SqliteException
                    m_intError = MapError(ex).Number
                    If s.ElseBody IsNot Nothing Then Return RunStmt(s.ElseBody, f, r)
                End Try
            Case "BREAK" : Return Flow.Break
            Case "CONTINUE" : Return Flow.Continue
            Case "BEGINTRAN" : BeginTransaction()
            Case "COMMIT" : CommitTransaction()
            ' A ROLLBACK always ends the whole transaction here, even when it names a savepoint,
            ' because the parser skips the name. In SQL Server, rolling back to a savepoint undoes
            ' only the work after it and leaves @@TRANCOUNT unchanged.
            Case "ROLLBACK" : RollbackTransaction()
            Case "RETURN"
                If s.Toks.Count > 1 Then f.ReturnValue = CInt(Coerce(Eval(s.Toks.Skip(1).ToList(), f), "int"))
                Return Flow.Return
            Case "DECLARE" : RunDeclare(s.Toks, f)
            Case "SET" : RunSet(s.Toks, f)
            Case "EXEC" : RunExec(s.Toks, f, r)
            Case "PROC", "ALTERPROC" : CreateProc(s)
            Case "USE"
                Open(Xlat.NameParts(Tree(s.Toks, 1), 0).Last())
            Case "CREATE" : RunCreate(s.Toks, f, r)
            Case "DROP" : RunDrop(s.Toks, f, r)
            Case "ALTER" : RunAlter(s.Toks)
            Case "TRUNCATE"
                RunSql("DELETE FROM " & Xlat.Quote(Xlat.NameParts(Tree(s.Toks, 2), 0).Last()), New Xlat, f, r, True)
            Case "RAISERROR" : RunRaiserror(s.Toks, f)
            Case "SELECT", "INSERT", "UPDATE", "DELETE", "WITH" : RunDml(s, f, r)
        End Select
        Return Flow.Normal
    End Function

    ''' <summary>Runs translated SQL with the variables it names; adds a result set or a row count.</summary>
    Private Function RunSql(strSql As String, x As Xlat, f As Frame, r As SqlExecResult, blnCount As Boolean) As List(Of Object())
        If x.NeedsCatalog Then RefreshCatalog()
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = strSql
            Bind(oCmd, x, f)
            Using oRdr As SqliteDataReader = oCmd.ExecuteReader()
                If oRdr.FieldCount = 0 Then
                    While oRdr.Read() : End While
                    m_lngRowCount = Math.Max(0, oRdr.RecordsAffected)
                    If blnCount AndAlso Not m_blnNoCount Then r.Items.Add(New SqlResultItem With {.RowCount = CInt(m_lngRowCount)})
                    Return Nothing
                End If
                Dim oItem As SqlResultItem = ReadResult(oRdr, x)
                m_lngRowCount = oItem.Rows.Count
                If r IsNot Nothing Then
                    If Not m_blnNoCount Then oItem.RowCount = oItem.Rows.Count
                    r.Items.Add(oItem)
                End If
                Return oItem.Rows
            End Using
        End Using
    End Function

    Private Sub Bind(oCmd As SqliteCommand, x As Xlat, f As Frame)
        For Each strVar As String In x.Vars
            Dim v As Object
            Select Case strVar
                Case "@@identity" : v = m_oLastIdentity
                Case "@@rowcount" : v = m_lngRowCount
                Case "@@error" : v = CLng(m_intError)
                Case "@@trancount" : v = CLng(m_intTranCount)
                Case "@@dbname" : v = m_strDb
                Case "@@dbid" : v = CLng(m_oEngine.DbNames().FindIndex(Function(n) n.Equals(m_strDb, StringComparison.OrdinalIgnoreCase)) + 1)
                Case "@@fetch_status" : v = -1L
                ' @@SPID is fixed at 51 for every session here, whereas SQL Server gives each
                ' connection its own id.
                Case "@@spid" : v = 51L
                Case "@@servername" : v = Environment.MachineName
                Case "@@version" : v = "Microsoft SQL Server stand-in on SQLite"
                Case Else
                    If Not f.Vars.ContainsKey(strVar) Then Throw New SqlError(137, "Must declare the scalar variable """ & strVar & """.")
                    v = f.Vars(strVar).Value
            End Select
            oCmd.Parameters.AddWithValue(Xlat.ParamName(strVar), If(v, DBNull.Value))
        Next
    End Sub

    Private Function ReadResult(oRdr As SqliteDataReader, x As Xlat) As SqlResultItem
        Dim intCount As Integer = oRdr.FieldCount
        Dim arrDecl(intCount - 1) As String
        Dim oSchema As DataTable = Nothing
        Try
            oSchema = oRdr.GetSchemaTable()
        Catch ex As Exception When TypeOf ex Is SqliteException OrElse TypeOf ex Is InvalidOperationException
        End Try
        For i As Integer = 0 To If(oSchema Is Nothing, -1, intCount - 1)
            Dim oRow As DataRow = oSchema.Rows(i)
            Dim strTable As String = If(IsNull(oRow("BaseTableName")), "", CStr(oRow("BaseTableName")))
            Dim strCol As String = If(IsNull(oRow("BaseColumnName")), "", CStr(oRow("BaseColumnName")))
            If strTable <> "" AndAlso strCol <> "" Then
                Dim dicCols As Dictionary(Of String, String) = TableDecl(strTable)
                If dicCols.ContainsKey(strCol) Then arrDecl(i) = dicCols(strCol)
            End If
        Next
        Dim oItem As New SqlResultItem With {.Columns = New List(Of SqlColumn), .Rows = New List(Of Object())}
        While oRdr.Read()
            Dim arrValues(intCount - 1) As Object
            oRdr.GetValues(arrValues)
            oItem.Rows.Add(arrValues)
        End While
        For i As Integer = 0 To intCount - 1
            ' SQLite names a column of a parenthesised join "Name:1" when both sides have it; SQL Server says "Name"
            Dim strName As String = System.Text.RegularExpressions.Regex.Replace(oRdr.GetName(i), ":\d+$", "")
            ' An alias that holds one of these characters, or starts with a digit or minus sign,
            ' is also blanked here. SQL Server reports any alias exactly as given.
            If strName.IndexOfAny("(@'".ToCharArray()) >= 0 OrElse (strName.Length > 0 AndAlso (Char.IsDigit(strName(0)) OrElse strName(0) = "-"c)) Then strName = ""
            Dim strDecl As String = arrDecl(i)
            Dim strCast As String = Nothing
            If x.CastTypes.TryGetValue(oRdr.GetName(i), strCast) Then
                oItem.Columns.Add(ColumnFor(strName, strCast))   ' a CAST or CONVERT gives the type it names
            ElseIf strDecl Is Nothing OrElse Array.IndexOf(New String() {"", "TEXT", "INT", "NUM", "REAL"}, strDecl) >= 0 Then
                ' an expression, or a column SQLite no longer traces (outer-joined in a subquery): a column of that
                ' name elsewhere in the database gives the type when its values fit
                Dim oInferred As SqlColumn = InferColumn(strName, oItem.Rows, i)
                Dim strByName As String = If(strName = "", Nothing, NameDecl(strName))
                Dim strFamily As String = If(strByName Is Nothing, Nothing, Family(strByName))
                Dim strGot As String = Family(oInferred.SqlType)
                Dim intCol As Integer = i
                Dim blnAllNull As Boolean = oItem.Rows.All(Function(row) IsNull(row(intCol)))
                If strFamily IsNot Nothing AndAlso (blnAllNull OrElse strFamily = strGot OrElse (strFamily = "n" AndAlso strGot = "i")) Then
                    oItem.Columns.Add(ColumnFor(strName, strByName))
                Else
                    oItem.Columns.Add(oInferred)
                End If
            Else
                oItem.Columns.Add(ColumnFor(strName, strDecl))
            End If
            For Each arrRow As Object() In oItem.Rows
                arrRow(i) = ToNet(arrRow(i), oItem.Columns(i).SqlType)
            Next
        Next
        Return oItem
    End Function

    Private Shared Function Family(strType As String) As String
        Select Case BaseType(strType)
            Case "int", "bigint", "smallint", "tinyint", "bit", "integer" : Return "i"
            Case "decimal", "numeric", "money", "smallmoney", "float", "real" : Return "n"
            Case "datetime", "smalldatetime", "date", "datetime2" : Return "d"
            Case "uniqueidentifier" : Return "g"
            Case "binary", "varbinary", "image" : Return "b"
        End Select
        Return "s"
    End Function

    ' The declared type of the columns of that name in the database's tables; Nothing where none or they differ.
    Private Function NameDecl(strName As String) As String
        If m_dicNameDecl Is Nothing Then
            m_dicNameDecl = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each arrRow As Object() In RunRaw("SELECT p.name, p.type FROM main.sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name NOT LIKE '\_\_%' ESCAPE '\'", New Xlat, New Frame)
                Dim strCol As String = CStr(arrRow(0)), strType As String = CStr(arrRow(1))
                If strType.ToUpperInvariant() = "INTEGER" Then strType = "int"
                If m_dicNameDecl.ContainsKey(strCol) AndAlso m_dicNameDecl(strCol) IsNot Nothing AndAlso BaseType(m_dicNameDecl(strCol)) <> BaseType(strType) Then
                    m_dicNameDecl(strCol) = Nothing
                ElseIf Not m_dicNameDecl.ContainsKey(strCol) Then
                    m_dicNameDecl(strCol) = strType
                End If
            Next
        End If
        Dim strDecl As String = Nothing
        m_dicNameDecl.TryGetValue(strName, strDecl)
        Return strDecl
    End Function

    Private Function TableDecl(strTable As String) As Dictionary(Of String, String)
        Dim dicCols As Dictionary(Of String, String) = Nothing
        If m_dicDecl.TryGetValue(strTable, dicCols) Then Return dicCols
        dicCols = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = "SELECT name, type FROM pragma_table_info(@t)"
            oCmd.Parameters.AddWithValue("@t", strTable)
            Using oRdr As SqliteDataReader = oCmd.ExecuteReader()
                While oRdr.Read() : dicCols(oRdr.GetString(0)) = oRdr.GetString(1) : End While
            End Using
        End Using
        If Not strTable.StartsWith("#") Then m_dicDecl(strTable) = dicCols
        Return dicCols
    End Function

    Private Sub RefreshCatalog()
        Exec("CREATE TEMP TABLE IF NOT EXISTS __objects (id INTEGER, name TEXT COLLATE NOCASE, xtype TEXT, type TEXT)")
        Exec("DELETE FROM temp.__objects")
        Exec("INSERT INTO temp.__objects SELECT rowid, name, CASE type WHEN 'view' THEN 'V' ELSE 'U' END, CASE type WHEN 'view' THEN 'V' ELSE 'U' END FROM main.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE '\_\_%' ESCAPE '\' AND name NOT LIKE 'sqlite%'")
        Exec("INSERT INTO temp.__objects SELECT 900000 + rowid, name, 'U', 'U' FROM temp.sqlite_master WHERE type = 'table' AND name LIKE '#%'")
        If HasProcTable() Then Exec("INSERT INTO temp.__objects SELECT 500000 + rowid, name, 'P', 'P' FROM main.__procs")
        Exec("CREATE TEMP TABLE IF NOT EXISTS __sysdatabases (name TEXT COLLATE NOCASE, database_id INTEGER, dbid INTEGER)")
        Exec("DELETE FROM temp.__sysdatabases")
        Dim lstNames As List(Of String) = m_oEngine.DbNames()
        For i As Integer = 0 To lstNames.Count - 1
            Exec("INSERT INTO temp.__sysdatabases VALUES (" & Xlat.Literal(lstNames(i)) & "," & (i + 1) & "," & (i + 1) & ")")
        Next
    End Sub

    Private Function HasProcTable() As Boolean
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = "SELECT count(*) FROM main.sqlite_master WHERE name = '__procs'"
            Return CLng(oCmd.ExecuteScalar()) > 0
        End Using
    End Function

    Private Function Eval(lstToks As List(Of Tok), f As Frame) As Object
        Dim x As New Xlat
        Dim lstRows As List(Of Object()) = RunRaw("SELECT " & x.Expr(Tree(lstToks)), x, f)
        Return lstRows(0)(0)
    End Function

    Private Function EvalBool(lstToks As List(Of Tok), f As Frame) As Boolean
        Dim x As New Xlat
        Dim lstRows As List(Of Object()) = RunRaw("SELECT CASE WHEN " & x.Expr(Tree(lstToks)) & " THEN 1 ELSE 0 END", x, f)
        Return CLng(lstRows(0)(0)) = 1
    End Function

    ''' <summary>Runs a query and gives its rows in storage form.</summary>
    Private Function RunRaw(strSql As String, x As Xlat, f As Frame) As List(Of Object())
        If x.NeedsCatalog Then RefreshCatalog()
        Dim lstRows As New List(Of Object())
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = strSql
            Bind(oCmd, x, f)
            Using oRdr As SqliteDataReader = oCmd.ExecuteReader()
                While oRdr.Read()
                    Dim arrValues(oRdr.FieldCount - 1) As Object
                    oRdr.GetValues(arrValues)
                    lstRows.Add(arrValues)
                End While
            End Using
        End Using
        Return lstRows
    End Function

    Private Sub RunDeclare(lstToks As List(Of Tok), f As Frame)
        For Each lstPart As List(Of Node) In SplitCommas(Tree(lstToks, 1))
            If lstPart.Count = 0 OrElse lstPart(0).T Is Nothing OrElse lstPart(0).T.Kind <> TK.Var Then Continue For
            Dim i As Integer = 1
            If i < lstPart.Count AndAlso lstPart(i).IsW("AS") Then i += 1
            Dim intEq As Integer = lstPart.FindIndex(Function(x) x.IsOp("="))
            Dim lstType As List(Of Node) = lstPart.Skip(i).Take(If(intEq < 0, lstPart.Count, intEq) - i).ToList()
            ' Table variables and cursors are refused with error 50000, although SQL Server
            ' supports both.
            If lstType.Count > 0 AndAlso lstType(0).IsW("TABLE", "CURSOR") Then Throw New SqlError(50000, "DECLARE " & lstType(0).T.Text & " is not supported by this server.")
            f.Declare(lstPart(0).T.Text, Xlat.TypeText(lstType))
            If intEq > 0 Then Assign(f, lstPart(0).T.Text, EvalNodes(lstPart.Skip(intEq + 1).ToList(), f))
        Next
    End Sub

    Private Function EvalNodes(lstNodes As List(Of Node), f As Frame) As Object
        Dim x As New Xlat
        Return RunRaw("SELECT " & x.Expr(lstNodes), x, f)(0)(0)
    End Function

    Private Sub Assign(f As Frame, strVar As String, v As Object)
        If Not f.Vars.ContainsKey(strVar) Then Throw New SqlError(137, "Must declare the scalar variable """ & strVar & """.")
        Dim oSlot As VarSlot = f.Vars(strVar)
        oSlot.Value = Coerce(v, oSlot.TypeName)
    End Sub

    Private Sub RunSet(lstToks As List(Of Tok), f As Frame)
        If lstToks.Count < 2 Then Return
        If lstToks(1).Kind = TK.Var AndAlso lstToks.Count > 2 Then
            Dim strOp As String = lstToks(2).Text
            Dim lstExpr As List(Of Tok) = lstToks.Skip(3).ToList()
            If strOp.Length = 2 AndAlso strOp.EndsWith("=") Then
                lstExpr = Lex(lstToks(1).Text & " " & strOp(0) & " (").Concat(lstExpr).Concat(Lex(")")).ToList()
            End If
            Assign(f, lstToks(1).Text, Eval(lstExpr, f))
        ElseIf lstToks(1).IsW("NOCOUNT") Then
            m_blnNoCount = lstToks.Count > 2 AndAlso lstToks(2).IsW("ON")
        End If
    End Sub

    Private Sub RunRaiserror(lstToks As List(Of Tok), f As Frame)
        Dim lstNodes As List(Of Node) = Tree(lstToks, 1)
        If lstNodes.Count > 0 AndAlso lstNodes(0).Kind = "(" Then lstNodes = lstNodes(0).Kids
        Dim lstArgs As List(Of List(Of Node)) = SplitCommas(lstNodes)
        Dim strMsg As String = Convert.ToString(EvalNodes(lstArgs(0), f), Inv)
        Dim intSeverity As Integer = If(lstArgs.Count > 1, CInt(Coerce(EvalNodes(lstArgs(1), f), "int")), 16)
        Dim k As Integer = 3
        While k < lstArgs.Count
            Dim intAt As Integer = strMsg.IndexOf("%")
            If intAt < 0 OrElse intAt + 1 >= strMsg.Length Then Exit While
            ' Each % is replaced, together with the character after it, by the next argument.
            ' Widths such as %5d are therefore not applied, and %% is not turned into a single %,
            ' as SQL Server does.
            strMsg = strMsg.Substring(0, intAt) & Convert.ToString(EvalNodes(lstArgs(k), f), Inv) & strMsg.Substring(intAt + 2)
            k += 1
        End While
        ' A severity below 11 is dropped silently here, whereas SQL Server sends it to the client
        ' as an informational message. From 11 up the message is raised as error 50000, as SQL
        ' Server does for a message string.
        If intSeverity >= 11 Then Throw New SqlError(50000, strMsg)
    End Sub

    Private Sub RunDml(s As Stmt, f As Frame, r As SqlExecResult)
        Dim lstNodes As List(Of Node) = Tree(s.Toks)
        Dim x As New Xlat
        If s.Kind = "SELECT" Then
            Dim i As Integer = 1
            If i < lstNodes.Count AndAlso lstNodes(i).IsW("DISTINCT") Then i += 1
            If i < lstNodes.Count AndAlso lstNodes(i).IsW("TOP") Then i += 2
            Dim intStart As Integer = i
            If i + 1 < lstNodes.Count AndAlso lstNodes(i).T IsNot Nothing AndAlso lstNodes(i).T.Kind = TK.Var AndAlso lstNodes(i + 1).IsOp("=") Then
                SelectAssign(lstNodes, intStart, f)
                Return
            End If
            Dim intInto As Integer = lstNodes.FindIndex(Function(n) n.IsW("INTO"))
            Dim intFrom As Integer = lstNodes.FindIndex(Function(n) n.IsW("FROM"))
            If intInto > 0 AndAlso (intFrom < 0 OrElse intInto < intFrom) Then
                Dim j As Integer = intInto + 1
                Dim strTable As String = Xlat.NameParts(lstNodes, j).Last()
                Dim lstSel As List(Of Node) = lstNodes.Take(intInto).Concat(lstNodes.Skip(j)).ToList()
                RunSql("CREATE " & If(strTable.StartsWith("#"), "TEMP ", "") & "TABLE " & Xlat.Quote(strTable) & " AS " & x.Expr(lstSel), x, f, r, False)
                m_lngRowCount = RunRaw("SELECT count(*) FROM " & Xlat.Quote(strTable), New Xlat, f)(0)(0)
                If Not m_blnNoCount Then r.Items.Add(New SqlResultItem With {.RowCount = CInt(m_lngRowCount)})
                Return
            End If
            RunSql(x.Expr(lstNodes), x, f, r, True)
            Return
        End If
        Dim strTarget As String = Nothing
        If s.Kind = "INSERT" Then
            Dim i As Integer = 1
            If lstNodes(i).IsW("INTO") Then i += 1 Else lstNodes.Insert(1, New Node With {.T = New Tok With {.Kind = TK.Word, .Text = "INTO"}}) : i += 1
            Dim j As Integer = i
            strTarget = Xlat.NameParts(lstNodes, j).Last()
            If j < lstNodes.Count AndAlso lstNodes(j).Kind = "(" Then j += 1
            If j < lstNodes.Count AndAlso lstNodes(j).IsW("EXEC", "EXECUTE") Then
                InsertExec(lstNodes, j, s.Toks, f, r)
                Return
            End If
        ElseIf s.Kind = "DELETE" AndAlso lstNodes.Count > 1 AndAlso Not lstNodes(1).IsW("FROM") Then
            lstNodes.Insert(1, New Node With {.T = New Tok With {.Kind = TK.Word, .Text = "FROM"}})
        End If
        RunSql(x.Expr(lstNodes), x, f, r, True)
        ' @@IDENTITY takes SQLite's last inserted rowid whether or not the target has an identity
        ' column. In SQL Server it is NULL after an insert into a table without one.
        If strTarget IsNot Nothing AndAlso m_lngRowCount > 0 Then m_oLastIdentity = RunRaw("SELECT last_insert_rowid()", New Xlat, f)(0)(0)
    End Sub

    Private Sub SelectAssign(lstNodes As List(Of Node), intStart As Integer, f As Frame)
        Dim intFrom As Integer = lstNodes.FindIndex(intStart, Function(n) n.IsW("FROM"))
        If intFrom < 0 Then intFrom = lstNodes.Count
        Dim lstVars As New List(Of String)
        Dim lstNew As New List(Of Node)(lstNodes.Take(intStart))
        For Each lstPart As List(Of Node) In SplitCommas(lstNodes.GetRange(intStart, intFrom - intStart))
            lstVars.Add(lstPart(0).T.Text)
            If lstNew.Count > intStart Then lstNew.Add(New Node With {.T = New Tok With {.Kind = TK.Op, .Text = ","}})
            lstNew.AddRange(lstPart.Skip(2))
        Next
        lstNew.AddRange(lstNodes.Skip(intFrom))
        Dim x As New Xlat
        Dim lstRows As List(Of Object()) = RunRaw(x.Expr(lstNew), x, f)
        m_lngRowCount = lstRows.Count
        If lstRows.Count = 0 Then Return
        For k As Integer = 0 To lstVars.Count - 1
            Assign(f, lstVars(k), lstRows.Last()(k))
        Next
    End Sub

    Private Sub InsertExec(lstNodes As List(Of Node), intExec As Integer, lstToks As List(Of Tok), f As Frame, r As SqlExecResult)
        Dim oInner As New SqlExecResult
        Dim intTok As Integer = lstToks.FindIndex(Function(t) t.IsW("EXEC", "EXECUTE"))
        RunExec(lstToks.Skip(intTok).ToList(), f, oInner)
        Dim x As New Xlat
        Dim strHead As String = x.Expr(lstNodes.Take(intExec).ToList())
        Dim lngCount As Long = 0
        For Each oItem As SqlResultItem In oInner.Items.Where(Function(it) it.Columns IsNot Nothing)
            For Each arrRow As Object() In oItem.Rows
                Using oCmd As SqliteCommand = m_oConn.CreateCommand()
                    oCmd.CommandText = strHead & " VALUES (" & String.Join(",", arrRow.Select(Function(v, k) "@p" & k)) & ")"
                    For k As Integer = 0 To arrRow.Length - 1
                        oCmd.Parameters.AddWithValue("@p" & k, ToStorage(arrRow(k)))
                    Next
                    lngCount += oCmd.ExecuteNonQuery()
                End Using
            Next
        Next
        m_lngRowCount = lngCount
        If Not m_blnNoCount Then r.Items.Add(New SqlResultItem With {.RowCount = CInt(lngCount)})
    End Sub

    ' ---- EXEC and stored procedures ----

    Private Sub RunExec(lstToks As List(Of Tok), f As Frame, r As SqlExecResult)
        Dim lstNodes As List(Of Node) = Tree(lstToks, If(lstToks(0).IsW("EXEC", "EXECUTE"), 1, 0))
        If lstNodes.Count = 0 Then Return
        If lstNodes(0).Kind = "(" Then
            Dim strSql As String = Convert.ToString(EvalNodes(lstNodes(0).Kids, f), Inv)
            Dim oFrame As New Frame
            RunList(New StmtParser(strSql).ParseAll(), oFrame, r)
            Return
        End If
        Dim strRetVar As String = Nothing
        Dim i As Integer = 0
        If lstNodes(0).T.Kind = TK.Var AndAlso lstNodes.Count > 1 AndAlso lstNodes(1).IsOp("=") Then strRetVar = lstNodes(0).T.Text : i = 2
        Dim strProc As String
        If lstNodes(i).T.Kind = TK.Var Then
            strProc = Convert.ToString(f.Vars(lstNodes(i).T.Text).Value, Inv) : i += 1
        Else
            strProc = String.Join(".", Xlat.NameParts(lstNodes, i))
        End If
        Dim lstArgs As New List(Of ProcArg)
        Dim lstOutVars As New List(Of String)
        If i < lstNodes.Count Then
            For Each lstPart As List(Of Node) In SplitCommas(lstNodes.Skip(i).ToList())
                If lstPart.Count = 0 Then Continue For
                Dim oArg As New ProcArg
                If lstPart.Count > 2 AndAlso lstPart(0).T IsNot Nothing AndAlso lstPart(0).T.Kind = TK.Var AndAlso lstPart(1).IsOp("=") Then
                    oArg.Name = lstPart(0).T.Text : lstPart = lstPart.Skip(2).ToList()
                End If
                If lstPart.Last().IsW("OUTPUT", "OUT") Then
                    oArg.IsOutput = True : lstPart = lstPart.Take(lstPart.Count - 1).ToList()
                End If
                ' An unnamed DEFAULT is dropped from the argument list, so later unnamed arguments
                ' shift one parameter to the left. SQL Server keeps their positions and gives that
                ' parameter its default.
                If lstPart.Count = 1 AndAlso lstPart(0).IsW("DEFAULT") Then Continue For
                oArg.Value = EvalNodes(lstPart, f)
                lstArgs.Add(oArg)
                lstOutVars.Add(If(oArg.IsOutput, lstPart(0).T.Text, Nothing))
            Next
        End If
        Dim intStatus As Integer = CallProc(strProc, lstArgs, r)
        For k As Integer = 0 To lstArgs.Count - 1
            If lstOutVars(k) IsNot Nothing Then Assign(f, lstOutVars(k), lstArgs(k).OutValue)
        Next
        If strRetVar IsNot Nothing Then Assign(f, strRetVar, CLng(intStatus))
    End Sub

    Private Shared Function ParseDecls(strDecls As String) As List(Of String())
        Dim lstOut As New List(Of String())
        For Each lstPart As List(Of Node) In SplitCommas(Tree(Lex(If(strDecls, ""))))
            If lstPart.Count = 0 Then Continue For
            Dim blnOut As Boolean = lstPart.Last().IsW("OUTPUT", "OUT")
            If blnOut Then lstPart = lstPart.Take(lstPart.Count - 1).ToList()
            If lstPart.Count > 1 AndAlso lstPart(1).IsW("AS") Then lstPart.RemoveAt(1)
            Dim intEq As Integer = lstPart.FindIndex(Function(x) x.IsOp("="))
            Dim lstType As List(Of Node) = lstPart.Skip(1).Take(If(intEq < 0, lstPart.Count, intEq) - 1).ToList()
            lstOut.Add({lstPart(0).T.Text, Xlat.TypeText(lstType), If(blnOut, "1", ""), If(intEq < 0, Nothing, NodeText(lstPart.Skip(intEq + 1).ToList()))})
        Next
        Return lstOut
    End Function

    Private Function CallProc(strProc As String, lstArgs As List(Of ProcArg), r As SqlExecResult) As Integer
        Dim strName As String = strProc.Split("."c).Last().Trim("["c, "]"c)
        Dim lstDecls As List(Of String())
        Dim lstBody As List(Of Stmt)
        Dim lstBound As List(Of ProcArg) = lstArgs
        Select Case strName.ToLowerInvariant()
            Case "sp_executesql"
                If lstArgs.Count = 0 Then Return 0
                lstBody = New StmtParser(Convert.ToString(lstArgs(0).Value, Inv)).ParseAll()
                lstDecls = ParseDecls(If(lstArgs.Count > 1, Convert.ToString(lstArgs(1).Value, Inv), ""))
                lstBound = lstArgs.Skip(2).ToList()
            Case "sp_procedure_params_rowset", "sp_procedure_params_managed", "sp_procedure_params_100_managed"
                ProcParamsRowset(If(lstArgs.Count > 0, Convert.ToString(lstArgs(0).Value, Inv), ""), r)
                Return 0
            Case "sp_addlogin", "sp_grantlogin", "sp_grantdbaccess", "sp_addrolemember", "sp_defaultdb", "sp_droplogin",
                 "sp_revokedbaccess", "sp_changedbowner", "sp_dboption", "sp_adduser", "sp_dropuser", "sp_password", "sp_addsrvrolemember"
                ' These login, user and role procedures succeed with status 0 and change nothing,
                ' whereas SQL Server carries out each of them.
                Return 0
            Case Else
                Dim strText As String = ProcText(strName)
                If strText Is Nothing Then Throw New SqlError(2812, "Could not find stored procedure '" & strName & "'.")
                Dim arrParts As Object() = ParseProc(strText)
                lstDecls = CType(arrParts(0), List(Of String()))
                lstBody = CType(arrParts(1), List(Of Stmt))
        End Select
        Dim oFrame As New Frame
        For Each arrDecl As String() In lstDecls
            oFrame.Declare(arrDecl(0), arrDecl(1))
            If arrDecl(3) IsNot Nothing Then Assign(oFrame, arrDecl(0), EvalNodes(Tree(Lex(arrDecl(3))), New Frame))
        Next
        Dim intPos As Integer = 0
        Dim setGiven As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each oArg As ProcArg In lstBound
            Dim arrDecl As String()
            If oArg.Name <> "" Then
                Dim strArg As String = If(oArg.Name.StartsWith("@"), oArg.Name, "@" & oArg.Name)
                arrDecl = lstDecls.FirstOrDefault(Function(d) d(0).Equals(strArg, StringComparison.OrdinalIgnoreCase))
                If arrDecl Is Nothing Then Throw New SqlError(8145, strArg & " is not a parameter for procedure " & strName & ".")
            Else
                If intPos >= lstDecls.Count Then Throw New SqlError(8144, "Procedure or function " & strName & " has too many arguments specified.")
                arrDecl = lstDecls(intPos)
            End If
            intPos += 1
            Assign(oFrame, arrDecl(0), oArg.Value)
            setGiven.Add(arrDecl(0))
            oArg.Name = arrDecl(0)
            oArg.OutType = arrDecl(1)
        Next
        For Each arrDecl As String() In lstDecls
            ' For sp_executesql, a declared parameter that gets no value is left NULL here. SQL
            ' Server raises error 8178 because the parameter was not supplied.
            If Not setGiven.Contains(arrDecl(0)) AndAlso arrDecl(3) Is Nothing AndAlso strName <> "sp_executesql" Then
                Throw New SqlError(201, "Procedure or function '" & strName & "' expects parameter '" & arrDecl(0) & "', which was not supplied.")
            End If
        Next
        Dim blnNoCount As Boolean = m_blnNoCount
        Try
            RunList(lstBody, oFrame, r)
        Finally
            m_blnNoCount = blnNoCount
        End Try
        For Each oArg As ProcArg In lstBound
            If oArg.IsOutput Then oArg.OutValue = oFrame.Vars(oArg.Name).Value
        Next
        Return oFrame.ReturnValue
    End Function

    Private Function ProcText(strName As String) As String
        If Not HasProcTable() Then Return Nothing
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = "SELECT body FROM main.__procs WHERE name = @n"
            oCmd.Parameters.AddWithValue("@n", strName)
            Return TryCast(oCmd.ExecuteScalar(), String)
        End Using
    End Function

    ''' <summary>A procedure's text as {parameter declarations, body statements}.</summary>
    Private Function ParseProc(strText As String) As Object()
        Dim lstToks As List(Of Tok) = Lex(strText)
        Dim i As Integer = lstToks.FindIndex(Function(t) t.IsW("PROC", "PROCEDURE")) + 1
        Dim lstNodes As List(Of Node) = Tree(lstToks, i)
        Dim j As Integer = 0
        Xlat.NameParts(lstNodes, j)
        Dim intAs As Integer = lstToks.FindIndex(i, Function(t) t.IsW("AS"))
        ' the AS that ends the header is the first one outside parentheses after the parameters
        Dim intDepth As Integer = 0
        For k As Integer = i To lstToks.Count - 1
            If lstToks(k).IsOp("(") Then intDepth += 1
            If lstToks(k).IsOp(")") Then intDepth -= 1
            If intDepth = 0 AndAlso lstToks(k).IsW("AS") AndAlso Not (k > 0 AndAlso lstToks(k - 1).Kind = TK.Var) Then intAs = k : Exit For
        Next
        Dim intHeadStart As Integer = lstToks.IndexOf(lstNodes(j - 1).T) + 1
        Dim strHead As String = If(intAs > intHeadStart, strText.Substring(lstToks(intHeadStart).Pos, lstToks(intAs - 1).EndPos - lstToks(intHeadStart).Pos), "")
        strHead = strHead.Trim()
        Dim intWith As Integer = strHead.LastIndexOf(" WITH ", StringComparison.OrdinalIgnoreCase)
        If intWith >= 0 AndAlso strHead.Substring(intWith).IndexOf("@"c) < 0 Then strHead = strHead.Substring(0, intWith)
        If strHead.StartsWith("(") AndAlso strHead.EndsWith(")") Then strHead = strHead.Substring(1, strHead.Length - 2)
        Dim lstBody As List(Of Stmt) = Nothing
        SyncLock s_dicProcCache
            If Not s_dicProcCache.TryGetValue(strText, lstBody) Then
                lstBody = New StmtParser(strText.Substring(lstToks(intAs).EndPos)).ParseAll()
                s_dicProcCache(strText) = lstBody
            End If
        End SyncLock
        Return New Object() {ParseDecls(strHead), lstBody}
    End Function

    Private Sub CreateProc(s As Stmt)
        Dim i As Integer = s.Toks.FindIndex(Function(t) t.IsW("PROC", "PROCEDURE")) + 1
        Dim lstNodes As List(Of Node) = Tree(s.Toks, i)
        Dim strName As String = Xlat.NameParts(lstNodes, 0).Last()
        Exec("CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT)")
        If s.Kind = "PROC" AndAlso ProcText(strName) IsNot Nothing Then Throw New SqlError(2714, "There is already an object named '" & strName & "' in the database.")
        ParseProc(s.Text)
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = "INSERT OR REPLACE INTO __procs (name, body) VALUES (@n, @b)"
            oCmd.Parameters.AddWithValue("@n", strName)
            oCmd.Parameters.AddWithValue("@b", s.Text)
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    ' contract type names, their OLE DB type codes and their SqlDbType values
    Private Shared ReadOnly s_arrTypeCodes() As String = {"bigint", "bit", "char", "datetime", "decimal", "float", "image", "int", "money", "nchar", "ntext", "nvarchar", "real", "uniqueidentifier", "smalldatetime", "smallint", "text", "tinyint", "varbinary", "varchar"}
    Private Shared ReadOnly s_arrOleDbTypes() As Short = {20, 11, 129, 135, 131, 5, 128, 3, 6, 130, 130, 130, 4, 72, 135, 2, 129, 17, 128, 129}
    Private Shared ReadOnly s_arrManagedTypes() As Short = {0, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 18, 20, 21, 22}

    ''' <summary>What SqlCommandBuilder.DeriveParameters reads: one row per parameter, the return value first.</summary>
    Private Sub ProcParamsRowset(strProc As String, r As SqlExecResult)
        Dim strName As String = strProc.Split("."c).Last().Trim("["c, "]"c)
        Dim strText As String = ProcText(strName)
        If strText Is Nothing Then Throw New SqlError(2812, "Could not find stored procedure '" & strName & "'.")
        Dim lstDecls As List(Of String()) = CType(ParseProc(strText)(0), List(Of String()))
        Dim oItem As New SqlResultItem With {.Columns = New List(Of SqlColumn), .Rows = New List(Of Object())}
        For Each strCol As String In {"PROCEDURE_CATALOG:nvarchar(128)", "PROCEDURE_SCHEMA:nvarchar(128)", "PROCEDURE_NAME:nvarchar(134)",
                                      "PARAMETER_NAME:nvarchar(128)", "ORDINAL_POSITION:smallint", "PARAMETER_TYPE:smallint", "PARAMETER_HASDEFAULT:bit",
                                      "PARAMETER_DEFAULT:nvarchar(255)", "IS_NULLABLE:bit", "DATA_TYPE:smallint", "CHARACTER_MAXIMUM_LENGTH:int",
                                      "CHARACTER_OCTET_LENGTH:int", "NUMERIC_PRECISION:smallint", "NUMERIC_SCALE:smallint", "DESCRIPTION:nvarchar(1)",
                                      "TYPE_NAME:nvarchar(128)", "LOCAL_TYPE_NAME:nvarchar(128)", "MANAGED_DATA_TYPE:smallint"}
            oItem.Columns.Add(ColumnFor(strCol.Split(":"c)(0), strCol.Split(":"c)(1)))
        Next
        Dim AddRow = Sub(strParam As String, intPos As Integer, intKind As Integer, strType As String, blnDefault As Boolean)
                         Dim oCol As SqlColumn = ColumnFor("", strType)
                         Dim oLen As Object = If(oCol.SqlType.Contains("char") OrElse oCol.SqlType.Contains("binary"), CObj(oCol.Size), DBNull.Value)
                         Dim intAt As Integer = Array.IndexOf(s_arrTypeCodes, oCol.SqlType)
                         oItem.Rows.Add(New Object() {m_strDb, "dbo", strName & ";1", strParam, CShort(intPos), CShort(intKind), blnDefault, DBNull.Value, True,
                                        s_arrOleDbTypes(intAt), oLen, oLen, If(oCol.SqlType = "decimal", CObj(CShort(oCol.Precision)), DBNull.Value),
                                        If(oCol.SqlType = "decimal", CObj(CShort(oCol.Scale)), DBNull.Value), DBNull.Value, oCol.SqlType, oCol.SqlType, s_arrManagedTypes(intAt)})
                     End Sub
        AddRow("@RETURN_VALUE", 0, 4, "int", False)
        For k As Integer = 0 To lstDecls.Count - 1
            AddRow(lstDecls(k)(0), k + 1, If(lstDecls(k)(2) = "1", 2, 1), lstDecls(k)(1), lstDecls(k)(3) IsNot Nothing)
        Next
        If Not m_blnNoCount Then oItem.RowCount = oItem.Rows.Count
        r.Items.Add(oItem)
    End Sub

    ' ---- DDL ----

    Private Sub RunCreate(lstToks As List(Of Tok), f As Frame, r As SqlExecResult)
        Dim lstNodes As List(Of Node) = Tree(lstToks, 1)
        Dim i As Integer = 0
        While i < lstNodes.Count AndAlso lstNodes(i).IsW("UNIQUE", "CLUSTERED", "NONCLUSTERED") : i += 1 : End While
        Dim strWhat As String = lstNodes(0).T.U
        Dim x As New Xlat
        Select Case If(i < lstNodes.Count, lstNodes(i).T.U, "")
            Case "DATABASE"
                Dim strName As String = lstNodes(i + 1).T.Text
                If m_oEngine.FindDb(strName) IsNot Nothing Then Throw New SqlError(1801, "Database '" & strName & "' already exists. Choose a different database name.")
                Using oConn As New SqliteConnection("Data Source=" & Path.Combine(m_oEngine.DataFolder, strName & ".db") & ";Pooling=False")
                    oConn.Open()
                    Using oCmd As SqliteCommand = oConn.CreateCommand()
                        oCmd.CommandText = "PRAGMA journal_mode = WAL; CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT)"
                        oCmd.ExecuteNonQuery()
                    End Using
                End Using
            Case "TABLE"
                Dim j As Integer = i + 1
                Dim strTable As String = Xlat.NameParts(lstNodes, j).Last()
                For Each strSql As String In x.CreateTable(strTable, lstNodes(j), strTable.StartsWith("#"))
                    Exec(strSql)
                Next
                m_dicDecl.Remove(strTable) : m_dicNameDecl = Nothing
            Case "VIEW"
                Dim j As Integer = i + 1
                Dim strView As String = Xlat.NameParts(lstNodes, j).Last()
                Dim intAs As Integer = lstNodes.FindIndex(j, Function(n) n.IsW("AS"))
                Exec("CREATE VIEW " & Xlat.Quote(strView) & " AS " & x.Expr(lstNodes.Skip(intAs + 1).ToList()))
            Case "INDEX"
                Dim strIndex As String = lstNodes(i + 1).T.Text
                Dim j As Integer = i + 3
                Dim strTable As String = Xlat.NameParts(lstNodes, j).Last()
                Dim strCols As String = String.Join(",", SplitCommas(lstNodes(j).Kids).Select(Function(c) Xlat.Quote(c(0).T.Text) & If(c.Count > 1 AndAlso c(1).IsW("DESC"), " DESC", "")))
                ' IF NOT EXISTS keeps an existing index of that name without complaint. SQL Server
                ' raises an error when the index name is already in use on the table.
                Exec("CREATE " & If(lstNodes(0).IsW("UNIQUE"), "UNIQUE ", "") & "INDEX IF NOT EXISTS " & Xlat.Quote(strTable & "_" & strIndex) & " ON " & Xlat.Quote(strTable) & " (" & strCols & ")")
        End Select
    End Sub

    Private Sub RunDrop(lstToks As List(Of Tok), f As Frame, r As SqlExecResult)
        Dim lstNodes As List(Of Node) = Tree(lstToks, 1)
        Dim strWhat As String = lstNodes(0).T.U
        Dim i As Integer = 1
        Dim blnIfExists As Boolean = False
        If i + 1 < lstNodes.Count AndAlso lstNodes(i).IsW("IF") AndAlso lstNodes(i + 1).IsW("EXISTS") Then blnIfExists = True : i += 2
        For Each lstPart As List(Of Node) In SplitCommas(lstNodes.Skip(i).ToList())
            Dim j As Integer = 0
            Dim strName As String = Xlat.NameParts(lstPart, j).Last()
            Select Case strWhat
                Case "DATABASE"
                    Dim strPath As String = m_oEngine.FindDb(strName)
                    If strPath Is Nothing Then
                        If blnIfExists Then Continue For
                        Throw New SqlError(3701, "Cannot drop the database '" & strName & "', because it does not exist or you do not have permission.")
                    End If
                    ' Dropping the current database first moves the session to master and then
                    ' deletes the files. SQL Server refuses to drop a database that is in use.
                    If strName.Equals(m_strDb, StringComparison.OrdinalIgnoreCase) Then Open("master")
                    SqliteConnection.ClearAllPools()
                    For Each strFile As String In {strPath, strPath & "-wal", strPath & "-shm"}
                        If File.Exists(strFile) Then File.Delete(strFile)
                    Next
                Case "TABLE", "VIEW"
                    If blnIfExists OrElse ObjectExists(strName, strWhat) Then
                        Exec("DROP " & strWhat & " IF EXISTS " & Xlat.Quote(strName))
                    Else
                        Throw New SqlError(3701, "Cannot drop the " & strWhat.ToLowerInvariant() & " '" & strName & "', because it does not exist or you do not have permission.")
                    End If
                    m_dicDecl.Remove(strName) : m_dicNameDecl = Nothing
                Case "PROC", "PROCEDURE"
                    If ProcText(strName) Is Nothing Then
                        If blnIfExists Then Continue For
                        Throw New SqlError(3701, "Cannot drop the procedure '" & strName & "', because it does not exist or you do not have permission.")
                    End If
                    Using oCmd As SqliteCommand = m_oConn.CreateCommand()
                        oCmd.CommandText = "DELETE FROM main.__procs WHERE name = @n"
                        oCmd.Parameters.AddWithValue("@n", strName)
                        oCmd.ExecuteNonQuery()
                    End Using
                Case "INDEX"
                    Dim strFull As String = String.Join("_", Xlat.NameParts(lstPart, 0))
                    ' A missing index is passed over silently even without IF EXISTS, whereas SQL
                    ' Server raises error 3701.
                    Exec("DROP INDEX IF EXISTS " & Xlat.Quote(strFull))
            End Select
        Next
    End Sub

    Private Function ObjectExists(strName As String, strType As String) As Boolean
        Using oCmd As SqliteCommand = m_oConn.CreateCommand()
            oCmd.CommandText = "SELECT count(*) FROM (SELECT name, type FROM main.sqlite_master UNION ALL SELECT name, type FROM temp.sqlite_master) WHERE name = @n COLLATE NOCASE AND type = @t"
            oCmd.Parameters.AddWithValue("@n", strName)
            oCmd.Parameters.AddWithValue("@t", strType.ToLowerInvariant())
            Return CLng(oCmd.ExecuteScalar()) > 0
        End Using
    End Function

    Private Sub RunAlter(lstToks As List(Of Tok))
        Dim lstNodes As List(Of Node) = Tree(lstToks, 1)
        ' Any ALTER other than ALTER TABLE is ignored here, apart from ALTER PROCEDURE, which the
        ' parser handles on its own. SQL Server carries the statement out.
        If Not lstNodes(0).IsW("TABLE") Then Return
        Dim i As Integer = 1
        Dim strTable As String = Xlat.NameParts(lstNodes, i).Last()
        If i < lstNodes.Count AndAlso lstNodes(i).IsW("WITH") Then i += 2
        If i >= lstNodes.Count Then Return
        ' ALTER TABLE forms other than adding columns and DROP COLUMN, including ADD CONSTRAINT
        ' and ALTER COLUMN, do nothing here. SQL Server applies them.
        If lstNodes(i).IsW("ADD") AndAlso i + 1 < lstNodes.Count AndAlso Not lstNodes(i + 1).IsW("CONSTRAINT", "PRIMARY", "FOREIGN", "UNIQUE", "CHECK", "DEFAULT") Then
            Dim oGroup As New Node With {.Kind = "(", .Kids = lstNodes.Skip(i + 1).ToList()}
            Dim strCreate As String = New Xlat().CreateTable(strTable, oGroup, False)(0)
            Dim strDefs As String = strCreate.Substring(strCreate.IndexOf("("c) + 1).TrimEnd(")"c)
            For Each strDef As String In SplitDefs(strDefs)
                Exec("ALTER TABLE " & Xlat.Quote(strTable) & " ADD COLUMN " & strDef)
            Next
        ElseIf lstNodes(i).IsW("DROP") AndAlso i + 2 < lstNodes.Count AndAlso lstNodes(i + 1).IsW("COLUMN") Then
            Exec("ALTER TABLE " & Xlat.Quote(strTable) & " DROP COLUMN " & Xlat.Quote(lstNodes(i + 2).T.Text))
        End If
        m_dicDecl.Remove(strTable) : m_dicNameDecl = Nothing
    End Sub

    Private Shared Function SplitDefs(strDefs As String) As List(Of String)
        Dim lstOut As New List(Of String)
        Dim intDepth As Integer = 0, intStart As Integer = 0
        For k As Integer = 0 To strDefs.Length - 1
            If strDefs(k) = "("c Then intDepth += 1
            If strDefs(k) = ")"c Then intDepth -= 1
            If strDefs(k) = ","c AndAlso intDepth = 0 Then lstOut.Add(strDefs.Substring(intStart, k - intStart).Trim()) : intStart = k + 1
        Next
        lstOut.Add(strDefs.Substring(intStart).Trim())
        Return lstOut.Where(Function(d) d <> "" AndAlso Not d.StartsWith("PRIMARY KEY") AndAlso Not d.StartsWith("UNIQUE")).ToList()
    End Function
End Class
