' Stand-in for Microsoft SQL Server: one client connection speaking TDS 7.4 (prelogin, login, SQL batch, RPC, transactions).
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Globalization

Friend Class TdsConnection
    Private ReadOnly m_objClient As TcpClient
    Private ReadOnly m_objStream As NetworkStream
    Private ReadOnly m_objEngine As SqlEngine
    Private m_objSession As ISqlSession
    Private m_intPacketSize As Integer = 4096
    Private m_strLoginDatabase As String = ""
    Private m_lngTranId As Long
    Private m_lngTranCount As Long

    Public Sub New(objClient As TcpClient, objEngine As SqlEngine)
        m_objClient = objClient
        m_objStream = objClient.GetStream()
        m_objEngine = objEngine
    End Sub

    Public Sub Run()
        Try
            Do
                Dim bytType As Byte, bytStatus As Byte
                Dim abytMsg() As Byte = ReadMessage(bytType, bytStatus)
                If abytMsg Is Nothing Then Exit Do
                Dim objWriter As New TdsWriter()
                Select Case bytType
                    Case &H12 : PreLogin(objWriter)
                    Case &H10
                        If Not Login(abytMsg, objWriter) Then objWriter.Send(m_objStream, 4096) : Exit Do
                        objWriter.Send(m_objStream, 4096) : Continue Do
                    Case &H6 : objWriter.Done(&HFD, &H20, 0, 0)
                    Case &H1, &H3, &HE
                        If m_objSession Is Nothing Then Exit Do
                        If (bytStatus And &H18) <> 0 Then ResetSession((bytStatus And &H8) <> 0)
                        Try
                            If bytType = &H1 Then
                                Batch(abytMsg, objWriter)
                            ElseIf bytType = &H3 Then
                                Rpc(abytMsg, objWriter)
                            Else
                                TransactionRequest(abytMsg, objWriter)
                            End If
                        Catch ex As Exception
                            Console.Error.WriteLine("SqlServer: " & ex.ToString())
                            objWriter = New TdsWriter()
                            objWriter.ErrorToken(50000, ex.Message, 16) : objWriter.Done(&HFD, 2, 0, 0)
                        End Try
                    Case Else
                        objWriter.ErrorToken(50000, "Unsupported TDS packet type " & bytType, 16) : objWriter.Done(&HFD, 2, 0, 0)
                End Select
                objWriter.Send(m_objStream, m_intPacketSize)
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer: " & ex.ToString())
        Finally
            Try
                If m_objSession IsNot Nothing Then m_objSession.Close()
            Catch ex As Exception
                Console.Error.WriteLine("SqlServer: " & ex.Message)
            End Try
            m_objClient.Close()
        End Try
    End Sub

    ''' <summary>Reads packets up to the end-of-message flag; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef bytType As Byte, ByRef bytStatus As Byte) As Byte()
        Dim objMessage As New MemoryStream()
        Dim abytHeader(7) As Byte
        Dim blnFirst As Boolean = True
        Do
            If Not ReadExact(abytHeader, 8) Then Return Nothing
            If blnFirst Then bytType = abytHeader(0) : bytStatus = abytHeader(1) : blnFirst = False
            Dim intLen As Integer = (CInt(abytHeader(2)) << 8 Or abytHeader(3)) - 8
            Dim abytBody(Math.Max(intLen, 0) - 1) As Byte
            If intLen > 0 AndAlso Not ReadExact(abytBody, intLen) Then Return Nothing
            objMessage.Write(abytBody, 0, abytBody.Length)
            If (abytHeader(1) And 1) <> 0 Then Return objMessage.ToArray()
        Loop
    End Function

    Private Function ReadExact(abytBuffer As Byte(), intCount As Integer) As Boolean
        Dim intDone As Integer = 0
        While intDone < intCount
            Dim intRead As Integer = m_objStream.Read(abytBuffer, intDone, intCount - intDone)
            If intRead <= 0 Then Return False
            intDone += intRead
        End While
        Return True
    End Function

    ''' <summary>
    ''' The client's prelogin payload is never read and the reply is fixed, so encryption and MARS
    ''' are always declined, whereas SQL Server reads the client's options and can negotiate TLS and
    ''' MARS.
    ''' </summary>
    Private Sub PreLogin(objWriter As TdsWriter)
        ' VERSION (6 bytes), ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT = 0, MARS = 0
        objWriter.WriteBytes({0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                              11, 0, 8, &H34, 0, 0, 2, 0, 0})
    End Sub

    Private Function Login(abytMsg As Byte(), objWriter As TdsWriter) As Boolean
        Dim intSize As Integer = BitConverter.ToInt32(abytMsg, 8)
        m_intPacketSize = If(intSize < 512 OrElse intSize > 32767, 4096, intSize)
        Dim strDatabase As String = Encoding.Unicode.GetString(abytMsg, BitConverter.ToUInt16(abytMsg, 68), BitConverter.ToUInt16(abytMsg, 70) * 2)
        ' No credentials are checked, because the user name and password in the login record are
        ' never read. Any login succeeds unless the database cannot be opened, whereas SQL Server
        ' rejects bad credentials with error 18456.
        Try
            m_objSession = m_objEngine.OpenSession()
            If strDatabase <> "" Then m_objSession.Database = strDatabase
        Catch ex As Exception
            objWriter.ErrorToken(ErrorNumber(ex, 4060), If(TypeOf ex Is SqlError, ex.Message, "Cannot open database """ & strDatabase & """ requested by the login. The login failed."), 11)
            objWriter.Done(&HFD, 2, 0, 0)
            Return False
        End Try
        m_strLoginDatabase = If(m_objSession.Database, "master")
        objWriter.EnvChange(1, m_strLoginDatabase, "master")
        objWriter.EnvChangeBinary(7, TdsWriter.Collation, {})
        objWriter.EnvChange(2, "us_english", "")
        objWriter.LoginAck()
        objWriter.EnvChange(4, m_intPacketSize.ToString(CultureInfo.InvariantCulture), "4096")
        objWriter.Done(&HFD, 0, 0, 0)
        Return True
    End Function

    ''' <summary>sp_reset_connection from a pooled connection: back to the login's database, open transaction rolled back.</summary>
    Private Sub ResetSession(blnRollback As Boolean)
        ' Only the open transaction and the current database are restored here, whereas SQL
        ' Server's connection reset also drops temporary tables and resets SET options and other
        ' session state.
        Try
            If blnRollback AndAlso m_objSession.InTransaction Then m_objSession.RollbackTransaction() : m_lngTranId = 0
            If Not String.Equals(m_objSession.Database, m_strLoginDatabase, StringComparison.OrdinalIgnoreCase) Then m_objSession.Database = m_strLoginDatabase
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer: reset: " & ex.Message)
        End Try
    End Sub

    Private Shared Function SkipHeaders(abytMsg As Byte()) As Integer
        If abytMsg.Length < 4 Then Return 0
        Dim intTotal As Integer = BitConverter.ToInt32(abytMsg, 0)
        Return If(intTotal >= 4 AndAlso intTotal <= abytMsg.Length, intTotal, 0)
    End Function

    Private Sub Batch(abytMsg As Byte(), objWriter As TdsWriter)
        Dim intPos As Integer = SkipHeaders(abytMsg)
        Dim strSql As String = Encoding.Unicode.GetString(abytMsg, intPos, abytMsg.Length - intPos)
        Dim blnTran As Boolean = m_objSession.InTransaction
        Dim strDatabase As String = m_objSession.Database
        Dim objResult As SqlExecResult = Execute(Function() m_objSession.ExecuteBatch(strSql))
        WriteStateChanges(objWriter, blnTran, strDatabase, objResult, strSql)
        WriteItems(objWriter, objResult.Items, &HFD, False)
    End Sub

    ''' <summary>Runs an engine call; an exception becomes an error item.</summary>
    Private Shared Function Execute(objCall As Func(Of SqlExecResult)) As SqlExecResult
        Try
            Return If(objCall(), New SqlExecResult())
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer: engine: " & ex.ToString())
            Dim objResult As New SqlExecResult()
            objResult.Items.Add(New SqlResultItem With {.ErrorNumber = ErrorNumber(ex, 50000), .ErrorMessage = ex.Message})
            Return objResult
        End Try
    End Function

    ''' <summary>The engine's error number where it gave one.</summary>
    Private Shared Function ErrorNumber(ex As Exception, intDefault As Integer) As Integer
        Return If(TypeOf ex Is SqlError, DirectCast(ex, SqlError).Number, intDefault)
    End Function

    ''' <summary>ENVCHANGE tokens for a USE or a BEGIN/COMMIT/ROLLBACK that the statements ran.</summary>
    Private Sub WriteStateChanges(objWriter As TdsWriter, blnTran As Boolean, strDatabase As String, objResult As SqlExecResult, strSql As String)
        Dim blnNowTran As Boolean = m_objSession.InTransaction
        If blnNowTran AndAlso Not blnTran Then
            BeginTran(objWriter)
        ElseIf blnTran AndAlso Not blnNowTran Then
            ' Commit or rollback is inferred from whether any item carries an error or the SQL
            ' text contains ROLLBACK, whereas SQL Server reports the transaction's actual outcome.
            Dim blnRollback As Boolean = objResult.Items.Any(Function(i) i.ErrorNumber <> 0 OrElse Not String.IsNullOrEmpty(i.ErrorMessage)) OrElse
                (strSql IsNot Nothing AndAlso strSql.IndexOf("ROLLBACK", StringComparison.OrdinalIgnoreCase) >= 0)
            EndTran(objWriter, If(blnRollback, CByte(10), CByte(9)))
        End If
        Dim strNow As String = If(m_objSession.Database, "")
        If Not String.Equals(strNow, strDatabase, StringComparison.Ordinal) Then objWriter.EnvChange(1, strNow, If(strDatabase, ""))
    End Sub

    Private Sub BeginTran(objWriter As TdsWriter)
        ' Transaction descriptors come from a per-connection counter starting at 1, whereas SQL
        ' Server issues its own descriptor values.
        m_lngTranCount += 1
        m_lngTranId = m_lngTranCount
        objWriter.EnvChangeBinary(8, BitConverter.GetBytes(m_lngTranId), {})
    End Sub

    Private Sub EndTran(objWriter As TdsWriter, bytType As Byte)
        objWriter.EnvChangeBinary(bytType, {}, BitConverter.GetBytes(m_lngTranId))
        m_lngTranId = 0
    End Sub

    ''' <summary>Result sets, row counts and errors; returns True when an error was among them.</summary>
    Private Shared Function WriteItems(objWriter As TdsWriter, colItems As List(Of SqlResultItem), bytDone As Byte, blnMoreAfter As Boolean) As Boolean
        Dim blnError As Boolean = False
        If colItems.Count = 0 AndAlso bytDone = &HFD Then objWriter.Done(&HFD, 0, 0, 0)
        For intIndex As Integer = 0 To colItems.Count - 1
            Dim oItem As SqlResultItem = colItems(intIndex)
            Dim intMore As Integer = If(intIndex < colItems.Count - 1 OrElse blnMoreAfter, 1, 0)
            If oItem.ErrorNumber <> 0 OrElse Not String.IsNullOrEmpty(oItem.ErrorMessage) Then
                blnError = True
                objWriter.ErrorToken(If(oItem.ErrorNumber = 0, 50000, oItem.ErrorNumber), oItem.ErrorMessage, 16)
                objWriter.Done(bytDone, intMore Or 2, 0, 0)
            ElseIf oItem.Columns IsNot Nothing AndAlso oItem.Columns.Count > 0 Then
                Dim colRows As List(Of Object()) = If(oItem.Rows, New List(Of Object()))
                Dim colCols As New List(Of TdsCol)
                For intCol As Integer = 0 To oItem.Columns.Count - 1
                    Dim oColumn As SqlColumn = oItem.Columns(intCol)
                    Dim intThis As Integer = intCol
                    Dim oCol As TdsCol = TdsCol.Create(oColumn.Name, oColumn.SqlType, oColumn.Size, oColumn.Precision, oColumn.Scale,
                        colRows.Select(Function(r) If(r IsNot Nothing AndAlso intThis < r.Length, r(intThis), Nothing)))
                    oCol.blnNullable = oColumn.Nullable
                    colCols.Add(oCol)
                Next
                objWriter.ColMetadata(colCols)
                For Each aoRow In colRows
                    objWriter.Row(colCols, aoRow)
                Next
                objWriter.Done(bytDone, intMore Or &H10, &HC1, If(oItem.RowCount >= 0, oItem.RowCount, colRows.Count))
            Else
                objWriter.Done(bytDone, intMore Or If(oItem.RowCount >= 0, &H10, 0), &HC5, Math.Max(oItem.RowCount, 0))
            End If
        Next
        Return blnError
    End Function

    Private Sub Rpc(abytMsg As Byte(), objWriter As TdsWriter)
        Dim objReader As New TdsReader(abytMsg, SkipHeaders(abytMsg))
        Dim colCalls As New List(Of KeyValuePair(Of String, List(Of SqlParam)))
        While Not objReader.AtEnd
            Dim intNameLen As Integer = objReader.ReadUShort()
            Dim strProc As String
            If intNameLen = &HFFFF Then
                Dim intProcId As Integer = objReader.ReadUShort()
                ' Only procedure id 10 (sp_executesql) is accepted, whereas SQL Server also takes
                ' the other well-known ids, such as sp_prepare, sp_execute and the cursor
                ' procedures.
                If intProcId <> 10 Then Throw New NotSupportedException("RPC procedure id " & intProcId & " is not supported")
                strProc = "sp_executesql"
            Else
                strProc = objReader.ReadUnicode(intNameLen)
            End If
            ' Flags such as WithRecompile and NoMetaData are read and discarded, whereas SQL
            ' Server honours them.
            objReader.ReadUShort() ' option flags
            Dim colParams As New List(Of SqlParam)
            While Not objReader.AtEnd
                Dim bytNext As Byte = objReader.PeekByte()
                If bytNext = &H80 OrElse bytNext = &HFF OrElse bytNext = &HFE Then objReader.ReadByte() : Exit While
                colParams.Add(objReader.ReadParam())
            End While
            colCalls.Add(New KeyValuePair(Of String, List(Of SqlParam))(strProc, colParams))
        End While
        For intCall As Integer = 0 To colCalls.Count - 1
            Dim strProc As String = colCalls(intCall).Key
            Dim colParams As List(Of SqlParam) = colCalls(intCall).Value
            Dim blnTran As Boolean = m_objSession.InTransaction
            Dim strDatabase As String = m_objSession.Database
            Dim objResult As SqlExecResult = Execute(Function() m_objSession.ExecuteRpc(strProc, colParams))
            Dim strSql As String = If(colParams.Count > 0 AndAlso strProc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase), TryCast(colParams(0).Value, String), Nothing)
            WriteStateChanges(objWriter, blnTran, strDatabase, objResult, strSql)
            Dim blnError As Boolean = WriteItems(objWriter, objResult.Items, &HFF, True)
            objWriter.ReturnStatus(If(objResult.ReturnStatus, 0))
            For intParam As Integer = 0 To colParams.Count - 1
                Dim oParam As SqlParam = colParams(intParam)
                If Not oParam.IsOutput Then Continue For
                Dim oValue As Object = oParam.Value
                If oParam.Name <> "" AndAlso objResult.OutputValues.ContainsKey(oParam.Name) Then oValue = objResult.OutputValues(oParam.Name)
                objWriter.ReturnValue(intParam, TdsCol.Create(oParam.Name, oParam.SqlType, oParam.Size, oParam.Precision, oParam.Scale, {oValue}), oValue)
            Next
            objWriter.Done(&HFE, If(intCall < colCalls.Count - 1, 1, 0) Or If(blnError, 2, 0), 0, 0)
        Next
    End Sub

    Private Sub TransactionRequest(abytMsg As Byte(), objWriter As TdsWriter)
        Dim objReader As New TdsReader(abytMsg, SkipHeaders(abytMsg))
        Dim intRequest As Integer = objReader.ReadUShort()
        Try
            Select Case intRequest
                Case 5 ' TM_BEGIN_XACT
                    ' The isolation level and transaction name sent with TM_BEGIN_XACT are never
                    ' read, whereas SQL Server applies that isolation level to the new
                    ' transaction.
                    m_objSession.BeginTransaction()
                    BeginTran(objWriter)
                Case 7, 8 ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                    objReader.ReadUnicode(objReader.ReadByte())
                    Dim bytFlags As Byte = If(objReader.AtEnd, CByte(0), objReader.ReadByte())
                    If intRequest = 7 Then
                        m_objSession.CommitTransaction()
                        EndTran(objWriter, 9)
                    Else
                        If m_objSession.InTransaction Then m_objSession.RollbackTransaction()
                        EndTran(objWriter, 10)
                    End If
                    If (bytFlags And 1) <> 0 Then m_objSession.BeginTransaction() : BeginTran(objWriter)
                Case Else
                    Throw New NotSupportedException("Distributed transactions and savepoints are not supported (transaction manager request " & intRequest & ")")
            End Select
            objWriter.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            objWriter.ErrorToken(ErrorNumber(ex, If(intRequest = 7, 3902, 50000)), ex.Message, 16)
            objWriter.Done(&HFD, 2, 0, 0)
        End Try
    End Sub
End Class

''' <summary>Reads RPC parameters (name, status, TYPE_INFO, value) from a request.</summary>
Friend Class TdsReader
    Private ReadOnly m_abytData As Byte()
    Private m_intPos As Integer

    Public Sub New(abytData As Byte(), intPos As Integer)
        m_abytData = abytData
        m_intPos = intPos
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return m_intPos >= m_abytData.Length
        End Get
    End Property
    Public Function PeekByte() As Byte
        Return m_abytData(m_intPos)
    End Function
    Public Function ReadByte() As Byte
        m_intPos += 1
        Return m_abytData(m_intPos - 1)
    End Function
    Public Function ReadBytes(intCount As Integer) As Byte()
        Dim abytResult(intCount - 1) As Byte
        Array.Copy(m_abytData, m_intPos, abytResult, 0, intCount)
        m_intPos += intCount
        Return abytResult
    End Function
    Public Function ReadUShort() As Integer
        m_intPos += 2
        Return BitConverter.ToUInt16(m_abytData, m_intPos - 2)
    End Function
    Public Function ReadInt() As Integer
        m_intPos += 4
        Return BitConverter.ToInt32(m_abytData, m_intPos - 4)
    End Function
    Public Function ReadLong() As Long
        m_intPos += 8
        Return BitConverter.ToInt64(m_abytData, m_intPos - 8)
    End Function
    Public Function ReadUnicode(intChars As Integer) As String
        Return Encoding.Unicode.GetString(ReadBytes(intChars * 2))
    End Function

    Private Function ReadPlp() As Byte()
        If ReadLong() = -1 Then Return Nothing
        Dim objData As New MemoryStream()
        Do
            Dim intChunk As Integer = ReadInt()
            If intChunk = 0 Then Exit Do
            objData.Write(m_abytData, m_intPos, intChunk)
            m_intPos += intChunk
        Loop
        Return objData.ToArray()
    End Function

    Public Function ReadParam() As SqlParam
        Dim oParam As New SqlParam()
        oParam.Name = ReadUnicode(ReadByte())
        ' Only the by-reference bit of the status byte is used and the default-value flag is
        ' ignored, whereas SQL Server then uses the procedure's default for that parameter.
        oParam.IsOutput = (ReadByte() And 1) <> 0
        Dim bytType As Byte = ReadByte()
        Dim intLen As Integer
        Dim abytValue() As Byte = Nothing
        Select Case bytType
            Case &H1F : oParam.SqlType = "nvarchar" : oParam.Size = 1 ' NULL type
            Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3C, &H7A, &H3D, &H3A ' fixed-length types
                intLen = If(bytType = &H30 OrElse bytType = &H32, 1, If(bytType = &H34, 2, If(bytType = &H7F OrElse bytType = &H3E OrElse bytType = &H3C OrElse bytType = &H3D, 8, 4)))
                abytValue = ReadBytes(intLen)
                bytType = If(bytType = &H30 OrElse bytType = &H34 OrElse bytType = &H38 OrElse bytType = &H7F, CByte(&H26),
                          If(bytType = &H32, CByte(&H68), If(bytType = &H3B OrElse bytType = &H3E, CByte(&H6D), If(bytType = &H3C OrElse bytType = &H7A, CByte(&H6E), CByte(&H6F)))))
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                intLen = ReadByte()
                Dim intValueLen As Integer = ReadByte()
                If intValueLen > 0 Then abytValue = ReadBytes(intValueLen)
            Case &H6A, &H6C, &H37, &H3F ' decimal, numeric
                intLen = ReadByte() : oParam.Precision = ReadByte() : oParam.Scale = ReadByte()
                Dim intValueLen As Integer = ReadByte()
                If intValueLen > 0 Then abytValue = ReadBytes(intValueLen)
            Case &H28, &H29, &H2A, &H2B ' date, time, datetime2, datetimeoffset
                If bytType <> &H28 Then oParam.Scale = ReadByte()
                Dim intValueLen As Integer = ReadByte()
                If intValueLen > 0 Then abytValue = ReadBytes(intValueLen)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                intLen = ReadUShort()
                ' The five collation bytes are skipped, so char and varchar values are later
                ' decoded with one fixed encoding, whereas SQL Server uses the code page of the
                ' collation the client sent.
                If bytType <> &HA5 AndAlso bytType <> &HAD Then ReadBytes(5)
                If intLen = &HFFFF Then
                    abytValue = ReadPlp()
                Else
                    Dim intValueLen As Integer = ReadUShort()
                    If intValueLen <> &HFFFF Then abytValue = ReadBytes(intValueLen)
                End If
            Case &H23, &H63, &H22
                intLen = ReadInt()
                If bytType <> &H22 Then ReadBytes(5)
                Dim intValueLen As Integer = ReadInt()
                If intValueLen <> -1 Then abytValue = ReadBytes(intValueLen)
            Case &HF1 ' xml
                ' The schema information is read and dropped, and the value is then typed as
                ' ntext, whereas SQL Server keeps it as xml and can validate it against the named
                ' schema collection.
                If ReadByte() <> 0 Then ReadUnicode(ReadByte()) : ReadUnicode(ReadByte()) : ReadUnicode(ReadUShort())
                abytValue = ReadPlp()
                oParam.SqlType = "ntext" : oParam.Size = -1
                If abytValue IsNot Nothing Then oParam.Value = Encoding.Unicode.GetString(abytValue)
                Return oParam
            Case Else
                ' Types such as sql_variant, user-defined types and table-valued parameters end
                ' here with an error, whereas SQL Server accepts them.
                Throw New NotSupportedException("Parameter type 0x" & bytType.ToString("X2") & " is not supported")
        End Select
        oParam.SqlType = TypeName(bytType, intLen)
        Select Case bytType
            Case &HE7, &HEF : oParam.Size = If(intLen = &HFFFF, -1, intLen \ 2)
            Case &HA7, &HAF, &HA5, &HAD : oParam.Size = If(intLen = &HFFFF, -1, intLen)
            Case &H23, &H63, &H22 : oParam.Size = -1
            Case Else : oParam.Size = intLen
        End Select
        If abytValue IsNot Nothing Then oParam.Value = DecodeValue(bytType, abytValue, oParam.Scale)
        Return oParam
    End Function

    Private Shared Function TypeName(bytType As Byte, intLen As Integer) As String
        Select Case bytType
            Case &H26 : Return If(intLen = 1, "tinyint", If(intLen = 2, "smallint", If(intLen = 8, "bigint", "int")))
            Case &H68 : Return "bit"
            Case &H6D : Return If(intLen = 4, "real", "float")
            Case &H6E : Return If(intLen = 4, "smallmoney", "money")
            Case &H6F : Return If(intLen = 4, "smalldatetime", "datetime")
            Case &H24 : Return "uniqueidentifier"
            Case &H6A, &H37, &H6C, &H3F : Return "decimal"
            Case &H28 : Return "date"
            Case &H29 : Return "time"
            Case &H2A : Return "datetime2"
            Case &H2B : Return "datetimeoffset"
            Case &HA7 : Return "varchar"
            Case &HAF : Return "char"
            Case &HE7 : Return "nvarchar"
            Case &HEF : Return "nchar"
            Case &HA5 : Return "varbinary"
            Case &HAD : Return "binary"
            Case &H23 : Return "text"
            Case &H63 : Return "ntext"
            Case Else : Return "image"
        End Select
    End Function

    Private Shared Function DecodeValue(bytType As Byte, abytValue As Byte(), bytScale As Byte) As Object
        Select Case bytType
            Case &H26
                Select Case abytValue.Length
                    Case 1 : Return abytValue(0)
                    Case 2 : Return BitConverter.ToInt16(abytValue, 0)
                    Case 4 : Return BitConverter.ToInt32(abytValue, 0)
                    Case Else : Return BitConverter.ToInt64(abytValue, 0)
                End Select
            Case &H68 : Return abytValue(0) <> 0
            Case &H6D : Return If(abytValue.Length = 4, CObj(BitConverter.ToSingle(abytValue, 0)), CObj(BitConverter.ToDouble(abytValue, 0)))
            Case &H6E
                If abytValue.Length = 4 Then Return BitConverter.ToInt32(abytValue, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(abytValue, 0)) << 32) Or BitConverter.ToUInt32(abytValue, 4)) / 10000D
            Case &H6F
                Dim datBase As New DateTime(1900, 1, 1)
                If abytValue.Length = 4 Then Return datBase.AddDays(BitConverter.ToUInt16(abytValue, 0)).AddMinutes(BitConverter.ToUInt16(abytValue, 2))
                Return datBase.AddDays(BitConverter.ToInt32(abytValue, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(abytValue, 4) * 100000.0 / 3.0)))
            Case &H24 : Return New Guid(abytValue)
            Case &H6A, &H6C, &H37, &H3F
                Dim abytMagnitude(abytValue.Length - 1) As Byte ' trailing 0 keeps it unsigned
                Array.Copy(abytValue, 1, abytMagnitude, 0, abytValue.Length - 1)
                Dim strDigits As String = New BigInteger(abytMagnitude).ToString(CultureInfo.InvariantCulture).PadLeft(bytScale + 1, "0"c)
                If bytScale > 0 Then strDigits = strDigits.Insert(strDigits.Length - bytScale, ".")
                Return Decimal.Parse(If(abytValue(0) = 0, "-", "") & strDigits, NumberStyles.Number, CultureInfo.InvariantCulture)
            Case &H28, &H29, &H2A, &H2B
                Dim intTimeLen As Integer = If(bytType = &H28, 0, If(bytScale <= 2, 3, If(bytScale <= 4, 4, 5)))
                Dim lngTime As Long = 0
                For intIndex As Integer = intTimeLen - 1 To 0 Step -1
                    lngTime = (lngTime << 8) Or abytValue(intIndex)
                Next
                Dim objTime As New TimeSpan(lngTime * CLng(Math.Pow(10, 7 - bytScale)))
                If bytType = &H29 Then Return objTime
                Dim intDays As Integer = abytValue(intTimeLen) Or (CInt(abytValue(intTimeLen + 1)) << 8) Or (CInt(abytValue(intTimeLen + 2)) << 16)
                Dim datValue As DateTime = New DateTime(intDays * TimeSpan.TicksPerDay) + If(bytType = &H28, TimeSpan.Zero, objTime)
                If bytType <> &H2B Then Return datValue
                Dim intOffset As Integer = BitConverter.ToInt16(abytValue, intTimeLen + 3)
                Return New DateTimeOffset(datValue, TimeSpan.Zero).ToOffset(TimeSpan.FromMinutes(intOffset))
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(abytValue)
            Case &HA7, &HAF, &H23 : Return TdsWriter.Ansi.GetString(abytValue)
            Case Else : Return abytValue
        End Select
    End Function
End Class
