' Stand-in for Microsoft SQL Server: value storage forms, type conversions and the T-SQL functions
' registered on each SQLite connection.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Friend Class SqlError
    Inherits Exception
    Public Number As Integer
    Public Sub New(intNumber As Integer, strMessage As String)
        MyBase.New(strMessage)
        Number = intNumber
    End Sub
End Class

Friend Module EngineValues
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Const DateFmt As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private ReadOnly s_reGuid As New Regex("^\{?([0-9A-Fa-f]{8}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{12})\}?$")
    Private ReadOnly s_reDate As New Regex("^(\d{4})[-/.](\d{1,2})[-/.](\d{1,2})(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.:](\d{1,7}))?)?\s*([AaPp][Mm])?)?$")
    Private ReadOnly s_reNormDate As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$")
    Private ReadOnly s_reUpperGuid As New Regex("^[0-9A-F]{8}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{12}$")

    Public Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ''' <summary>GUID-shaped text to upper case without braces; other text, date-shaped too, is kept as sent.</summary>
    Public Function NormText(s As String) As String
        ' GUID-shaped text is upper-cased and stripped of braces even while it stays a string, so
        ' such a literal or parameter reads back changed. SQL Server keeps character data exactly
        ' as sent.
        If s Is Nothing OrElse s.Length < 8 OrElse s.Length > 40 OrElse Not Char.IsLetterOrDigit(s(0)) AndAlso s(0) <> "{"c Then Return s
        Dim m As Match = s_reGuid.Match(s)
        If m.Success Then Return m.Groups(1).Value.ToUpperInvariant()
        Return s
    End Function

    Public Function TryDate(v As Object, ByRef dt As DateTime, Optional intStyle As Integer = 0) As Boolean
        If IsNull(v) Then Return False
        If TypeOf v Is DateTime Then dt = CDate(v) : Return True
        If TypeOf v Is Long OrElse TypeOf v Is Double Then dt = New DateTime(1900, 1, 1).AddDays(CDbl(v)) : Return True
        Dim s As String = v.ToString().Trim()
        Dim m As Match = s_reDate.Match(s)
        If m.Success Then
            Try
                Dim intHour As Integer = If(m.Groups(4).Success, CInt(m.Groups(4).Value), 0)
                If m.Groups(8).Success Then
                    Dim blnPm As Boolean = m.Groups(8).Value.ToUpperInvariant() = "PM"
                    If intHour = 12 Then intHour = 0
                    If blnPm Then intHour += 12
                End If
                dt = New DateTime(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value), intHour,
                                  If(m.Groups(5).Success, CInt(m.Groups(5).Value), 0), If(m.Groups(6).Success, CInt(m.Groups(6).Value), 0))
                If m.Groups(7).Success Then dt = dt.AddMilliseconds(Math.Round(Double.Parse("0." & m.Groups(7).Value, Inv) * 1000))
                Return True
            Catch ex As ArgumentOutOfRangeException
                Return False
            End Try
        End If
        If s.Length = 8 AndAlso s.All(AddressOf Char.IsDigit) Then Return DateTime.TryParseExact(s, "yyyyMMdd", Inv, DateTimeStyles.None, dt)
        Dim arrFormats() As String = Nothing
        Select Case intStyle
            Case 103, 3 : arrFormats = {"d/M/yyyy", "d/M/yyyy H:mm", "d/M/yyyy H:mm:ss", "d/M/yy"}
            Case 104, 4 : arrFormats = {"d.M.yyyy", "d.M.yy"}
            Case 105, 5 : arrFormats = {"d-M-yyyy", "d-M-yy"}
        End Select
        If arrFormats IsNot Nothing AndAlso DateTime.TryParseExact(s, arrFormats, Inv, DateTimeStyles.AllowWhiteSpaces, dt) Then Return True
        Return DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, dt)
    End Function

    Public Function BaseType(strType As String) As String
        Return If(strType, "").Split("("c)(0).Trim().ToLowerInvariant()
    End Function

    ''' <summary>A .NET value (parameter) in the form SQLite stores.</summary>
    Public Function ToStorage(v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is Guid Then Return CType(v, Guid).ToString().ToUpperInvariant()
        If TypeOf v Is DateTime Then Return CDate(v).ToString(DateFmt, Inv)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime.ToString(DateFmt, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        ' Decimal values are stored as Double, so digits beyond about 15 significant figures are
        ' lost, whereas SQL Server decimal keeps up to 38 exact digits.
        If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return CDbl(v)
        If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is SByte OrElse TypeOf v Is UShort OrElse TypeOf v Is UInteger Then Return CLng(v)
        If TypeOf v Is String Then Return NormText(CStr(v))
        If TypeOf v Is Char Then Return v.ToString()
        Return v
    End Function

    Private Function TypeLength(strType As String) As Integer
        Dim intOpen As Integer = If(strType, "").IndexOf("("c)
        If intOpen < 0 Then Return 0
        Dim strLen As String = strType.Substring(intOpen + 1).TrimEnd(")"c).Split(","c)(0).Trim()
        If strLen.Equals("max", StringComparison.OrdinalIgnoreCase) Then Return -1
        Dim intLen As Integer
        Return If(Integer.TryParse(strLen, intLen), intLen, 0)
    End Function

    Private Function TypeScale(strType As String) As Integer
        Dim arrParts() As String = If(strType, "").Split("("c, ","c, ")"c)
        Dim intScale As Integer
        Return If(arrParts.Length > 2 AndAlso Integer.TryParse(arrParts(2).Trim(), intScale), intScale, 0)
    End Function

    Private Function ConvFail(v As Object, strType As String) As SqlError
        Return New SqlError(245, "Conversion failed when converting the value '" & v.ToString() & "' to data type " & BaseType(strType) & ".")
    End Function

    ''' <summary>A stored value converted to a T-SQL type, kept in storage form (CAST, CONVERT, variables).</summary>
    Public Function Coerce(v As Object, strType As String, Optional intStyle As Integer = 0) As Object
        If IsNull(v) Then Return DBNull.Value
        Dim strBase As String = BaseType(strType)
        Select Case strBase
            Case "int", "bigint", "smallint", "tinyint", "integer"
                If TypeOf v Is Long Then Return v
                If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
                Dim dbl As Double
                ' A string such as '1.5' converts to int here by truncation, giving 1, while SQL
                ' Server raises a conversion error for it.
                If Double.TryParse(v.ToString().Trim(), NumberStyles.Float, Inv, dbl) Then Return CLng(Math.Truncate(dbl))
                Throw ConvFail(v, strType)
            Case "bit"
                If TypeOf v Is Long OrElse TypeOf v Is Double Then Return If(CDbl(v) <> 0, 1L, 0L)
                Dim s As String = v.ToString().Trim()
                If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return 1L
                If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return 0L
                Dim dbl As Double
                If Double.TryParse(s, NumberStyles.Float, Inv, dbl) Then Return If(dbl <> 0, 1L, 0L)
                Throw ConvFail(v, strType)
            Case "decimal", "numeric", "money", "smallmoney", "float", "real"
                Dim dbl As Double
                If TypeOf v Is Long OrElse TypeOf v Is Double Then
                    dbl = CDbl(v)
                ElseIf Not Double.TryParse(v.ToString().Trim(), NumberStyles.Float, Inv, dbl) Then
                    Throw ConvFail(v, strType)
                End If
                If strBase = "decimal" OrElse strBase = "numeric" Then dbl = CDbl(Math.Round(CDec(dbl), TypeScale(strType), MidpointRounding.AwayFromZero))
                If strBase.EndsWith("money") Then dbl = CDbl(Math.Round(CDec(dbl), 4, MidpointRounding.AwayFromZero))
                Return dbl
            Case "datetime", "smalldatetime", "date", "datetime2"
                Dim dt As DateTime
                If Not TryDate(v, dt, intStyle) Then Throw New SqlError(241, "Conversion failed when converting date and/or time from character string.")
                If strBase = "date" Then dt = dt.Date
                ' Milliseconds are kept as given, while SQL Server rounds datetime to steps of
                ' about 3 ms and smalldatetime to the minute.
                Return dt.ToString(DateFmt, Inv)
            Case "uniqueidentifier"
                If TypeOf v Is Byte() AndAlso CType(v, Byte()).Length = 16 Then Return New Guid(CType(v, Byte())).ToString().ToUpperInvariant()
                Dim m As Match = s_reGuid.Match(v.ToString().Trim())
                If Not m.Success Then Throw New SqlError(8169, "Conversion failed when converting from a character string to uniqueidentifier.")
                Return m.Groups(1).Value.ToUpperInvariant()
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml"
                Dim s As String
                Dim dt As DateTime
                If TypeOf v Is String AndAlso s_reNormDate.IsMatch(CStr(v)) AndAlso TryDate(v, dt) Then
                    s = FormatDate(dt, intStyle)
                ElseIf TypeOf v Is Double Then
                    ' With style 0, a double prints in plain form with at most six decimals, so a
                    ' decimal 1.50 gives '1.5'. SQL Server keeps a decimal's scale ('1.50') and
                    ' shows large floats in exponent form.
                    s = CDbl(v).ToString(If(intStyle = 0, "0.######", "R"), Inv)
                ElseIf TypeOf v Is Byte() Then
                    s = System.Text.Encoding.Unicode.GetString(CType(v, Byte()))
                Else
                    s = Convert.ToString(v, Inv)
                End If
                Dim intLen As Integer = TypeLength(strType)
                If intLen = 0 AndAlso strType.IndexOf("("c) < 0 AndAlso strBase.EndsWith("char") Then intLen = 30
                If intLen > 0 AndAlso s.Length > intLen Then s = s.Substring(0, intLen)
                If strBase = "char" OrElse strBase = "nchar" Then s = s.PadRight(intLen)
                Return s
            Case "varbinary", "binary", "image"
                If TypeOf v Is Byte() Then Return v
                Return System.Text.Encoding.Unicode.GetBytes(v.ToString())
        End Select
        Return v
    End Function

    Public Function FormatDate(dt As DateTime, intStyle As Integer) As String
        Dim strAmPm As String = If(dt.Hour < 12, "AM", "PM")
        Dim strH12 As String = (If(dt.Hour Mod 12 = 0, 12, dt.Hour Mod 12)).ToString().PadLeft(2)
        Select Case intStyle
            Case 1 : Return dt.ToString("MM/dd/yy", Inv)
            Case 101 : Return dt.ToString("MM/dd/yyyy", Inv)
            Case 2 : Return dt.ToString("yy.MM.dd", Inv)
            Case 102 : Return dt.ToString("yyyy.MM.dd", Inv)
            Case 3 : Return dt.ToString("dd/MM/yy", Inv)
            Case 103 : Return dt.ToString("dd/MM/yyyy", Inv)
            Case 4 : Return dt.ToString("dd.MM.yy", Inv)
            Case 104 : Return dt.ToString("dd.MM.yyyy", Inv)
            Case 5 : Return dt.ToString("dd-MM-yy", Inv)
            Case 105 : Return dt.ToString("dd-MM-yyyy", Inv)
            Case 6 : Return dt.ToString("dd MMM yy", Inv)
            Case 106 : Return dt.ToString("dd MMM yyyy", Inv)
            Case 7 : Return dt.ToString("MMM dd, yy", Inv)
            Case 107 : Return dt.ToString("MMM dd, yyyy", Inv)
            Case 8, 108 : Return dt.ToString("HH:mm:ss", Inv)
            Case 10 : Return dt.ToString("MM-dd-yy", Inv)
            Case 110 : Return dt.ToString("MM-dd-yyyy", Inv)
            Case 11 : Return dt.ToString("yy/MM/dd", Inv)
            Case 111 : Return dt.ToString("yyyy/MM/dd", Inv)
            Case 12 : Return dt.ToString("yyMMdd", Inv)
            Case 112 : Return dt.ToString("yyyyMMdd", Inv)
            Case 13, 113 : Return dt.ToString("dd MMM yyyy HH:mm:ss:fff", Inv)
            Case 14, 114 : Return dt.ToString("HH:mm:ss:fff", Inv)
            Case 20, 120 : Return dt.ToString("yyyy-MM-dd HH:mm:ss", Inv)
            Case 21, 121 : Return dt.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
            Case 126, 127 : Return dt.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv)
            Case 9, 109 : Return dt.ToString("MMM ", Inv) & dt.Day.ToString().PadLeft(2) & dt.ToString(" yyyy ", Inv) & strH12 & dt.ToString(":mm:ss:fff", Inv) & strAmPm
        End Select
        Return dt.ToString("MMM ", Inv) & dt.Day.ToString().PadLeft(2) & dt.ToString(" yyyy ", Inv) & strH12 & dt.ToString(":mm", Inv) & strAmPm
    End Function

    ''' <summary>The contract's type name, size, precision and scale for a declared T-SQL type.</summary>
    Public Function ColumnFor(strName As String, strDecl As String) As SqlColumn
        Dim strBase As String = BaseType(strDecl)
        Dim oCol As New SqlColumn With {.Name = strName, .SqlType = strBase}
        Dim intLen As Integer = TypeLength(strDecl)
        Select Case strBase
            Case "integer" : oCol.SqlType = "int"
            Case "numeric" : oCol.SqlType = "decimal"
            Case "smallmoney" : oCol.SqlType = "money"
            Case "date", "datetime2" : oCol.SqlType = "datetime"
            Case "sysname" : oCol.SqlType = "nvarchar" : intLen = 128
            Case "xml" : oCol.SqlType = "ntext"
            Case "binary", "timestamp", "rowversion" : oCol.SqlType = "varbinary" : If intLen = 0 Then intLen = 8
            Case "int", "bigint", "smallint", "tinyint", "bit", "decimal", "money", "float", "real", "datetime", "smalldatetime",
                 "uniqueidentifier", "char", "varchar", "nchar", "nvarchar", "text", "ntext", "varbinary", "image"
            Case Else : oCol.SqlType = "nvarchar"
        End Select
        Select Case oCol.SqlType
            Case "char", "varchar", "nchar", "nvarchar", "varbinary" : oCol.Size = If(intLen = 0, If(oCol.SqlType = "varbinary", -1, 4000), intLen)
            Case "text", "ntext", "image" : oCol.Size = -1
            Case "decimal"
                oCol.Precision = CByte(If(intLen > 0, intLen, 18))
                oCol.Scale = CByte(TypeScale(strDecl))
            Case "money" : oCol.Precision = 19 : oCol.Scale = 4
        End Select
        Return oCol
    End Function

    ''' <summary>The column type for an expression, from the values it gave.</summary>
    Public Function InferColumn(strName As String, lstRows As List(Of Object()), i As Integer) As SqlColumn
        Dim strType As String = "int"
        Dim blnBig As Boolean = False, blnAny As Boolean = False
        Dim intMax As Integer = 0
        For Each arrRow As Object() In lstRows
            Dim v As Object = arrRow(i)
            If Not IsNull(v) Then blnAny = True
            If TypeOf v Is Long Then
                If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then blnBig = True
            ElseIf TypeOf v Is Double Then
                Return ColumnFor(strName, "float")
            ElseIf TypeOf v Is Byte() Then
                Return ColumnFor(strName, "varbinary(max)")
            ElseIf TypeOf v Is String Then
                Dim s As String = CStr(v)
                If strType = "int" Then strType = If(s_reNormDate.IsMatch(s), "datetime", If(s_reUpperGuid.IsMatch(s), "uniqueidentifier", "nvarchar"))
                If strType = "datetime" AndAlso Not s_reNormDate.IsMatch(s) Then strType = "nvarchar"
                If strType = "uniqueidentifier" AndAlso Not s_reUpperGuid.IsMatch(s) Then strType = "nvarchar"
                intMax = Math.Max(intMax, s.Length)
            End If
        Next
        If strType = "nvarchar" OrElse Not blnAny Then Return ColumnFor(strName, If(intMax > 4000, "nvarchar(max)", "nvarchar(4000)"))
        Return ColumnFor(strName, If(strType = "int" AndAlso blnBig, "bigint", strType))
    End Function

    ''' <summary>A stored value as the .NET value of the contract's type.</summary>
    Public Function ToNet(v As Object, strSqlType As String) As Object
        If IsNull(v) Then Return DBNull.Value
        Try
            Select Case BaseType(strSqlType)
                Case "int" : Return CInt(Coerce(v, "int"))
                Case "bigint" : Return CLng(Coerce(v, "int"))
                Case "smallint" : Return CShort(Coerce(v, "int"))
                Case "tinyint" : Return CByte(Coerce(v, "int"))
                Case "bit" : Return CLng(Coerce(v, "bit")) <> 0
                Case "decimal", "money" : Return CDec(CDbl(Coerce(v, "float")))
                Case "float" : Return CDbl(Coerce(v, "float"))
                Case "real" : Return CSng(Coerce(v, "float"))
                Case "datetime", "smalldatetime"
                    Dim dt As DateTime
                    Return If(TryDate(v, dt), CObj(dt), DBNull.Value)
                Case "uniqueidentifier" : Return Guid.Parse(CStr(Coerce(v, "uniqueidentifier")))
                Case "varbinary", "image" : Return Coerce(v, "varbinary")
            End Select
        Catch ex As Exception When TypeOf ex Is SqlError OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is InvalidCastException
            Return DBNull.Value
        End Try
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
        If TypeOf v Is Byte() Then Return System.Text.Encoding.Unicode.GetString(CType(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function

    ' ---- T-SQL functions on SQLite ----

    Private Function Part(v As Object) As String
        Return If(IsNull(v), "", v.ToString().ToLowerInvariant())
    End Function

    Private Function DateOrNull(v As Object) As DateTime?
        Dim dt As DateTime
        If TryDate(v, dt) Then Return dt
        If Not IsNull(v) Then Throw New SqlError(241, "Conversion failed when converting date and/or time from character string.")
        Return Nothing
    End Function

    Private Function Trunc(dt As DateTime, lngTicks As Long) As Long
        Return dt.Ticks - dt.Ticks Mod lngTicks
    End Function

    Public Function DateDiff(strPart As String, v1 As Object, v2 As Object) As Object
        Dim d1 As DateTime? = DateOrNull(v1), d2 As DateTime? = DateOrNull(v2)
        If Not d1.HasValue OrElse Not d2.HasValue Then Return DBNull.Value
        Dim a As DateTime = d1.Value, b As DateTime = d2.Value
        Select Case strPart
            Case "year" : Return CLng(b.Year - a.Year)
            Case "quarter" : Return CLng((b.Year * 4 + (b.Month - 1) \ 3) - (a.Year * 4 + (a.Month - 1) \ 3))
            Case "month" : Return CLng((b.Year * 12 + b.Month) - (a.Year * 12 + a.Month))
            Case "week" : Return CLng((b.Date.AddDays(-CInt(b.DayOfWeek)) - a.Date.AddDays(-CInt(a.DayOfWeek))).Days \ 7)
            Case "hour" : Return (Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)) \ TimeSpan.TicksPerHour
            Case "minute" : Return (Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)) \ TimeSpan.TicksPerMinute
            Case "second" : Return (Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)) \ TimeSpan.TicksPerSecond
            Case "millisecond" : Return (Trunc(b, TimeSpan.TicksPerMillisecond) - Trunc(a, TimeSpan.TicksPerMillisecond)) \ TimeSpan.TicksPerMillisecond
        End Select
        Return CLng((b.Date - a.Date).Days)
    End Function

    Public Function DateAdd(strPart As String, vNum As Object, v As Object) As Object
        Dim d As DateTime? = DateOrNull(v)
        If Not d.HasValue OrElse IsNull(vNum) Then Return DBNull.Value
        Dim n As Double = CDbl(Coerce(vNum, "float"))
        Dim i As Integer = CInt(Math.Truncate(n))
        Dim dt As DateTime = d.Value
        Select Case strPart
            Case "year" : dt = dt.AddYears(i)
            Case "quarter" : dt = dt.AddMonths(3 * i)
            Case "month" : dt = dt.AddMonths(i)
            Case "week" : dt = dt.AddDays(7 * i)
            Case "hour" : dt = dt.AddHours(i)
            Case "minute" : dt = dt.AddMinutes(i)
            Case "second" : dt = dt.AddSeconds(i)
            Case "millisecond" : dt = dt.AddMilliseconds(i)
            Case Else : dt = dt.AddDays(i)
        End Select
        Return dt.ToString(DateFmt, Inv)
    End Function

    Public Function DatePartOf(strPart As String, v As Object) As Object
        Dim d As DateTime? = DateOrNull(v)
        If Not d.HasValue Then Return DBNull.Value
        Dim dt As DateTime = d.Value
        Select Case strPart
            Case "year" : Return CLng(dt.Year)
            Case "quarter" : Return CLng((dt.Month - 1) \ 3 + 1)
            Case "month" : Return CLng(dt.Month)
            Case "dayofyear" : Return CLng(dt.DayOfYear)
            Case "week" : Return CLng((dt.DayOfYear - 1 + CInt(New DateTime(dt.Year, 1, 1).DayOfWeek)) \ 7 + 1)
            ' Sunday is always day 1, as under SQL Server's default DATEFIRST of 7. No DATEFIRST
            ' setting is consulted here.
            Case "weekday" : Return CLng(CInt(dt.DayOfWeek) + 1)
            Case "hour" : Return CLng(dt.Hour)
            Case "minute" : Return CLng(dt.Minute)
            Case "second" : Return CLng(dt.Second)
            Case "millisecond" : Return CLng(dt.Millisecond)
        End Select
        Return CLng(dt.Day)
    End Function

    Private Function Num(v As Object) As Object
        If IsNull(v) OrElse TypeOf v Is Long OrElse TypeOf v Is Double Then Return v
        If TypeOf v Is Byte() Then Return v
        Dim lng As Long, dbl As Double
        Dim s As String = v.ToString().Trim()
        If Long.TryParse(s, NumberStyles.Integer, Inv, lng) Then Return lng
        If Double.TryParse(s, NumberStyles.Float, Inv, dbl) Then Return dbl
        Throw New SqlError(245, "Conversion failed when converting the varchar value '" & s & "' to data type int.")
    End Function

    Public Function Add(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        If TypeOf a Is Byte() AndAlso TypeOf b Is Byte() Then Return CType(a, Byte()).Concat(CType(b, Byte())).ToArray()
        Dim dt As DateTime
        If TypeOf a Is String AndAlso s_reNormDate.IsMatch(CStr(a)) AndAlso TryDate(a, dt) Then Return dt.AddDays(CDbl(Num(b))).ToString(DateFmt, Inv)
        Dim x As Object = Num(a), y As Object = Num(b)
        ' Integer sums use 64-bit Long, so a result past the int range does not raise the
        ' arithmetic overflow error that SQL Server gives for int operands.
        If TypeOf x Is Long AndAlso TypeOf y Is Long Then Return CLng(x) + CLng(y)
        Return CDbl(x) + CDbl(y)
    End Function

    Public Function Subtract(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        Dim dt As DateTime
        If TypeOf a Is String AndAlso s_reNormDate.IsMatch(CStr(a)) AndAlso TryDate(a, dt) Then Return dt.AddDays(-CDbl(Num(b))).ToString(DateFmt, Inv)
        Dim x As Object = Num(a), y As Object = Num(b)
        If TypeOf x Is Long AndAlso TypeOf y Is Long Then Return CLng(x) - CLng(y)
        Return CDbl(x) - CDbl(y)
    End Function

    Public Sub Register(oConn As SqliteConnection)
        ' the default collation: case-insensitive, trailing spaces ignored; a stored date against text that reads as a date compares as dates
        oConn.CreateCollation("TSQL", Function(a As String, b As String) As Integer
                                          Dim dtA, dtB As DateTime
                                          If (s_reNormDate.IsMatch(a) OrElse s_reNormDate.IsMatch(b)) AndAlso TryDate(a, dtA) AndAlso TryDate(b, dtB) Then Return dtA.CompareTo(dtB)
                                          ' Ordering is by code point after case folding, so
                                          ' punctuation and accented letters can sort differently
                                          ' from SQL Server's linguistic collations.
                                          Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
                                      End Function)
        oConn.CreateFunction("tsql_add", Function(a As Object, b As Object) Add(a, b))
        oConn.CreateFunction("tsql_sub", Function(a As Object, b As Object) Subtract(a, b))
        oConn.CreateFunction("tsql_getdate", Function() DateTime.Now.ToString(DateFmt, Inv), False)
        oConn.CreateFunction("tsql_newid", Function() Guid.NewGuid().ToString().ToUpperInvariant(), False)
        oConn.CreateFunction("tsql_datediff", Function(p As String, a As Object, b As Object) DateDiff(p, a, b))
        oConn.CreateFunction("tsql_dateadd", Function(p As String, n As Object, d As Object) DateAdd(p, n, d))
        oConn.CreateFunction("tsql_datepart", Function(p As String, d As Object) DatePartOf(p, d))
        oConn.CreateFunction("tsql_datename", Function(p As String, d As Object) As Object
                                                  Dim dt As DateTime
                                                  If Not TryDate(d, dt) Then Return DBNull.Value
                                                  If p = "month" Then Return dt.ToString("MMMM", Inv)
                                                  If p = "weekday" Then Return dt.ToString("dddd", Inv)
                                                  Return DatePartOf(p, d).ToString()
                                              End Function)
        oConn.CreateFunction("tsql_len", Function(s As Object) If(IsNull(s), CObj(DBNull.Value), CObj(CLng(Convert.ToString(s, Inv).TrimEnd(" "c).Length))))
        oConn.CreateFunction("tsql_charindex", Function(f As Object, s As Object, st As Object) As Object
                                                   If IsNull(f) OrElse IsNull(s) Then Return DBNull.Value
                                                   Dim intStart As Integer = If(IsNull(st), 0, Math.Max(0, CInt(Num(st)) - 1))
                                                   Dim strS As String = Convert.ToString(s, Inv)
                                                   If intStart > strS.Length Then Return 0L
                                                   Return CLng(strS.IndexOf(Convert.ToString(f, Inv), intStart, StringComparison.OrdinalIgnoreCase) + 1)
                                               End Function)
        oConn.CreateFunction("tsql_right", Function(s As Object, n As Object) As Object
                                               If IsNull(s) OrElse IsNull(n) Then Return DBNull.Value
                                               Dim strS As String = Convert.ToString(s, Inv)
                                               ' A negative length gives an empty string here,
                                               ' while SQL Server RIGHT raises an error for it.
                                               Dim intN As Integer = Math.Max(0, Math.Min(strS.Length, CInt(Num(n))))
                                               Return strS.Substring(strS.Length - intN)
                                           End Function)
        oConn.CreateFunction("tsql_replace", Function(s As Object, f As Object, r As Object) As Object
                                                 If IsNull(s) OrElse IsNull(f) OrElse IsNull(r) Then Return DBNull.Value
                                                 Dim strFind As String = Convert.ToString(f, Inv)
                                                 If strFind = "" Then Return Convert.ToString(s, Inv)
                                                 Return Regex.Replace(Convert.ToString(s, Inv), Regex.Escape(strFind), Convert.ToString(r, Inv).Replace("$", "$$"), RegexOptions.IgnoreCase)
                                             End Function)
        oConn.CreateFunction("tsql_convert", Function(t As String, v As Object, st As Object) Coerce(v, t, If(IsNull(st), 0, CInt(Num(st)))))
        oConn.CreateFunction("tsql_norm", Function(t As String, v As Object) As Object
                                              Try
                                                  Return If(TypeOf v Is Byte(), v, Coerce(v, t))
                                              Catch ex As SqlError
                                                  ' A value that cannot be converted is stored as
                                                  ' sent, whereas SQL Server rejects the INSERT or
                                                  ' UPDATE with a conversion error.
                                                  Return v
                                              End Try
                                          End Function)
        oConn.CreateFunction("tsql_objname", Function(s As Object) If(IsNull(s), "", CStr(s).Split("."c).Last().Trim("["c, "]"c)))
        oConn.CreateFunction("tsql_isnumeric", Function(s As Object) As Long
                                                   Dim dbl As Double
                                                   ' Only plain invariant-culture numbers count here,
                                                   ' while SQL Server ISNUMERIC also returns 1 for text
                                                   ' such as '$' or '1,000'.
                                                   Return If(Not IsNull(s) AndAlso Double.TryParse(Convert.ToString(s, Inv), NumberStyles.Float, Inv, dbl), 1L, 0L)
                                               End Function)
        oConn.CreateFunction("tsql_floor", Function(v As Object) If(IsNull(v), CObj(DBNull.Value), If(TypeOf Num(v) Is Long, Num(v), CObj(Math.Floor(CDbl(Num(v)))))))
        oConn.CreateFunction("tsql_ceiling", Function(v As Object) If(IsNull(v), CObj(DBNull.Value), If(TypeOf Num(v) Is Long, Num(v), CObj(Math.Ceiling(CDbl(Num(v)))))))
        ' A negative count gives an empty string in both tsql_space and tsql_replicate, whereas
        ' SQL Server SPACE and REPLICATE return NULL for it.
        oConn.CreateFunction("tsql_space", Function(n As Object) If(IsNull(n), CObj(DBNull.Value), New String(" "c, Math.Max(0, CInt(Num(n))))))
        oConn.CreateFunction("tsql_replicate", Function(s As Object, n As Object) If(IsNull(s) OrElse IsNull(n), CObj(DBNull.Value), String.Concat(Enumerable.Repeat(Convert.ToString(s, Inv), Math.Max(0, CInt(Num(n)))))))
        oConn.CreateFunction("tsql_str", Function(v As Object, n As Object, d As Object) As Object
                                             If IsNull(v) Then Return DBNull.Value
                                             Dim intLen As Integer = If(IsNull(n), 10, CInt(Num(n))), intDec As Integer = If(IsNull(d), 0, CInt(Num(d)))
                                             ' PadLeft never shortens, so a number wider than the
                                             ' length comes back whole, while SQL Server STR
                                             ' returns asterisks when the value does not fit.
                                             Return CDbl(Num(v)).ToString("F" & intDec, Inv).PadLeft(intLen)
                                         End Function)
    End Sub
End Module
