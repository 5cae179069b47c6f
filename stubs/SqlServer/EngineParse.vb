' Stand-in for Microsoft SQL Server: splits a T-SQL batch into statements and control-flow blocks.

Friend Class Stmt
    Public Kind As String          ' first keyword (SELECT, INSERT, ..., EXEC), or BLOCK, IF, WHILE, TRY, PROC
    Public Toks As New List(Of Tok)
    Public Body As New List(Of Stmt)
    Public ElseBody As Stmt
    Public Text As String          ' CREATE/ALTER PROCEDURE: the whole text
End Class

Friend Class StmtParser
    Private Shared ReadOnly s_setStarts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "ELSE", "WHILE", "BEGIN", "END", "EXEC", "EXECUTE",
        "RETURN", "PRINT", "CREATE", "DROP", "ALTER", "USE", "TRUNCATE", "COMMIT", "ROLLBACK", "RAISERROR", "GO", "BREAK",
        "CONTINUE", "GRANT", "DENY", "REVOKE", "WITH", "DBCC", "CHECKPOINT", "OPEN", "CLOSE", "FETCH", "DEALLOCATE", "WAITFOR"}
    Private ReadOnly m_lstToks As List(Of Tok)
    Private ReadOnly m_strSql As String
    Private m_intPos As Integer

    Public Sub New(strSql As String)
        m_strSql = strSql
        m_lstToks = Lex(strSql)
    End Sub

    Public Function ParseAll() As List(Of Stmt)
        Dim lstOut As New List(Of Stmt)
        While m_intPos < m_lstToks.Count
            Dim oStmt As Stmt = ParseOne()
            If oStmt IsNot Nothing Then lstOut.Add(oStmt)
        End While
        Return lstOut
    End Function

    Private Function Peek(Optional k As Integer = 0) As Tok
        Return If(m_intPos + k < m_lstToks.Count, m_lstToks(m_intPos + k), New Tok With {.Kind = TK.Op, .Text = ""})
    End Function

    Private Function Syntax() As SqlError
        Dim t As Tok = Peek()
        Return New SqlError(102, "Incorrect syntax near '" & If(t.Text = "", "end of batch", t.Text) & "'.")
    End Function

    Private Function ParseRequired() As Stmt
        While Peek().IsOp(";") : m_intPos += 1 : End While
        If m_intPos >= m_lstToks.Count OrElse Peek().IsW("END", "ELSE") Then Throw Syntax()
        Dim oStmt As Stmt = ParseOne()
        Return If(oStmt, New Stmt With {.Kind = "BLOCK"})
    End Function

    Private Function ParseBlock(strKind As String) As Stmt
        Dim oBlock As New Stmt With {.Kind = strKind}
        While Not Peek().IsW("END")
            If m_intPos >= m_lstToks.Count Then Throw Syntax()
            Dim oStmt As Stmt = ParseOne()
            If oStmt IsNot Nothing Then oBlock.Body.Add(oStmt)
        End While
        m_intPos += 1
        If Peek().IsW("TRY", "CATCH") Then m_intPos += 1
        Return oBlock
    End Function

    Private Function ParseOne() As Stmt
        Dim t As Tok = Peek()
        If t.IsOp(";") Then m_intPos += 1 : Return Nothing
        Select Case t.U
            ' GO is consumed here as a statement separator, and a count after it is skipped
            ' without repeating anything. SQL Server rejects GO as a syntax error; only client
            ' tools such as sqlcmd treat it as a batch separator, and they run the batch that many
            ' times.
            Case "GO"
                m_intPos += 1
                If Peek().Kind = TK.Num Then m_intPos += 1
                Return Nothing
            Case "BEGIN"
                If Peek(1).IsW("TRAN", "TRANSACTION", "DISTRIBUTED") Then
                    m_intPos += 2
                    If Peek(-1).IsW("DISTRIBUTED") Then m_intPos += 1
                    SkipName()
                    Return New Stmt With {.Kind = "BEGINTRAN"}
                End If
                If Peek(1).IsW("TRY") Then
                    m_intPos += 2
                    Dim oTry As Stmt = ParseBlock("TRY")
                    If Peek().IsW("BEGIN") AndAlso Peek(1).IsW("CATCH") Then
                        m_intPos += 2
                        oTry.ElseBody = ParseBlock("BLOCK")
                    End If
                    Return oTry
                End If
                m_intPos += 1
                Return ParseBlock("BLOCK")
            Case "IF", "WHILE"
                m_intPos += 1
                Dim oIf As New Stmt With {.Kind = t.U}
                oIf.Toks = ReadUntilStatement()
                oIf.Body.Add(ParseRequired())
                If t.U = "IF" Then
                    Dim intSave As Integer = m_intPos
                    While Peek().IsOp(";") : m_intPos += 1 : End While
                    If Peek().IsW("ELSE") Then
                        m_intPos += 1
                        oIf.ElseBody = ParseRequired()
                    Else
                        m_intPos = intSave
                    End If
                End If
                Return oIf
            Case "COMMIT", "ROLLBACK"
                m_intPos += 1
                If Peek().IsW("TRAN", "TRANSACTION", "WORK") Then m_intPos += 1 : SkipName()
                Return New Stmt With {.Kind = t.U}
            Case "BREAK", "CONTINUE"
                m_intPos += 1
                Return New Stmt With {.Kind = t.U}
            Case "CREATE", "ALTER"
                If Peek(1).IsW("PROC", "PROCEDURE") OrElse (Peek(1).IsW("OR") AndAlso Peek(3).IsW("PROC", "PROCEDURE")) Then
                    ' The procedure text runs to the next GO word, or to the end of the batch, and
                    ' nothing requires CREATE PROCEDURE to open the batch. SQL Server raises an
                    ' error unless it is the first statement of its batch.
                    Dim intEnd As Integer = m_lstToks.FindIndex(m_intPos, Function(x) x.IsW("GO"))
                    If intEnd < 0 Then intEnd = m_lstToks.Count
                    Dim oProc As New Stmt With {.Kind = If(t.U = "ALTER" OrElse Peek(1).IsW("OR"), "ALTERPROC", "PROC")}
                    oProc.Text = m_strSql.Substring(t.Pos, m_lstToks(intEnd - 1).EndPos - t.Pos)
                    oProc.Toks = m_lstToks.GetRange(m_intPos, intEnd - m_intPos)
                    m_intPos = intEnd
                    Return oProc
                End If
        End Select
        Dim oStmt As New Stmt With {.Kind = If(t.Kind = TK.Word AndAlso s_setStarts.Contains(t.Text), t.U, "EXEC")}
        If oStmt.Kind = "EXECUTE" Then oStmt.Kind = "EXEC"
        If oStmt.Kind = "END" OrElse oStmt.Kind = "ELSE" Then Throw Syntax()
        oStmt.Toks = ReadStatement()
        Return oStmt
    End Function

    Private Sub SkipName()
        Dim t As Tok = Peek()
        If t.Kind = TK.Var OrElse t.Kind = TK.Quoted OrElse (t.Kind = TK.Word AndAlso Not s_setStarts.Contains(t.Text)) Then m_intPos += 1
    End Sub

    ''' <summary>An IF/WHILE condition: tokens up to the first statement keyword outside brackets.</summary>
    Private Function ReadUntilStatement() As List(Of Tok)
        Dim lstOut As New List(Of Tok)
        Dim intDepth As Integer = 0
        While m_intPos < m_lstToks.Count
            Dim t As Tok = Peek()
            If intDepth = 0 AndAlso t.Kind = TK.Word AndAlso s_setStarts.Contains(t.Text) AndAlso Not t.IsW("END") Then Exit While
            If t.IsOp("(") OrElse t.IsW("CASE") Then intDepth += 1
            If t.IsOp(")") OrElse t.IsW("END") Then intDepth -= 1
            lstOut.Add(t) : m_intPos += 1
        End While
        If lstOut.Count = 0 Then Throw Syntax()
        Return lstOut
    End Function

    Private Function ReadStatement() As List(Of Tok)
        Dim lstOut As New List(Of Tok)
        Dim strFirst As String = Peek().U
        Dim intDepth As Integer = 0
        Dim blnSet As Boolean = False, blnSelect As Boolean = (strFirst = "SELECT"), blnValues As Boolean = False
        lstOut.Add(Peek()) : m_intPos += 1
        While m_intPos < m_lstToks.Count
            Dim t As Tok = Peek()
            If intDepth = 0 Then
                If t.IsOp(";") Then Exit While
                If t.Kind = TK.Word AndAlso s_setStarts.Contains(t.Text) Then
                    Dim blnGo As Boolean = False
                    Select Case t.U
                        Case "SELECT"
                            blnGo = lstOut.Last().IsW("UNION", "ALL", "EXCEPT", "INTERSECT") OrElse
                                ((strFirst = "INSERT" OrElse strFirst = "WITH") AndAlso Not blnSelect AndAlso Not blnValues)
                            blnSelect = True
                        Case "SET" : blnGo = (strFirst = "UPDATE" AndAlso Not blnSet) : blnSet = True
                        Case "EXEC", "EXECUTE" : blnGo = (strFirst = "INSERT" AndAlso Not blnSelect AndAlso Not blnValues) : blnSelect = True
                        Case "WITH" : blnGo = Peek(1).IsOp("(")
                        Case "INSERT", "UPDATE", "DELETE" : blnGo = (strFirst = "WITH" AndAlso Not blnSelect)
                    End Select
                    If Not blnGo Then Exit While
                End If
                If t.IsW("VALUES") Then blnValues = True
            End If
            If t.IsOp("(") OrElse t.IsW("CASE") Then intDepth += 1
            If (t.IsOp(")") OrElse t.IsW("END")) AndAlso intDepth > 0 Then intDepth -= 1
            lstOut.Add(t) : m_intPos += 1
        End While
        Return lstOut
    End Function
End Class
