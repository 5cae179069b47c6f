' Stand-in for Microsoft SQL Server: turns T-SQL expressions, queries and DDL into SQLite SQL.
Imports System.Text

Friend Class Xlat
    ''' <summary>Variables the SQL refers to ("@name", "@@identity"), lower case.</summary>
    Public Vars As New HashSet(Of String)
    Public NeedsCatalog As Boolean
    ''' <summary>The type each CAST or CONVERT names, by the column it gives: its text, or the alias it is given.</summary>
    Public CastTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private Shared ReadOnly s_setKeywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "IN", "IS", "LIKE", "BETWEEN", "EXISTS", "AS", "ON", "JOIN",
        "INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS", "ORDER", "BY", "GROUP", "HAVING", "UNION", "ALL", "DISTINCT",
        "WHEN", "THEN", "ELSE", "END", "ASC", "DESC", "INSERT", "INTO", "VALUES", "UPDATE", "SET", "DELETE", "ESCAPE",
        "OVER", "PARTITION", "WITH", "DEFAULT", "EXCEPT", "INTERSECT", "ANY", "SOME", "ROWS", "RANGE", "UNBOUNDED",
        "PRECEDING", "FOLLOWING", "CURRENT", "ROW", "TABLE", "VIEW", "INDEX", "CREATE", "DROP", "TEMP", "IF", "PRIMARY", "KEY", "UNIQUE"}
    Private Shared ReadOnly s_setSqliteWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "ABORT", "ACTION", "AFTER", "ALWAYS", "ANALYZE", "ATTACH", "AUTOINCREMENT", "BEFORE", "CASCADE", "CONFLICT",
        "DATABASE", "DEFERRABLE", "DEFERRED", "DETACH", "DO", "EACH", "EXCLUDE", "EXCLUSIVE", "EXPLAIN", "FAIL", "FILTER",
        "FIRST", "GENERATED", "GLOB", "GROUPS", "IGNORE", "IMMEDIATE", "INDEXED", "INITIALLY", "INSTEAD", "ISNULL", "LAST",
        "LIMIT", "MATCH", "MATERIALIZED", "NO", "NOTHING", "NOTNULL", "NULLS", "OFFSET", "OTHERS", "PLAN", "PRAGMA", "QUERY",
        "RAISE", "RECURSIVE", "REGEXP", "REINDEX", "RELEASE", "RENAME", "REPLACE", "RESTRICT", "RETURNING", "SAVEPOINT",
        "TEMPORARY", "TIES", "VACUUM", "VIRTUAL", "WINDOW", "WITHOUT", "TRANSACTION", "TRIGGER", "COLUMN", "CONSTRAINT",
        "REFERENCES", "FOREIGN", "CHECK", "COLLATE", "CAST", "CASE", "NULL", "TOP", "ADD", "ALTER", "BEGIN", "COMMIT", "ROLLBACK",
        "TO", "USING", "NATURAL", "OF", "FOR", "KEY", "INTO", "ISNULL"}
    Private Shared ReadOnly s_mapCatalog As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"sysdatabases", "temp.__sysdatabases"}, {"sys.databases", "temp.__sysdatabases"},
        {"sysobjects", "temp.__objects"}, {"sys.objects", "temp.__objects"},
        {"sys.tables", "(SELECT * FROM temp.__objects WHERE type = 'U')"},
        {"sys.procedures", "(SELECT * FROM temp.__objects WHERE type = 'P')"},
        {"sys.views", "(SELECT * FROM temp.__objects WHERE type = 'V')"},
        {"information_schema.tables", "(SELECT name AS TABLE_NAME, 'dbo' AS TABLE_SCHEMA, CASE type WHEN 'V' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM temp.__objects WHERE type IN ('U','V'))"},
        {"information_schema.routines", "(SELECT name AS ROUTINE_NAME, 'dbo' AS ROUTINE_SCHEMA, 'PROCEDURE' AS ROUTINE_TYPE FROM temp.__objects WHERE type = 'P')"}}

    Private Class Item
        Public Text As String
        Public Kind As Char ' a atom, o operator, k keyword, c comparison, , comma
    End Class

    Public Shared Function Quote(strName As String) As String
        Return """" & strName.Replace("""", """""") & """"
    End Function

    Public Shared Function Literal(strValue As String) As String
        Return "'" & strValue.Replace("'", "''") & "'"
    End Function

    Public Shared Function ParamName(strVar As String) As String
        Return If(strVar.StartsWith("@@"), "@__" & strVar.Substring(2), strVar).ToLowerInvariant()
    End Function

    Private Function VarRef(strVar As String) As String
        Vars.Add(strVar.ToLowerInvariant())
        Return ParamName(strVar)
    End Function

    ''' <summary>The name parts of a multi-part name starting at lstNodes(i), dbo and database prefixes dropped.</summary>
    Public Shared Function NameParts(lstNodes As List(Of Node), ByRef i As Integer, Optional lstQuoted As List(Of Boolean) = Nothing) As List(Of String)
        Dim lstParts As New List(Of String) From {lstNodes(i).T.Text}
        Dim lstQ As New List(Of Boolean) From {lstNodes(i).T.Kind = TK.Quoted}
        i += 1
        While i < lstNodes.Count AndAlso lstNodes(i).IsOp(".")
            If i + 1 < lstNodes.Count AndAlso lstNodes(i + 1).IsOp(".") Then
                lstParts.Add("") : lstQ.Add(False) : i += 1
            ElseIf i + 1 < lstNodes.Count AndAlso lstNodes(i + 1).T IsNot Nothing AndAlso (lstNodes(i + 1).T.Kind = TK.Word OrElse lstNodes(i + 1).T.Kind = TK.Quoted OrElse lstNodes(i + 1).IsOp("*")) Then
                lstParts.Add(lstNodes(i + 1).T.Text) : lstQ.Add(lstNodes(i + 1).T.Kind = TK.Quoted) : i += 2
            Else
                Exit While
            End If
        End While
        For k As Integer = lstParts.Count - 2 To 0 Step -1
            If lstParts(k) = "" OrElse lstParts(k).Equals("dbo", StringComparison.OrdinalIgnoreCase) Then
                lstParts.RemoveRange(0, k + 1) : lstQ.RemoveRange(0, k + 1) : Exit For
            End If
        Next
        If lstQuoted IsNot Nothing Then lstQuoted.AddRange(lstQ)
        Return lstParts
    End Function

    Public Shared Function TypeText(lstNodes As List(Of Node)) As String
        Return NodeText(lstNodes).Replace(" ", "").Replace("[", "").Replace("]", "").ToLowerInvariant()
    End Function

    Public Shared Function DatePart(lstNodes As List(Of Node)) As String
        Dim strPart As String = If(lstNodes.Count > 0 AndAlso lstNodes(0).T IsNot Nothing, lstNodes(0).T.Text, "").ToLowerInvariant()
        Select Case strPart
            Case "yy", "yyyy", "year" : Return "year"
            Case "qq", "q", "quarter" : Return "quarter"
            Case "mm", "m", "month" : Return "month"
            Case "dy", "y", "dayofyear" : Return "dayofyear"
            Case "dd", "d", "day" : Return "day"
            Case "wk", "ww", "week" : Return "week"
            Case "dw", "w", "weekday" : Return "weekday"
            Case "hh", "hour" : Return "hour"
            Case "mi", "n", "minute" : Return "minute"
            Case "ss", "s", "second" : Return "second"
            Case "ms", "millisecond" : Return "millisecond"
        End Select
        Return strPart
    End Function

    Private Shared Function IsJoinWord(lstNodes As List(Of Node), i As Integer) As Boolean
        If lstNodes(i).IsW("LEFT", "RIGHT") Then Return Not (i + 1 < lstNodes.Count AndAlso lstNodes(i + 1).Kind = "(")
        Return lstNodes(i).IsW("INNER", "FULL", "CROSS", "JOIN", "OUTER")
    End Function

    ''' <summary>T-SQL nests joins as "A JOIN B JOIN C ON c1 ON c2"; SQLite needs "A JOIN (B JOIN C ON c1) ON c2".</summary>
    Private Shared Function FixJoins(lstNodes As List(Of Node)) As List(Of Node)
        Dim intFrom As Integer = lstNodes.FindIndex(Function(n) n.IsW("FROM"))
        If intFrom < 0 Then Return lstNodes
        Dim intEnd As Integer = lstNodes.FindIndex(intFrom, Function(n) n.IsW("WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT"))
        If intEnd < 0 Then intEnd = lstNodes.Count
        Dim intPending As Integer = 0, blnNested As Boolean = False
        For k As Integer = intFrom + 1 To intEnd - 1
            If lstNodes(k).IsW("JOIN") AndAlso Not lstNodes(k - 1).IsW("CROSS") Then intPending += 1
            If lstNodes(k).IsW("ON") Then intPending -= 1
            If intPending >= 2 Then blnNested = True
        Next
        If Not blnNested Then Return lstNodes
        Dim i As Integer = intFrom + 1
        Dim Primary = Function() As List(Of Node)
                          Dim lstOut As New List(Of Node)
                          While i < intEnd AndAlso Not IsJoinWord(lstNodes, i) AndAlso Not lstNodes(i).IsW("ON") AndAlso Not lstNodes(i).IsOp(",")
                              lstOut.Add(lstNodes(i)) : i += 1
                          End While
                          Return lstOut
                      End Function
        Dim JoinWords = Function() As List(Of Node)
                            Dim lstOut As New List(Of Node)
                            While i < intEnd AndAlso IsJoinWord(lstNodes, i)
                                lstOut.Add(lstNodes(i)) : i += 1
                                If lstOut.Last().IsW("JOIN") Then Exit While
                            End While
                            Return lstOut
                        End Function
        Dim Right As Func(Of List(Of Node)) = Nothing
        Right = Function()
                    Dim lstX As List(Of Node) = Primary()
                    While i < intEnd AndAlso IsJoinWord(lstNodes, i)
                        Dim lstJ As List(Of Node) = JoinWords()
                        Dim lstY As List(Of Node) = Right()
                        Dim lstNew As New List(Of Node)(lstX)
                        lstNew.AddRange(lstJ) : lstNew.AddRange(lstY)
                        If i < intEnd AndAlso lstNodes(i).IsW("ON") Then
                            lstNew.Add(lstNodes(i)) : i += 1
                            lstNew.AddRange(Primary())
                        End If
                        lstX = New List(Of Node) From {New Node With {.Kind = "(", .Kids = lstNew}}
                    End While
                    Return lstX
                End Function
        Dim lstResult As New List(Of Node)(lstNodes.Take(intFrom + 1))
        lstResult.AddRange(Primary())
        While i < intEnd
            If lstNodes(i).IsOp(",") OrElse lstNodes(i).IsW("ON") Then
                lstResult.Add(lstNodes(i)) : i += 1
                lstResult.AddRange(Primary())
            Else
                lstResult.AddRange(JoinWords())
                lstResult.AddRange(Right())
            End If
        End While
        lstResult.AddRange(lstNodes.Skip(intEnd))
        Return lstResult
    End Function

    Public Function Expr(lstNodes As List(Of Node)) As String
        lstNodes = FixJoins(lstNodes)
        Dim lstItems As New List(Of Item)
        Dim strLimit As String = Nothing
        Dim Add = Sub(strText As String, chKind As Char) lstItems.Add(New Item With {.Text = strText, .Kind = chKind})
        Dim i As Integer = 0
        While i < lstNodes.Count
            Dim n As Node = lstNodes(i)
            Dim nNext As Node = If(i + 1 < lstNodes.Count, lstNodes(i + 1), Nothing)
            If n.T Is Nothing Then
                If n.Kind = "(" Then
                    ' Table hints such as NOLOCK are dropped here and have no effect, whereas SQL
                    ' Server applies them as locking hints.
                    If n.Kids.Count = 1 AndAlso n.Kids(0).IsW("NOLOCK", "READUNCOMMITTED", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "NOWAIT", "TABLOCK") Then
                        i += 1 : Continue While
                    End If
                    Add("(" & Expr(n.Kids) & ")", "a"c)
                Else
                    Add("CASE " & Expr(n.Kids) & " END", "a"c)
                End If
                i += 1 : Continue While
            End If
            Dim t As Tok = n.T
            Select Case t.Kind
                Case TK.Str
                    Add(Literal(EngineValues.NormText(t.Text)), "a"c) : i += 1
                Case TK.Num
                    Add(t.Text, "a"c) : i += 1
                Case TK.Var
                    Add(VarRef(t.Text), "a"c) : i += 1
                Case TK.Op
                    Select Case t.Text
                        Case "=", "<>", "!=", "<", ">", "<=", ">=" : Add(t.Text, "c"c)
                        Case "!<" : Add(">=", "c"c)
                        Case "!>" : Add("<=", "c"c)
                        Case "," : Add(",", ","c)
                        Case ";"
                        Case Else : Add(t.Text, "o"c)
                    End Select
                    i += 1
                Case Else
                    Dim strU As String = t.U
                    If strU = "TOP" AndAlso lstItems.Count > 0 AndAlso (lstItems.Last().Text = "SELECT" OrElse lstItems.Last().Text = "DISTINCT") AndAlso nNext IsNot Nothing Then
                        strLimit = If(nNext.T Is Nothing, "(" & Expr(nNext.Kids) & ")", If(nNext.T.Kind = TK.Var, VarRef(nNext.T.Text), nNext.T.Text))
                        i += 2
                        ' TOP n PERCENT clears the limit, so every row comes back, whereas SQL
                        ' Server returns only that percentage of the rows.
                        If i < lstNodes.Count AndAlso lstNodes(i).IsW("PERCENT") Then strLimit = Nothing : i += 1
                        ' WITH TIES is skipped, so the LIMIT stops at exactly n rows, while SQL
                        ' Server also returns rows that tie with the last one on the ORDER BY.
                        If i + 1 < lstNodes.Count AndAlso lstNodes(i).IsW("WITH") AndAlso lstNodes(i + 1).IsW("TIES") Then i += 2
                    ElseIf strU = "WITH" AndAlso nNext IsNot Nothing AndAlso nNext.Kind = "(" Then
                        ' A WITH (...) hint list is skipped whole, so hints given this way are
                        ' ignored, unlike SQL Server, which applies them.
                        i += 2
                    ElseIf (strU = "LEFT" OrElse strU = "RIGHT") AndAlso nNext IsNot Nothing AndAlso nNext.Kind = "(" Then
                        Add(Func(strU, nNext), "a"c) : i += 2
                    ElseIf strU = "NULL" Then
                        Add("NULL", "a"c) : i += 1
                    ElseIf strU = "CURRENT_TIMESTAMP" Then
                        Add("tsql_getdate()", "a"c) : i += 1
                    ElseIf t.Kind = TK.Word AndAlso s_setKeywords.Contains(t.Text) Then
                        If strU = "AS" AndAlso nNext IsNot Nothing AndAlso nNext.T IsNot Nothing AndAlso lstItems.Count > 0 AndAlso CastTypes.ContainsKey(lstItems.Last().Text) Then CastTypes(nNext.T.Text) = CastTypes(lstItems.Last().Text)
                        Add(strU, "k"c) : i += 1
                    Else
                        Dim lstQuoted As New List(Of Boolean)
                        Dim lstParts As List(Of String) = NameParts(lstNodes, i, lstQuoted)
                        Dim strJoined As String = String.Join(".", lstParts)
                        If lstParts.Count = 1 AndAlso Not lstQuoted(0) AndAlso i < lstNodes.Count AndAlso lstNodes(i).Kind = "(" Then
                            Add(Func(lstParts(0).ToUpperInvariant(), lstNodes(i)), "a"c) : i += 1
                        ElseIf s_mapCatalog.ContainsKey(strJoined) Then
                            NeedsCatalog = True
                            Add(s_mapCatalog(strJoined), "a"c)
                        Else
                            Dim lstOut As New List(Of String)
                            For k As Integer = 0 To lstParts.Count - 1
                                lstOut.Add(If(lstParts(k) = "*", "*", If(lstQuoted(k) OrElse s_setSqliteWords.Contains(lstParts(k)), Quote(lstParts(k)), lstParts(k))))
                            Next
                            Add(String.Join(".", lstOut), "a"c)
                        End If
                    End If
            End Select
        End While
        Dim strOut As String = Fold(lstItems)
        If strLimit IsNot Nothing Then strOut &= " LIMIT " & strLimit
        Return strOut
    End Function

    Private Function Fold(lstItems As List(Of Item)) As String
        Dim sb As New StringBuilder
        Dim lstRun As New List(Of Item)
        Dim blnWrap As Boolean = False
        For Each it As Item In lstItems
            If it.Kind = "a"c OrElse it.Kind = "o"c Then lstRun.Add(it) : Continue For
            FlushRun(sb, lstRun, blnWrap)
            blnWrap = (it.Kind = "c"c)
            sb.Append(" ").Append(it.Text)
        Next
        FlushRun(sb, lstRun, blnWrap)
        Return sb.ToString().Trim()
    End Function

    Private Sub FlushRun(sb As StringBuilder, lstRun As List(Of Item), blnWrap As Boolean)
        If lstRun.Count = 0 Then Return
        Dim lstTerms As New List(Of String), lstOps As New List(Of String)
        Dim sbTerm As New StringBuilder
        Dim blnPrevAtom As Boolean = False
        For Each it As Item In lstRun
            If it.Kind = "o"c AndAlso (it.Text = "+" OrElse it.Text = "-") AndAlso blnPrevAtom Then
                lstTerms.Add(sbTerm.ToString()) : sbTerm.Clear() : lstOps.Add(it.Text)
                blnPrevAtom = False
            Else
                sbTerm.Append(" ").Append(it.Text)
                blnPrevAtom = (it.Kind = "a"c)
            End If
        Next
        lstTerms.Add(sbTerm.ToString())
        Dim strAcc As String = lstTerms(0)
        For k As Integer = 0 To lstOps.Count - 1
            strAcc = If(lstOps(k) = "+", "tsql_add(", "tsql_sub(") & strAcc & "," & lstTerms(k + 1) & ")"
        Next
        If blnWrap Then strAcc = "(" & strAcc & ") COLLATE TSQL"
        sb.Append(" ").Append(strAcc)
        lstRun.Clear()
    End Sub

    ''' <summary>tsql_convert of the arguments to strType, the type kept for the column it gives.</summary>
    Private Function Typed(strType As String, strArgs As String) As String
        Dim strSql As String = "tsql_convert('" & strType & "'," & strArgs & ")"
        CastTypes(strSql) = strType
        Return strSql
    End Function

    Private Function Func(strName As String, oGroup As Node) As String
        Dim lstArgs As List(Of List(Of Node)) = SplitCommas(oGroup.Kids)
        If oGroup.Kids.Count = 0 Then lstArgs.Clear()
        Dim A = Function(k As Integer) If(k < lstArgs.Count, Expr(lstArgs(k)), "NULL")
        Dim Rest = Function(k As Integer) String.Join(",", lstArgs.Skip(k).Select(Function(x) Expr(x)))
        Select Case strName
            ' GETUTCDATE gives the same local time as GETDATE here, because tsql_getdate reads
            ' DateTime.Now, while SQL Server returns UTC for it. SYSDATETIME also keeps only
            ' milliseconds here.
            Case "GETDATE", "GETUTCDATE", "SYSDATETIME" : Return "tsql_getdate()"
            Case "DATEDIFF", "DATEADD", "DATEPART", "DATENAME"
                Return "tsql_" & strName.ToLowerInvariant() & "('" & DatePart(lstArgs(0)) & "'," & Rest(1) & ")"
            Case "YEAR", "MONTH", "DAY" : Return "tsql_datepart('" & strName.ToLowerInvariant() & "'," & A(0) & ")"
            ' ifnull keeps the type of whichever argument it returns, while SQL Server ISNULL
            ' converts the result to the type of its first argument.
            Case "ISNULL" : Return "ifnull(" & Rest(0) & ")"
            Case "LEN" : Return "tsql_len(" & A(0) & ")"
            Case "DATALENGTH" : Return "length(" & A(0) & ")"
            Case "CHARINDEX" : Return "tsql_charindex(" & A(0) & "," & A(1) & "," & If(lstArgs.Count > 2, A(2), "1") & ")"
            Case "SUBSTRING" : Return "substr(" & Rest(0) & ")"
            Case "LEFT" : Return "substr(" & A(0) & ",1," & A(1) & ")"
            Case "RIGHT" : Return "tsql_right(" & A(0) & "," & A(1) & ")"
            Case "CONVERT" : Return Typed(TypeText(lstArgs(0)), A(1) & "," & A(2))
            Case "CAST"
                Dim intAs As Integer = oGroup.Kids.FindLastIndex(Function(x) x.IsW("AS"))
                Return Typed(TypeText(oGroup.Kids.Skip(intAs + 1).ToList()), Expr(oGroup.Kids.Take(intAs).ToList()) & ",NULL")
            Case "NEWID" : Return "tsql_newid()"
            ' Both read the @@IDENTITY variable: the table name given to IDENT_CURRENT is ignored
            ' and no scope is kept. In SQL Server, IDENT_CURRENT is per table across sessions and
            ' SCOPE_IDENTITY is per scope.
            Case "SCOPE_IDENTITY", "IDENT_CURRENT" : Return VarRef("@@IDENTITY")
            Case "OBJECT_ID"
                NeedsCatalog = True
                Return "(SELECT id FROM temp.__objects WHERE name = tsql_objname(" & A(0) & "))"
            Case "OBJECTPROPERTY"
                NeedsCatalog = True
                Return "(SELECT CASE lower(" & A(1) & ") WHEN 'isusertable' THEN type = 'U' WHEN 'isprocedure' THEN type = 'P' WHEN 'isview' THEN type = 'V' ELSE 0 END FROM temp.__objects WHERE id = " & A(0) & ")"
            Case "DB_ID"
                If lstArgs.Count = 0 Then Return VarRef("@@DBID")
                NeedsCatalog = True
                Return "(SELECT database_id FROM temp.__sysdatabases WHERE name = " & A(0) & ")"
            ' Any argument to DB_NAME is ignored, whereas SQL Server returns the name of the
            ' database with that id.
            Case "DB_NAME" : Return VarRef("@@DBNAME")
            ' These give the fixed text 'dbo'. In SQL Server, USER_ID returns an integer and the
            ' others return the actual user or login name.
            Case "USER_NAME", "SUSER_SNAME", "SUSER_NAME", "USER_ID" : Return "'dbo'"
            Case "STR" : Return "tsql_str(" & A(0) & "," & A(1) & "," & A(2) & ")"
            Case "ISNUMERIC", "FLOOR", "CEILING", "SPACE", "REPLICATE" : Return "tsql_" & strName.ToLowerInvariant() & "(" & Rest(0) & ")"
            Case "COUNT_BIG" : Return "count(" & Rest(0) & ")"
            Case "REPLACE" : Return "tsql_replace(" & A(0) & "," & A(1) & "," & A(2) & ")"
        End Select
        Return strName.ToLowerInvariant() & "(" & Expr(oGroup.Kids) & ")"
    End Function

    ''' <summary>CREATE TABLE: lstNodes are the nodes after the table name's group start (the column list group).</summary>
    Public Function CreateTable(strTable As String, oCols As Node, blnTemp As Boolean) As List(Of String)
        Dim lstDefs As New List(Of String)
        Dim lstNorm As New List(Of String)
        Dim strIdentity As String = Nothing
        Dim lstPk As List(Of String) = Nothing
        Dim lstUnique As New List(Of List(Of String))
        For Each lstDef As List(Of Node) In SplitCommas(oCols.Kids)
            If lstDef.Count = 0 Then Continue For
            Dim i As Integer = 0
            If lstDef(0).IsW("CONSTRAINT") Then i = 2
            If i < lstDef.Count AndAlso lstDef(i).IsW("PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") Then
                Dim oList As Node = lstDef.Skip(i).FirstOrDefault(Function(x) x.Kind = "(")
                ' FOREIGN KEY, CHECK and INDEX table constraints are dropped, so none of them is
                ' enforced, unlike SQL Server.
                If oList Is Nothing OrElse lstDef(i).IsW("FOREIGN", "CHECK", "INDEX") Then Continue For
                Dim lstCols As List(Of String) = SplitCommas(oList.Kids).Select(Function(x) x(0).T.Text).ToList()
                If lstDef(i).IsW("PRIMARY") Then lstPk = lstCols Else lstUnique.Add(lstCols)
                Continue For
            End If
            Dim strCol As String = lstDef(0).T.Text
            i = 1
            ' A computed column is left out of the table entirely, whereas SQL Server creates it
            ' and computes its values.
            If i < lstDef.Count AndAlso lstDef(i).IsW("AS") Then Continue For ' computed column
            Dim lstType As New List(Of Node)
            While i < lstDef.Count AndAlso lstType.Count = 0 OrElse (i < lstDef.Count AndAlso (lstDef(i).Kind = "(" OrElse lstDef(i).IsOp(".")))
                lstType.Add(lstDef(i)) : i += 1
            End While
            Dim strType As String = TypeText(lstType)
            If strType.StartsWith("dbo.") Then strType = strType.Substring(4)
            Dim strBase As String = strType.Split("("c)(0)
            Dim sb As New StringBuilder(Quote(strCol) & " " & strType)
            Dim blnIdentity As Boolean = False
            While i < lstDef.Count
                Dim n As Node = lstDef(i)
                If n.IsW("IDENTITY") Then
                    blnIdentity = True : i += 1
                    ' The seed and increment of IDENTITY(seed, increment) are skipped, so
                    ' AUTOINCREMENT always starts at 1 and steps by 1, whatever the declaration
                    ' says.
                    If i < lstDef.Count AndAlso lstDef(i).Kind = "(" Then i += 1
                ElseIf n.IsW("NOT") Then
                    sb.Append(" NOT NULL") : i += 2
                ElseIf n.IsW("CONSTRAINT") Then
                    i += 2
                ElseIf n.IsW("DEFAULT") Then
                    i += 1
                    Dim lstExpr As New List(Of Node)
                    While i < lstDef.Count AndAlso Not lstDef(i).IsW("NOT", "NULL", "CONSTRAINT", "PRIMARY", "UNIQUE", "REFERENCES", "CHECK", "IDENTITY", "ROWGUIDCOL", "COLLATE", "FOREIGN")
                        lstExpr.Add(lstDef(i)) : i += 1
                    End While
                    sb.Append(" DEFAULT (" & Expr(lstExpr) & ")")
                ElseIf n.IsW("PRIMARY") Then
                    lstPk = New List(Of String) From {strCol} : i += 2
                ElseIf n.IsW("UNIQUE") Then
                    lstUnique.Add(New List(Of String) From {strCol}) : i += 1
                ElseIf n.IsW("REFERENCES") Then
                    ' REFERENCES and its target table are skipped, so a column-level foreign key
                    ' is not enforced as it is in SQL Server.
                    i += 2
                    If i < lstDef.Count AndAlso lstDef(i).Kind = "(" Then i += 1
                ElseIf n.IsW("COLLATE", "CHECK") Then
                    i += 2
                Else
                    i += 1
                End If
            End While
            If blnIdentity Then
                strIdentity = strCol
                lstDefs.Add(Quote(strCol) & " INTEGER PRIMARY KEY AUTOINCREMENT")
                Continue For
            End If
            Select Case strBase
                Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "uniqueidentifier", "xml" : sb.Append(" COLLATE TSQL")
            End Select
            Select Case strBase
                Case "datetime", "smalldatetime", "date", "datetime2", "uniqueidentifier", "bit", "decimal", "numeric", "money", "smallmoney"
                    lstNorm.Add(Quote(strCol) & " = tsql_norm('" & strType & "', " & Quote(strCol) & ")")
            End Select
            lstDefs.Add(sb.ToString())
        Next
        If lstPk IsNot Nothing Then
            If strIdentity Is Nothing Then
                lstDefs.Add("PRIMARY KEY (" & String.Join(",", lstPk.Select(AddressOf Quote)) & ")")
            ElseIf Not (lstPk.Count = 1 AndAlso lstPk(0).Equals(strIdentity, StringComparison.OrdinalIgnoreCase)) Then
                lstUnique.Add(lstPk)
            End If
        End If
        For Each lstU As List(Of String) In lstUnique
            lstDefs.Add("UNIQUE (" & String.Join(",", lstU.Select(AddressOf Quote)) & ")")
        Next
        Dim strQ As String = Quote(strTable)
        Dim lstOut As New List(Of String) From {"CREATE " & If(blnTemp, "TEMP ", "") & "TABLE " & strQ & " (" & String.Join(", ", lstDefs) & ")"}
        If lstNorm.Count > 0 Then
            Dim strSet As String = "UPDATE " & strQ & " SET " & String.Join(", ", lstNorm) & " WHERE rowid = NEW.rowid; END"
            Dim strTrig As String = "CREATE " & If(blnTemp, "TEMP ", "") & "TRIGGER " & Quote("__norm_i_" & strTable)
            lstOut.Add(strTrig & " AFTER INSERT ON " & strQ & " BEGIN " & strSet)
            lstOut.Add(strTrig.Replace("__norm_i_", "__norm_u_") & " AFTER UPDATE ON " & strQ & " BEGIN " & strSet)
        End If
        Return lstOut
    End Function
End Class
