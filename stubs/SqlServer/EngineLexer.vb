' Stand-in for Microsoft SQL Server: T-SQL tokens and the bracket/CASE tree the engine translates.
Imports System.Text

Friend Enum TK
    Word
    Quoted
    Str
    Num
    Var
    Op
End Enum

Friend Class Tok
    Public Kind As TK
    Public Text As String
    Public Pos As Integer
    Public EndPos As Integer
    Public ReadOnly Property U As String
        Get
            Return If(Kind = TK.Word, Text.ToUpperInvariant(), "")
        End Get
    End Property
    Public Function IsW(ParamArray arrWords() As String) As Boolean
        Return Kind = TK.Word AndAlso Array.IndexOf(arrWords, U) >= 0
    End Function
    Public Function IsOp(strOp As String) As Boolean
        Return Kind = TK.Op AndAlso Text = strOp
    End Function
End Class

''' <summary>A token, or a group: "(" ... ")" (Kind "(") or CASE ... END (Kind "CASE").</summary>
Friend Class Node
    Public T As Tok
    Public Kind As String = ""
    Public Kids As List(Of Node)
    Public Function IsW(ParamArray arrWords() As String) As Boolean
        Return T IsNot Nothing AndAlso T.IsW(arrWords)
    End Function
    Public Function IsOp(strOp As String) As Boolean
        Return T IsNot Nothing AndAlso T.IsOp(strOp)
    End Function
End Class

Friend Module EngineLexer

    Public Function Lex(strSql As String) As List(Of Tok)
        Dim lstToks As New List(Of Tok)
        Dim i As Integer = 0, n As Integer = strSql.Length
        While i < n
            Dim c As Char = strSql(i)
            Dim intStart As Integer = i
            If Char.IsWhiteSpace(c) Then
                i += 1 : Continue While
            End If
            If c = "-"c AndAlso i + 1 < n AndAlso strSql(i + 1) = "-"c Then
                While i < n AndAlso strSql(i) <> vbLf : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso strSql(i + 1) = "*"c Then
                ' An unclosed block comment silently takes the rest of the batch here, whereas SQL
                ' Server reports a missing end comment mark.
                Dim intDepth As Integer = 0
                Do
                    If i + 1 < n AndAlso strSql(i) = "/"c AndAlso strSql(i + 1) = "*"c Then
                        intDepth += 1 : i += 2
                    ElseIf i + 1 < n AndAlso strSql(i) = "*"c AndAlso strSql(i + 1) = "/"c Then
                        intDepth -= 1 : i += 2
                    Else
                        i += 1
                    End If
                Loop While intDepth > 0 AndAlso i < n
                Continue While
            End If
            Dim oTok As New Tok With {.Pos = intStart}
            ' The N prefix is dropped, so N'x' and 'x' give the same token, whereas SQL Server
            ' types the first as nvarchar and the second as varchar.
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso strSql(i + 1) = "'"c Then i += 1 : c = "'"c
            If c = "'"c Then
                Dim sb As New StringBuilder
                i += 1
                While i < n
                    If strSql(i) = "'"c Then
                        If i + 1 < n AndAlso strSql(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2 : Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(strSql(i)) : i += 1
                End While
                ' A string with no closing quote runs to the end of the batch without error here,
                ' while SQL Server rejects it as an unclosed quotation mark.
                i += 1
                oTok.Kind = TK.Str : oTok.Text = sb.ToString()
            ElseIf c = "["c OrElse c = """"c Then
                Dim chClose As Char = If(c = "["c, "]"c, """"c)
                Dim sb As New StringBuilder
                i += 1
                While i < n
                    If strSql(i) = chClose Then
                        If i + 1 < n AndAlso strSql(i + 1) = chClose Then
                            sb.Append(chClose) : i += 2 : Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(strSql(i)) : i += 1
                End While
                i += 1
                oTok.Kind = TK.Quoted : oTok.Text = sb.ToString()
            ElseIf c = "0"c AndAlso i + 1 < n AndAlso (strSql(i + 1) = "x"c OrElse strSql(i + 1) = "X"c) Then
                i += 2
                While i < n AndAlso Uri.IsHexDigit(strSql(i)) : i += 1 : End While
                Dim strHex As String = strSql.Substring(intStart + 2, i - intStart - 2)
                If strHex.Length Mod 2 = 1 Then strHex = "0" & strHex
                oTok.Kind = TK.Num : oTok.Text = "X'" & strHex & "'"
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(strSql(i + 1))) Then
                While i < n AndAlso (Char.IsDigit(strSql(i)) OrElse strSql(i) = "."c) : i += 1 : End While
                If i < n AndAlso (strSql(i) = "e"c OrElse strSql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(strSql(i + 1)) OrElse strSql(i + 1) = "-"c OrElse strSql(i + 1) = "+"c) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(strSql(i)) : i += 1 : End While
                End If
                oTok.Kind = TK.Num : oTok.Text = strSql.Substring(intStart, i - intStart)
            ElseIf c = "@"c OrElse c = "#"c OrElse Char.IsLetter(c) OrElse c = "_"c Then
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(strSql(i)) OrElse strSql(i) = "_"c OrElse strSql(i) = "@"c OrElse strSql(i) = "#"c OrElse strSql(i) = "$"c) : i += 1 : End While
                oTok.Text = strSql.Substring(intStart, i - intStart)
                oTok.Kind = If(c = "@"c, TK.Var, If(c = "#"c, TK.Quoted, TK.Word))
            Else
                Dim str2 As String = If(i + 1 < n, strSql.Substring(i, 2), "")
                ' The compound operators %=, &=, |= and ^= are not in this list, so each comes out
                ' as two tokens, unlike in SQL Server, which accepts them.
                If Array.IndexOf(New String() {"<>", "!=", "<=", ">=", "!<", "!>", "+=", "-=", "*=", "/="}, str2) >= 0 Then
                    oTok.Text = str2 : i += 2
                Else
                    oTok.Text = c.ToString() : i += 1
                End If
                oTok.Kind = TK.Op
            End If
            oTok.EndPos = i
            lstToks.Add(oTok)
        End While
        Return lstToks
    End Function

    ''' <summary>Groups tokens [intFrom, intTo) into parentheses and CASE ... END nodes.</summary>
    Public Function Tree(lstToks As List(Of Tok), Optional intFrom As Integer = 0, Optional intTo As Integer = -1) As List(Of Node)
        If intTo < 0 Then intTo = lstToks.Count
        Dim stkGroups As New Stack(Of Node)
        Dim oRoot As New Node With {.Kind = "root", .Kids = New List(Of Node)}
        Dim oCur As Node = oRoot
        For i As Integer = intFrom To intTo - 1
            Dim t As Tok = lstToks(i)
            If t.IsOp("(") OrElse t.IsW("CASE") Then
                Dim oGroup As New Node With {.Kind = If(t.Kind = TK.Op, "(", "CASE"), .Kids = New List(Of Node)}
                oCur.Kids.Add(oGroup)
                stkGroups.Push(oCur) : oCur = oGroup
            ElseIf (t.IsOp(")") AndAlso oCur.Kind = "(") OrElse (t.IsW("END") AndAlso oCur.Kind = "CASE") Then
                oCur = stkGroups.Pop()
            Else
                oCur.Kids.Add(New Node With {.T = t})
            End If
        Next
        Return oRoot.Kids
    End Function

    ''' <summary>Splits nodes at top-level commas.</summary>
    Public Function SplitCommas(lstNodes As List(Of Node)) As List(Of List(Of Node))
        Dim lstOut As New List(Of List(Of Node)) From {New List(Of Node)}
        For Each n As Node In lstNodes
            If n.IsOp(",") Then lstOut.Add(New List(Of Node)) Else lstOut(lstOut.Count - 1).Add(n)
        Next
        Return lstOut
    End Function

    ''' <summary>The T-SQL text of a node list (for type names and messages).</summary>
    Public Function NodeText(lstNodes As List(Of Node)) As String
        Dim sb As New StringBuilder
        For Each n As Node In lstNodes
            If sb.Length > 0 Then sb.Append(" ")
            If n.T IsNot Nothing Then
                sb.Append(If(n.T.Kind = TK.Str, "'" & n.T.Text.Replace("'", "''") & "'", n.T.Text))
            ElseIf n.Kind = "(" Then
                sb.Append("(" & NodeText(n.Kids) & ")")
            Else
                sb.Append("CASE " & NodeText(n.Kids) & " END")
            End If
        Next
        Return sb.ToString()
    End Function
End Module
