' Stand-in for Microsoft SQL Server: TDS token writer (result sets, return values, errors, DONE) and value encoding.
Imports System.IO
Imports System.Numerics
Imports System.Text
Imports System.Globalization

''' <summary>How one column or return value goes on the wire: its TDS type and TYPE_INFO.</summary>
Friend Class TdsCol
    Public strName As String = ""
    Public bytType As Byte
    Public intMaxLen As Integer     ' TYPE_INFO length: bytes, &HFFFF for PLP
    Public bytPrec As Byte
    Public bytScale As Byte
    Public blnNullable As Boolean = True

    Public ReadOnly Property IsPlp As Boolean
        Get
            Return intMaxLen = &HFFFF AndAlso (bytType = &HA7 OrElse bytType = &HE7 OrElse bytType = &HA5)
        End Get
    End Property
    Public ReadOnly Property IsLong As Boolean ' text, ntext, image
        Get
            Return bytType = &H23 OrElse bytType = &H63 OrElse bytType = &H22
        End Get
    End Property
    Public ReadOnly Property IsChar As Boolean
        Get
            Return bytType = &HA7 OrElse bytType = &HAF OrElse bytType = &HE7 OrElse bytType = &HEF OrElse bytType = &H23 OrElse bytType = &H63
        End Get
    End Property
    Public ReadOnly Property IsUnicode As Boolean
        Get
            Return bytType = &HE7 OrElse bytType = &HEF OrElse bytType = &H63
        End Get
    End Property
    Public ReadOnly Property IsBinary As Boolean
        Get
            Return bytType = &HA5 OrElse bytType = &HAD OrElse bytType = &H22
        End Get
    End Property

    ''' <summary>Chooses the wire type for a contract type name; values (may be Nothing) widen lengths and precision.</summary>
    Public Shared Function Create(strName As String, strType As String, intSize As Integer, bytPrec As Byte, bytScale As Byte, colValues As IEnumerable(Of Object)) As TdsCol
        Dim oCol As New TdsCol With {.strName = If(strName, "")}
        Dim intChars As Integer = If(intSize = 0, 1, intSize)
        Select Case If(strType, "nvarchar").ToLowerInvariant()
            Case "int" : oCol.bytType = &H26 : oCol.intMaxLen = 4
            Case "bigint" : oCol.bytType = &H26 : oCol.intMaxLen = 8
            Case "smallint" : oCol.bytType = &H26 : oCol.intMaxLen = 2
            Case "tinyint" : oCol.bytType = &H26 : oCol.intMaxLen = 1
            Case "bit" : oCol.bytType = &H68 : oCol.intMaxLen = 1
            Case "float" : oCol.bytType = &H6D : oCol.intMaxLen = 8
            Case "real" : oCol.bytType = &H6D : oCol.intMaxLen = 4
            Case "money" : oCol.bytType = &H6E : oCol.intMaxLen = 8
            Case "smallmoney" : oCol.bytType = &H6E : oCol.intMaxLen = 4
            Case "datetime" : oCol.bytType = &H6F : oCol.intMaxLen = 8
            Case "smalldatetime" : oCol.bytType = &H6F : oCol.intMaxLen = 4
            Case "date" : oCol.bytType = &H28
            Case "datetime2" : oCol.bytType = &H2A : oCol.bytScale = If(bytScale > 7, CByte(7), bytScale)
            Case "uniqueidentifier" : oCol.bytType = &H24 : oCol.intMaxLen = 16
            Case "decimal", "numeric"
                oCol.bytType = &H6A
                oCol.bytScale = Math.Min(bytScale, CByte(38))
                oCol.bytPrec = Math.Max(If(bytPrec = 0, CByte(18), bytPrec), oCol.bytScale)
            Case "char" : oCol.bytType = &HAF : oCol.intMaxLen = intChars
            Case "varchar" : oCol.bytType = &HA7 : oCol.intMaxLen = intChars
            Case "nchar" : oCol.bytType = &HEF : oCol.intMaxLen = intChars * 2
            Case "binary" : oCol.bytType = &HAD : oCol.intMaxLen = intChars
            Case "varbinary", "timestamp", "rowversion" : oCol.bytType = &HA5 : oCol.intMaxLen = intChars
            Case "text" : oCol.bytType = &H23 : oCol.intMaxLen = Integer.MaxValue
            Case "ntext" : oCol.bytType = &H63 : oCol.intMaxLen = Integer.MaxValue - 1
            Case "image" : oCol.bytType = &H22 : oCol.intMaxLen = Integer.MaxValue
            ' Any other type name, including xml and sql_variant, goes out as nvarchar in this
            ' stub, whereas SQL Server sends xml and sql_variant columns with their own TDS types.
            Case Else : oCol.bytType = &HE7 : oCol.intMaxLen = intChars * 2 ' nvarchar, xml, sql_variant ...
        End Select
        If oCol.IsChar OrElse oCol.IsBinary Then
            If Not oCol.IsLong AndAlso (intSize < 0 OrElse oCol.intMaxLen > 8000) Then oCol.intMaxLen = &HFFFF
            If colValues IsNot Nothing AndAlso Not oCol.IsLong AndAlso oCol.intMaxLen <> &HFFFF Then
                For Each oValue In colValues
                    If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Continue For
                    Dim intLen As Integer = oCol.GetBytes(oValue).Length
                    If intLen > 8000 Then oCol.intMaxLen = &HFFFF : Exit For
                    If intLen > oCol.intMaxLen Then oCol.intMaxLen = intLen
                Next
            End If
            If oCol.intMaxLen = &HFFFF Then ' only the var types carry max
                If oCol.bytType = &HAF Then oCol.bytType = &HA7
                If oCol.bytType = &HEF Then oCol.bytType = &HE7
                If oCol.bytType = &HAD Then oCol.bytType = &HA5
            End If
        ElseIf oCol.bytType = &H6A AndAlso colValues IsNot Nothing Then
            For Each oValue In colValues
                If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Continue For
                Dim intDigits As Integer = BigInteger.Abs(oCol.ScaledDecimal(oValue)).ToString().Length
                If intDigits > oCol.bytPrec Then oCol.bytPrec = CByte(Math.Min(38, intDigits))
            Next
        End If
        Return oCol
    End Function

    Public ReadOnly Property DecimalLen As Integer
        Get
            Return If(bytPrec <= 9, 5, If(bytPrec <= 19, 9, If(bytPrec <= 28, 13, 17)))
        End Get
    End Property

    ''' <summary>The value as an integer of bytScale decimal places.</summary>
    Public Function ScaledDecimal(oValue As Object) As BigInteger
        Dim decValue As Decimal = Math.Round(Convert.ToDecimal(oValue, CultureInfo.InvariantCulture), Math.Min(CInt(bytScale), 28), MidpointRounding.AwayFromZero)
        Dim aintBits() As Integer = Decimal.GetBits(decValue)
        Dim intScale As Integer = (aintBits(3) >> 16) And &HFF
        Dim objValue As BigInteger = (New BigInteger(CUInt(aintBits(2) And &HFFFFFFFFL)) << 64) + (New BigInteger(CUInt(aintBits(1) And &HFFFFFFFFL)) << 32) + New BigInteger(CUInt(aintBits(0) And &HFFFFFFFFL))
        If intScale < bytScale Then objValue *= BigInteger.Pow(10, bytScale - intScale)
        If intScale > bytScale Then objValue /= BigInteger.Pow(10, intScale - bytScale)
        Return If(decValue < 0, -objValue, objValue)
    End Function

    ''' <summary>The bytes of a character or binary value in this column's encoding.</summary>
    Public Function GetBytes(oValue As Object) As Byte()
        If IsBinary Then
            If TypeOf oValue Is Byte() Then Return DirectCast(oValue, Byte())
            If TypeOf oValue Is Guid Then Return DirectCast(oValue, Guid).ToByteArray()
            Return TdsWriter.Ansi.GetBytes(Convert.ToString(oValue, CultureInfo.InvariantCulture))
        End If
        Dim strValue As String
        If TypeOf oValue Is Byte() Then
            strValue = Encoding.UTF8.GetString(DirectCast(oValue, Byte()))
        ElseIf TypeOf oValue Is DateTime Then
            strValue = DirectCast(oValue, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        Else
            strValue = Convert.ToString(oValue, CultureInfo.InvariantCulture)
        End If
        Return If(IsUnicode, Encoding.Unicode.GetBytes(strValue), TdsWriter.Ansi.GetBytes(strValue))
    End Function
End Class

''' <summary>Builds one response's token stream; Send splits it into packets.</summary>
Friend Class TdsWriter
    ''' <summary>
    ''' Every character column and return value carries this one collation here, while SQL Server
    ''' sends the collation that each column actually has.
    ''' </summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' SQL_Latin1_General_CP1_CI_AS
    Public Shared ReadOnly Ansi As Encoding
    Private Shared ReadOnly m_datBase As New DateTime(1900, 1, 1)
    Private ReadOnly m_objBuffer As New MemoryStream()

    Shared Sub New()
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Ansi = Encoding.GetEncoding(1252)
    End Sub

    Public ReadOnly Property Length As Long
        Get
            Return m_objBuffer.Length
        End Get
    End Property

    Public Sub WriteByte(bytValue As Byte)
        m_objBuffer.WriteByte(bytValue)
    End Sub
    Public Sub WriteBytes(abytValue As Byte())
        m_objBuffer.Write(abytValue, 0, abytValue.Length)
    End Sub
    Public Sub WriteUShort(intValue As Integer)
        WriteByte(CByte(intValue And &HFF)) : WriteByte(CByte((intValue >> 8) And &HFF))
    End Sub
    Public Sub WriteInt(intValue As Integer)
        WriteBytes(BitConverter.GetBytes(intValue))
    End Sub
    Public Sub WriteLong(lngValue As Long)
        WriteBytes(BitConverter.GetBytes(lngValue))
    End Sub
    Public Sub WriteBVarChar(strValue As String)
        If strValue.Length > 255 Then strValue = strValue.Substring(0, 255)
        WriteByte(CByte(strValue.Length)) : WriteBytes(Encoding.Unicode.GetBytes(strValue))
    End Sub
    Public Sub WriteUsVarChar(strValue As String)
        If strValue.Length > 65535 Then strValue = strValue.Substring(0, 65535)
        WriteUShort(strValue.Length) : WriteBytes(Encoding.Unicode.GetBytes(strValue))
    End Sub

    ''' <summary>Writes a token whose body has a USHORT length prefix.</summary>
    Private Sub WriteSized(bytToken As Byte, objBody As Action(Of TdsWriter))
        Dim objInner As New TdsWriter()
        objBody(objInner)
        WriteByte(bytToken) : WriteUShort(CInt(objInner.Length)) : objInner.m_objBuffer.WriteTo(m_objBuffer)
    End Sub

    Public Sub EnvChange(bytType As Byte, strNew As String, strOld As String)
        WriteSized(&HE3, Sub(w)
                             w.WriteByte(bytType) : w.WriteBVarChar(strNew) : w.WriteBVarChar(strOld)
                         End Sub)
    End Sub
    Public Sub EnvChangeBinary(bytType As Byte, abytNew As Byte(), abytOld As Byte())
        WriteSized(&HE3, Sub(w)
                             w.WriteByte(bytType)
                             w.WriteByte(CByte(abytNew.Length)) : w.WriteBytes(abytNew)
                             w.WriteByte(CByte(abytOld.Length)) : w.WriteBytes(abytOld)
                         End Sub)
    End Sub

    Public Sub LoginAck()
        WriteSized(&HAD, Sub(w)
                             ' The TDS version and the server version in LOGINACK are fixed in
                             ' this stub. SQL Server instead answers with the version negotiated
                             ' from the client's login and with its own build.
                             w.WriteByte(1) : w.WriteBytes({&H74, 0, 0, &H4}) ' TDS 7.4
                             w.WriteBVarChar("Microsoft SQL Server") : w.WriteBytes({11, 0, 8, &H34})
                         End Sub)
    End Sub

    Public Sub ErrorToken(intNumber As Integer, strMessage As String, bytClass As Byte)
        WriteSized(&HAA, Sub(w)
                             w.WriteInt(intNumber) : w.WriteByte(1) : w.WriteByte(bytClass)
                             ' State is always 1, the server name is always "SQLSERVER", the
                             ' procedure name is empty and the line number is 1 here, whereas SQL
                             ' Server fills these fields from the actual error.
                             w.WriteUsVarChar(If(strMessage, "")) : w.WriteBVarChar("SQLSERVER") : w.WriteBVarChar("") : w.WriteInt(1)
                         End Sub)
    End Sub

    ''' <summary>DONE (&HFD), DONEPROC (&HFE) or DONEINPROC (&HFF).</summary>
    Public Sub Done(bytToken As Byte, intStatus As Integer, intCurCmd As Integer, lngCount As Long)
        WriteByte(bytToken) : WriteUShort(intStatus) : WriteUShort(intCurCmd) : WriteLong(lngCount)
    End Sub

    Public Sub ReturnStatus(intValue As Integer)
        WriteByte(&H79) : WriteInt(intValue)
    End Sub

    Public Sub ReturnValue(intOrdinal As Integer, oCol As TdsCol, oValue As Object)
        WriteByte(&HAC) : WriteUShort(intOrdinal) : WriteBVarChar(oCol.strName) : WriteByte(1)
        WriteInt(0) : WriteUShort(1) : WriteTypeInfo(oCol) : WriteValue(oCol, oValue)
    End Sub

    Public Sub ColMetadata(colCols As List(Of TdsCol))
        WriteByte(&H81) : WriteUShort(colCols.Count)
        For Each oCol In colCols
            WriteInt(0) : WriteUShort(If(oCol.blnNullable, 1, 0) Or &H8)
            WriteTypeInfo(oCol)
            ' For text, ntext and image columns, the table name is the fixed one-part name "t",
            ' while SQL Server sends the name of the real table.
            If oCol.IsLong Then WriteByte(1) : WriteUsVarChar("t")
            WriteBVarChar(oCol.strName)
        Next
    End Sub

    Public Sub Row(colCols As List(Of TdsCol), aoValues As Object())
        WriteByte(&HD1)
        For intIndex As Integer = 0 To colCols.Count - 1
            WriteValue(colCols(intIndex), If(aoValues IsNot Nothing AndAlso intIndex < aoValues.Length, aoValues(intIndex), DBNull.Value))
        Next
    End Sub

    Private Sub WriteTypeInfo(oCol As TdsCol)
        WriteByte(oCol.bytType)
        Select Case oCol.bytType
            Case &H28 ' date: no length
            Case &H2A : WriteByte(oCol.bytScale)
            Case &H6A : WriteByte(CByte(oCol.DecimalLen)) : WriteByte(oCol.bytPrec) : WriteByte(oCol.bytScale)
            Case &H23, &H63, &H22 : WriteInt(oCol.intMaxLen)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD : WriteUShort(oCol.intMaxLen)
            Case Else : WriteByte(CByte(oCol.intMaxLen))
        End Select
        If oCol.IsChar Then WriteBytes(Collation)
    End Sub

    Private Sub WriteValue(oCol As TdsCol, oValue As Object)
        Dim objCulture As CultureInfo = CultureInfo.InvariantCulture
        If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then
            If oCol.IsPlp Then
                WriteLong(-1)
            ElseIf oCol.IsLong Then
                WriteByte(0)
            ElseIf oCol.IsChar OrElse oCol.IsBinary Then
                WriteUShort(&HFFFF)
            Else
                WriteByte(0)
            End If
            Return
        End If
        Select Case oCol.bytType
            Case &H26
                WriteByte(CByte(oCol.intMaxLen))
                Select Case oCol.intMaxLen
                    Case 1 : WriteByte(Convert.ToByte(oValue, objCulture))
                    Case 2 : WriteBytes(BitConverter.GetBytes(Convert.ToInt16(oValue, objCulture)))
                    Case 4 : WriteInt(Convert.ToInt32(oValue, objCulture))
                    Case Else : WriteLong(Convert.ToInt64(oValue, objCulture))
                End Select
            Case &H68
                Dim blnValue As Boolean
                If TypeOf oValue Is String Then
                    blnValue = (CStr(oValue) = "1" OrElse String.Equals(CStr(oValue), "true", StringComparison.OrdinalIgnoreCase))
                Else
                    blnValue = Convert.ToBoolean(oValue, objCulture)
                End If
                WriteByte(1) : WriteByte(If(blnValue, CByte(1), CByte(0)))
            Case &H6D
                WriteByte(CByte(oCol.intMaxLen))
                If oCol.intMaxLen = 4 Then WriteBytes(BitConverter.GetBytes(Convert.ToSingle(oValue, objCulture))) Else WriteBytes(BitConverter.GetBytes(Convert.ToDouble(oValue, objCulture)))
            Case &H6E
                Dim lngMoney As Long = CLng(Math.Round(Convert.ToDecimal(oValue, objCulture) * 10000D, MidpointRounding.AwayFromZero))
                WriteByte(CByte(oCol.intMaxLen))
                If oCol.intMaxLen = 4 Then
                    WriteInt(CInt(lngMoney))
                Else
                    WriteInt(CInt(lngMoney >> 32)) : WriteBytes(BitConverter.GetBytes(CUInt(lngMoney And &HFFFFFFFFL)))
                End If
            Case &H6F
                Dim datValue As DateTime = ToDateTime(oValue)
                Dim intDays As Integer = CInt((datValue.Date - m_datBase).TotalDays)
                WriteByte(CByte(oCol.intMaxLen))
                If oCol.intMaxLen = 4 Then
                    Dim intMinutes As Integer = CInt(Math.Round(datValue.TimeOfDay.TotalMinutes))
                    If intMinutes >= 1440 Then intDays += 1 : intMinutes = 0
                    WriteUShort(intDays) : WriteUShort(intMinutes)
                Else
                    Dim lngTicks As Long = CLng(Math.Round(datValue.TimeOfDay.Ticks * 3.0 / 100000.0))
                    If lngTicks >= 25920000L Then intDays += 1 : lngTicks = 0
                    WriteInt(intDays) : WriteInt(CInt(lngTicks))
                End If
            Case &H28
                WriteByte(3) : WriteDays(ToDateTime(oValue))
            Case &H2A
                Dim datValue As DateTime = ToDateTime(oValue)
                Dim intLen As Integer = If(oCol.bytScale <= 2, 3, If(oCol.bytScale <= 4, 4, 5))
                Dim lngTime As Long = datValue.TimeOfDay.Ticks \ CLng(Math.Pow(10, 7 - oCol.bytScale))
                WriteByte(CByte(intLen + 3))
                For intIndex As Integer = 0 To intLen - 1
                    WriteByte(CByte((lngTime >> (8 * intIndex)) And &HFF))
                Next
                WriteDays(datValue)
            Case &H24
                Dim objGuid As Guid
                If TypeOf oValue Is Guid Then
                    objGuid = DirectCast(oValue, Guid)
                ElseIf TypeOf oValue Is Byte() Then
                    objGuid = New Guid(DirectCast(oValue, Byte()))
                Else
                    objGuid = Guid.Parse(Convert.ToString(oValue, objCulture))
                End If
                WriteByte(16) : WriteBytes(objGuid.ToByteArray())
            Case &H6A
                Dim objValue As BigInteger = oCol.ScaledDecimal(oValue)
                Dim abytMagnitude() As Byte = BigInteger.Abs(objValue).ToByteArray()
                Dim abytData(oCol.DecimalLen - 2) As Byte
                Array.Copy(abytMagnitude, abytData, Math.Min(abytMagnitude.Length, abytData.Length))
                WriteByte(CByte(oCol.DecimalLen)) : WriteByte(If(objValue.Sign < 0, CByte(0), CByte(1))) : WriteBytes(abytData)
            Case Else ' character and binary types
                Dim abytData() As Byte = oCol.GetBytes(oValue)
                If oCol.IsPlp Then
                    WriteLong(abytData.Length)
                    If abytData.Length > 0 Then WriteInt(abytData.Length) : WriteBytes(abytData)
                    WriteInt(0)
                ElseIf oCol.IsLong Then
                    ' The text pointer and timestamp are all zero bytes in this stub, where SQL
                    ' Server sends the row's real text pointer and timestamp.
                    WriteByte(16) : WriteBytes(New Byte(15) {}) : WriteBytes(New Byte(7) {})
                    WriteInt(abytData.Length) : WriteBytes(abytData)
                Else
                    WriteUShort(abytData.Length) : WriteBytes(abytData)
                End If
        End Select
    End Sub

    Private Sub WriteDays(datValue As DateTime)
        Dim intDays As Integer = CInt(datValue.Date.Ticks \ TimeSpan.TicksPerDay)
        WriteByte(CByte(intDays And &HFF)) : WriteByte(CByte((intDays >> 8) And &HFF)) : WriteByte(CByte((intDays >> 16) And &HFF))
    End Sub

    Private Shared Function ToDateTime(oValue As Object) As DateTime
        If TypeOf oValue Is DateTimeOffset Then Return DirectCast(oValue, DateTimeOffset).DateTime
        Return Convert.ToDateTime(oValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Sends the buffer as packets of type 4 (tabular result) no larger than intPacketSize.</summary>
    Public Sub Send(objStream As Stream, intPacketSize As Integer)
        Dim abytData() As Byte = m_objBuffer.ToArray()
        Dim intChunk As Integer = intPacketSize - 8
        Dim intOffset As Integer = 0
        Dim intPacketId As Integer = 1
        Do
            Dim intLen As Integer = Math.Min(intChunk, abytData.Length - intOffset)
            Dim blnLast As Boolean = intOffset + intLen >= abytData.Length
            Dim abytPacket(intLen + 7) As Byte
            abytPacket(0) = 4 : abytPacket(1) = If(blnLast, CByte(1), CByte(0))
            abytPacket(2) = CByte((intLen + 8) >> 8) : abytPacket(3) = CByte((intLen + 8) And &HFF)
            ' The SPID field of every packet header is a fixed value here, rather than the
            ' session's own id that SQL Server puts there.
            abytPacket(4) = 0 : abytPacket(5) = 51 : abytPacket(6) = CByte(intPacketId And &HFF)
            Array.Copy(abytData, intOffset, abytPacket, 8, intLen)
            objStream.Write(abytPacket, 0, abytPacket.Length)
            intOffset += intLen : intPacketId += 1
            If blnLast Then Exit Do
        Loop
        objStream.Flush()
        m_objBuffer.SetLength(0)
    End Sub
End Class
