' Stands in for the SQL Server osql command-line client: runs a script (-i) or a query (-Q) batch by batch
' (batches end at lines holding only GO) through System.Data.SqlClient and prints rows and errors as osql does.
Imports System.Data.SqlClient

Module Program

    Private oWriter As TextWriter = Console.Out

    Function Main(ByVal args() As String) As Integer
        Dim strServer As String = Environment.GetEnvironmentVariable("OSQLSERVER")
        ' Without -d this stub opens master, whereas osql starts in the login's default database.
        Dim strDatabase As String = "master"
        Dim strUser As String = "sa"
        Dim strPassword As String = ""
        Dim strInputFile As String = ""
        Dim strOutputFile As String = ""
        Dim strQuery As String = Nothing
        Dim blnAbortOnError As Boolean = False
        Dim blnError As Boolean = False
        Dim i As Integer = 0

        If String.IsNullOrEmpty(strServer) Then strServer = "127.0.0.1"

        ' Options come as "-Sname" or "-S name"; -E (Windows login) has no equivalent here and uses the SQL login.
        While i < args.Length
            Dim strArg As String = args(i)
            Dim strFlag As String = If(strArg.Length >= 2 AndAlso (strArg(0) = "-"c Or strArg(0) = "/"c), strArg.Substring(1, 1), "")
            Select Case strFlag
                ' -n is accepted and ignored: this stub never numbers input lines or prints
                ' prompts, which osql does unless -n is given.
                Case "E", "n"
                Case "b"
                    blnAbortOnError = True
                Case "S", "U", "P", "d", "i", "o", "Q"
                    Dim strValue As String = strArg.Substring(2)
                    If strValue = "" AndAlso i + 1 < args.Length Then
                        i += 1
                        strValue = args(i)
                    End If
                    Select Case strFlag
                        Case "S" : strServer = strValue
                        Case "U" : strUser = strValue
                        Case "P" : strPassword = strValue
                        Case "d" : strDatabase = strValue
                        Case "i" : strInputFile = strValue
                        Case "o" : strOutputFile = strValue
                        Case "Q" : strQuery = strValue
                    End Select
                Case Else
                    Console.Error.WriteLine("osql: unknown option " & strArg)
                    Console.Error.WriteLine("usage: osql -S server[,port] (-E | -U login -P password) [-d db] (-i inputfile | -Q ""query"") [-o outputfile] [-b] [-n]")
                    Return 1
            End Select
            i += 1
        End While

        If strOutputFile <> "" Then oWriter = New StreamWriter(strOutputFile, False)

        Try
            Dim strScript As String
            If strQuery IsNot Nothing Then
                strScript = strQuery
            ElseIf strInputFile <> "" Then
                strScript = File.ReadAllText(strInputFile)
            Else
                strScript = Console.In.ReadToEnd()
            End If

            Dim strConnect As String = "Server=" & strServer & ";Database=" & strDatabase & ";User Id=" & strUser & ";Password=" & strPassword & ";Pooling=false"
            Using oConnection As New SqlConnection(strConnect)
                AddHandler oConnection.InfoMessage, AddressOf Connection_InfoMessage
                Try
                    oConnection.Open()
                Catch ex As SqlException
                    WriteErrors(ex, strServer)
                    Return 1
                End Try
                For Each strBatch As String In SplitBatches(strScript)
                    If Not RunBatch(oConnection, strBatch, strServer) Then
                        blnError = True
                        If blnAbortOnError Then Exit For
                    End If
                Next
            End Using
        Catch ex As Exception
            oWriter.WriteLine("Msg 0, Level 16, State 1, Server " & strServer & ", Line 0")
            oWriter.WriteLine(ex.Message)
            blnError = True
        Finally
            oWriter.Flush()
            If strOutputFile <> "" Then oWriter.Close()
        End Try

        Return If(blnError And blnAbortOnError, 1, 0)
    End Function

    ''' <summary>Splits a script into batches at lines that hold only GO (any case, optional blanks).</summary>
    Private Function SplitBatches(ByVal strScript As String) As List(Of String)
        Dim lstBatches As New List(Of String)
        Dim sbBatch As New System.Text.StringBuilder
        For Each strLine As String In strScript.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
            If String.Compare(strLine.Trim(), "GO", True) = 0 Then
                If sbBatch.ToString().Trim() <> "" Then lstBatches.Add(sbBatch.ToString())
                sbBatch.Length = 0
            Else
                sbBatch.Append(strLine).Append(vbLf)
            End If
        Next
        If sbBatch.ToString().Trim() <> "" Then lstBatches.Add(sbBatch.ToString())
        Return lstBatches
    End Function

    ''' <summary>Runs one batch, printing each result set and row count; False when the server reported an error.</summary>
    Private Function RunBatch(ByVal oConnection As SqlConnection, ByVal strBatch As String, ByVal strServer As String) As Boolean
        Using oCommand As New SqlCommand(strBatch, oConnection)
            oCommand.CommandTimeout = 0
            AddHandler oCommand.StatementCompleted, AddressOf Command_StatementCompleted
            Try
                Using oReader As SqlDataReader = oCommand.ExecuteReader()
                    Do
                        If oReader.FieldCount > 0 Then WriteResultSet(oReader)
                    Loop While oReader.NextResult()
                End Using
            Catch ex As SqlException
                WriteErrors(ex, strServer)
                Return False
            End Try
        End Using
        Return True
    End Function

    Private Sub WriteResultSet(ByVal oReader As SqlDataReader)
        Dim strNames(oReader.FieldCount - 1) As String
        For i As Integer = 0 To oReader.FieldCount - 1
            strNames(i) = oReader.GetName(i)
        Next
        ' Names and values are joined by single spaces under one dash line as long as the whole
        ' header, unlike osql, which pads each column to its width and underlines each column
        ' separately.
        oWriter.WriteLine(" " & String.Join(" ", strNames))
        oWriter.WriteLine(" " & New String("-"c, Math.Max(1, String.Join(" ", strNames).Length)))
        While oReader.Read()
            Dim strValues(oReader.FieldCount - 1) As String
            For i As Integer = 0 To oReader.FieldCount - 1
                strValues(i) = If(oReader.IsDBNull(i), "NULL", Convert.ToString(oReader.GetValue(i)))
            Next
            oWriter.WriteLine(" " & String.Join(" ", strValues))
        End While
        oWriter.WriteLine()
    End Sub

    Private Sub WriteErrors(ByVal ex As SqlException, ByVal strServer As String)
        For Each oError As SqlError In ex.Errors
            oWriter.WriteLine("Msg " & oError.Number & ", Level " & oError.Class & ", State " & oError.State &
                              ", Server " & If(String.IsNullOrEmpty(oError.Server), strServer, oError.Server) & ", Line " & oError.LineNumber)
            oWriter.WriteLine(oError.Message)
        Next
    End Sub

    Private Sub Command_StatementCompleted(ByVal sender As Object, ByVal e As StatementCompletedEventArgs)
        oWriter.WriteLine("(" & e.RecordCount & If(e.RecordCount = 1, " row affected)", " rows affected)"))
    End Sub

    Private Sub Connection_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        For Each oError As SqlError In e.Errors
            oWriter.WriteLine(oError.Message)
        Next
    End Sub

End Module
